' Fills a details form from values held in My.Settings and looks for a matching .tbn thumbnail to
' show in PictureBox1. On load, the text settings go into labels and the runtime is turned from
' seconds into whole minutes. One of four path rules then builds the thumbnail path, chosen by
' whether FilePath is on an smb: share and whether FileWithExt names a VIDEO_TS folder. Share
' paths are turned into Windows UNC form before the file check. A thumbnail that is found goes
' through AutosizeImage, which draws a copy scaled down to fit the picture box.
Imports System.Drawing.Drawing2D
Public Class Form3

    Private Sub Form3_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
        Label1.Text = My.Settings.Title
        ' Update repaints each label at once, before the thumbnail file work below runs.
        Label1.Update()
        Label2.Text = "(" & My.Settings.Year & ")"
        Label2.Update()
        Label3.Text = My.Settings.MPAA
        Label3.Update()
        Label4.Text = My.Settings.Description
        Label4.Update()
        Label5.Text = My.Settings.Genres
        Label5.Update()
        ' The runtime (c11) is in seconds.
        Label7.Text = CInt(Val(My.Settings.Runtime) / 60) & " minutes"
        Label7.Update()
        Label9.Text = My.Settings.Cast
        Label9.Update()
        Label11.Text = My.Settings.Director
        Label11.Update()

        ' Clearing first means no earlier poster stays on screen when no thumbnail file is found
        ' below.
        PictureBox1.Image = Nothing

        ' This block and the one below are exclusive, so exactly one of the four path rules runs.
        If My.Settings.FilePath.Contains("smb:") Then
            Dim dotIndex As Int32
            Dim thumbName As String
            Dim thumbPath As String

            ' In the VIDEO_TS case FilePath is the movie folder ending in a slash, and the
            ' thumbnail is named after that folder and placed inside it.
            If My.Settings.FileWithExt.Contains("VIDEO_TS") Then
                Dim folderPathLength As Int32
                folderPathLength = My.Settings.FilePath.Length
                Dim folderPath As String
                folderPath = My.Settings.FilePath
                Dim folderWithoutSlash As String
                folderWithoutSlash = folderPath.Substring(0, folderPathLength - 1)
                Dim lastSlash As Int32
                lastSlash = folderWithoutSlash.LastIndexOf("/")
                Dim folderName As String
                folderName = folderPath.Substring(lastSlash + 1, folderPathLength - lastSlash - 2)
                thumbName = folderName & ".tbn"
                thumbPath = My.Settings.FilePath & thumbName
                Dim thumbWithoutSmb As String
                Dim localThumbPath As String
                thumbWithoutSmb = thumbPath.Replace("smb:", "")
                localThumbPath = thumbWithoutSmb.Replace("/", "\")
                If System.IO.File.Exists(localThumbPath) Then
                    AutosizeImage(localThumbPath, PictureBox1, PictureBoxSizeMode.CenterImage)
                End If
            Else
                ' FileWithExt must contain a dot; with none, LastIndexOf gives -1 and Substring
                ' throws.
                dotIndex = My.Settings.FileWithExt.LastIndexOf(".")
                Dim fileBaseName As String
                fileBaseName = My.Settings.FileWithExt.Substring(0, dotIndex)
                thumbName = fileBaseName & ".tbn"
                Dim lastSlash As Int32
                lastSlash = My.Settings.FilePath.LastIndexOf("/")
                Dim folderPath As String
                folderPath = My.Settings.FilePath.Substring(0, lastSlash)
                thumbPath = folderPath & "/" & thumbName
                Dim thumbWithoutSmb As String
                Dim localThumbPath As String
                thumbWithoutSmb = thumbPath.Replace("smb:", "")
                localThumbPath = thumbWithoutSmb.Replace("/", "\")
                If System.IO.File.Exists(localThumbPath) Then
                    AutosizeImage(localThumbPath, PictureBox1, PictureBoxSizeMode.CenterImage)
                End If
            End If
        End If

        If Not My.Settings.FilePath.Contains("smb:") Then
            If My.Settings.FileWithExt.Contains("VIDEO_TS") Then
                Dim thumbName As String
                Dim thumbPath As String

                Dim folderPathLength As Int32
                folderPathLength = My.Settings.FilePath.Length
                Dim folderPath As String
                folderPath = My.Settings.FilePath
                Dim folderWithoutSlash As String
                folderWithoutSlash = folderPath.Substring(0, folderPathLength - 1)
                Dim lastSlash As Int32
                ' Local VIDEO_TS folders are split on "\" only, so FilePath must end in a
                ' backslash. Example: "D:\Films\Movie\" gives "D:\Films\Movie\Movie.tbn".
                lastSlash = folderWithoutSlash.LastIndexOf("\")
                Dim folderName As String
                folderName = folderPath.Substring(lastSlash + 1, folderPathLength - lastSlash - 2)
                thumbName = folderName & ".tbn"
                thumbPath = My.Settings.FilePath & thumbName
                If System.IO.File.Exists(thumbPath) Then
                    AutosizeImage(thumbPath, PictureBox1, PictureBoxSizeMode.CenterImage)
                End If
            Else
                Dim fileBaseName As String
                Dim thumbName As String
                Dim thumbPath As String

                Dim dotIndex As Int32
                dotIndex = My.Settings.FileWithExt.LastIndexOf(".")
                fileBaseName = My.Settings.FileWithExt.Substring(0, dotIndex)
                thumbName = fileBaseName & ".tbn"
                Dim lastSlash As Int32
                ' Either separator is accepted, so local paths written with "/" still split at the
                ' folder.
                lastSlash = My.Settings.FilePath.LastIndexOfAny({"\"c, "/"c})
                Dim folderPath As String
                folderPath = My.Settings.FilePath.Substring(0, lastSlash)
                thumbPath = IO.Path.Combine(folderPath, thumbName)
                If System.IO.File.Exists(thumbPath) Then
                    AutosizeImage(thumbPath, PictureBox1, PictureBoxSizeMode.CenterImage)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows an image in picBox, scaled down to fit when it is larger. Smaller images are copied at
    ''' their own size. Any error is shown in a message box rather than thrown.
    ''' </summary>
    Public Sub AutosizeImage(ByVal ImagePath As String, ByVal picBox As PictureBox, Optional ByVal pSizeMode As PictureBoxSizeMode = PictureBoxSizeMode.CenterImage)
        Try
            picBox.Image = Nothing
            picBox.SizeMode = pSizeMode
            If System.IO.File.Exists(ImagePath) Then
                Dim sourceImage As Bitmap = Bitmap.FromFile(ImagePath) 'load the image
                ' Each ratio is how many times the image is larger than the box along that side.
                ' Above 1 on either side means the image must shrink.
                Dim ratioX As Double = (sourceImage.Width / picBox.Width)
                Dim ratioY As Double = (sourceImage.Height / picBox.Height)
                If ratioX > 1 Or ratioY > 1 Then
                    Dim ratio As Double
                    ' Dividing by the larger ratio keeps the aspect and fits both sides. Example:
                    ' 800x600 into 400x400 gives ratios 2 and 1.5, so 2 is used and the result is
                    ' 400x300.
                    If ratioX > ratioY Then
                        ratio = ratioX
                    Else
                        ratio = ratioY
                    End If
                    Dim newHeight As Int32 = sourceImage.Height / ratio
                    Dim newWidth As Int32 = sourceImage.Width / ratio
                    Dim imageCopy As New Bitmap(newWidth, newHeight) 'create a duplicate
                    Dim gr As Graphics
                    imageCopy.SetResolution(sourceImage.HorizontalResolution, sourceImage.VerticalResolution) 'set dpi
                    gr = Graphics.FromImage(imageCopy) 'load it to the new graphic
                    gr.InterpolationMode = InterpolationMode.HighQualityBicubic 'set parameters
                    gr.DrawImage(sourceImage, New Rectangle(0, 0, newWidth, newHeight), 0, 0, sourceImage.Width, sourceImage.Height, GraphicsUnit.Pixel) 'draw
                    gr.Dispose()
                    ' Disposing the source releases the file that Bitmap.FromFile holds open.
                    ' Because the box shows the drawn copy, the thumbnail file is not left locked.
                    sourceImage.Dispose()
                    picBox.Image = imageCopy
                Else
                    ' An image that already fits is redrawn at its own size rather than assigned
                    ' directly, so this path also frees the file.
                    Dim imageCopy As New Bitmap(sourceImage.Width, sourceImage.Height)
                    Dim gr As Graphics
                    imageCopy.SetResolution(sourceImage.HorizontalResolution, sourceImage.VerticalResolution)
                    gr = Graphics.FromImage(imageCopy)
                    gr.InterpolationMode = InterpolationMode.HighQualityBicubic
                    gr.DrawImage(sourceImage, New Rectangle(0, 0, sourceImage.Width, sourceImage.Height), 0, 0, sourceImage.Width, sourceImage.Height, GraphicsUnit.Pixel)
                    gr.Dispose()
                    sourceImage.Dispose()
                    picBox.Image = imageCopy
                End If
            Else
                picBox.Image = Nothing
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

End Class
