Imports System.Drawing.Drawing2D
''' <summary>
''' Shows the movie held in My.Settings, so those values must be set before this form opens.
''' </summary>
Public Class Form3

    Private Sub Form3_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
        Label1.Text = My.Settings.Title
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

        ' Cleared first so a movie without a thumbnail never shows the previous one.
        PictureBox1.Image = Nothing

        If My.Settings.FilePath.Contains("smb:") Then
            Dim index As Int32
            Dim temp1 As String
            Dim temp2 As String
            Dim path As String

            ' For a DVD folder the thumbnail is named after the folder. FilePath must end with a
            ' separator.
            If My.Settings.FileWithExt.Contains("VIDEO_TS") Then
                temp1 = My.Settings.FilePath & My.Settings.FileWithExt
                Dim length As Int32
                length = My.Settings.FilePath.Length
                Dim temp As String
                temp = My.Settings.FilePath
                Dim sub1 As String
                sub1 = temp.Substring(0, length - 1)
                Dim index1 As Int32
                index1 = sub1.LastIndexOf("/")
                Dim sub2 As String
                ' Takes the characters between the last two separators: "Movies/Film/" gives
                ' "Film", so the thumbnail is "Film.tbn" inside that folder.
                sub2 = temp.Substring(index1 + 1, length - index1 - 2)
                temp2 = sub2 & ".tbn"
                path = My.Settings.FilePath & temp2
                Dim path1 As String
                Dim path2 As String
                path1 = path.Replace("smb:", "")
                path2 = path1.Replace("/", "\")
                If System.IO.File.Exists(path2) Then
                    AutosizeImage(path2, PictureBox1, PictureBoxSizeMode.CenterImage)
                End If
            Else
                ' FileWithExt must contain a dot, or Substring(0, -1) throws. For example,
                ' "Film.avi" gives "Film.tbn".
                index = My.Settings.FileWithExt.LastIndexOf(".")
                Dim temp As String
                temp = My.Settings.FileWithExt.Substring(0, index)
                temp2 = temp & ".tbn"
                Dim index1 As Int32
                ' FilePath ends in the file name, so the text after its last "/" is cut to get the
                ' folder.
                index1 = My.Settings.FilePath.LastIndexOf("/")
                Dim sub1 As String
                sub1 = My.Settings.FilePath.Substring(0, index1)
                path = sub1 & "/" & temp2
                Dim path1 As String
                Dim path2 As String
                path1 = path.Replace("smb:", "")
                path2 = path1.Replace("/", "\")
                If System.IO.File.Exists(path2) Then
                    AutosizeImage(path2, PictureBox1, PictureBoxSizeMode.CenterImage)
                End If
            End If
        End If

        ' This is the exact opposite of the smb: test, so only one lookup runs.
        If Not My.Settings.FilePath.Contains("smb:") Then
            If My.Settings.FileWithExt.Contains("VIDEO_TS") Then
                Dim temp1 As String
                Dim temp2 As String
                Dim path As String

                temp1 = My.Settings.FilePath & My.Settings.FileWithExt
                Dim length As Int32
                length = My.Settings.FilePath.Length
                Dim temp As String
                temp = My.Settings.FilePath
                Dim sub1 As String
                sub1 = temp.Substring(0, length - 1)
                Dim index1 As Int32
                index1 = sub1.LastIndexOf("\")
                Dim sub2 As String
                ' For example, "D:\Movies\Film\" gives "Film", so the path is
                ' "D:\Movies\Film\Film.tbn".
                sub2 = temp.Substring(index1 + 1, length - index1 - 2)
                temp2 = sub2 & ".tbn"
                path = My.Settings.FilePath & temp2
                If System.IO.File.Exists(path) Then
                    AutosizeImage(path, PictureBox1, PictureBoxSizeMode.CenterImage)
                End If
            Else
                Dim temp1 As String
                Dim temp2 As String
                Dim path As String

                Dim index As Int32
                index = My.Settings.FileWithExt.LastIndexOf(".")
                temp1 = My.Settings.FileWithExt.Substring(0, index)
                temp2 = temp1 & ".tbn"
                Dim index1 As Int32
                index1 = My.Settings.FilePath.LastIndexOfAny({"\"c, "/"c})
                Dim sub1 As String
                sub1 = My.Settings.FilePath.Substring(0, index1)
                path = IO.Path.Combine(sub1, temp2)
                If System.IO.File.Exists(path) Then
                    AutosizeImage(path, PictureBox1, PictureBoxSizeMode.CenterImage)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Errors go to a message box instead of propagating, so a bad thumbnail never aborts
    ''' Form3_Load.
    ''' </summary>
    Public Sub AutosizeImage(ByVal ImagePath As String, ByVal picBox As PictureBox, Optional ByVal pSizeMode As PictureBoxSizeMode = PictureBoxSizeMode.CenterImage)
        Try
            picBox.Image = Nothing
            picBox.SizeMode = pSizeMode
            If System.IO.File.Exists(ImagePath) Then
                ' Bitmap.FromFile keeps the file locked until disposed, so both branches draw into
                ' a copy and dispose the original.
                Dim imgi As Bitmap = Bitmap.FromFile(ImagePath) 'load the image
                Dim ratioX As Double = (imgi.Width / picBox.Width)
                Dim ratioY As Double = (imgi.Height / picBox.Height)
                ' Shrinks only, by the larger ratio. A 418x590 image in the 209x295 box gives
                ' ratios 2 and 2, so it becomes 209x295.
                If ratioX > 1 Or ratioY > 1 Then
                    Dim ratio As Double
                    If ratioX > ratioY Then
                        ratio = ratioX
                    Else
                        ratio = ratioY
                    End If
                    Dim newHeight As Int32 = imgi.Height / ratio
                    Dim newWidth As Int32 = imgi.Width / ratio
                    Dim cpy As New Bitmap(newWidth, newHeight) 'create a duplicate
                    Dim gr As Graphics
                    cpy.SetResolution(imgi.HorizontalResolution, imgi.VerticalResolution) 'set dpi
                    gr = Graphics.FromImage(cpy) 'load it to the new graphic
                    gr.InterpolationMode = InterpolationMode.HighQualityBicubic 'set parameters
                    gr.DrawImage(imgi, New Rectangle(0, 0, newWidth, newHeight), 0, 0, imgi.Width, imgi.Height, GraphicsUnit.Pixel) 'draw
                    gr.Dispose()
                    imgi.Dispose()
                    picBox.Image = cpy
                Else
                    Dim cpy As New Bitmap(imgi.Width, imgi.Height)
                    Dim gr As Graphics
                    cpy.SetResolution(imgi.HorizontalResolution, imgi.VerticalResolution)
                    gr = Graphics.FromImage(cpy)
                    gr.InterpolationMode = InterpolationMode.HighQualityBicubic
                    gr.DrawImage(imgi, New Rectangle(0, 0, imgi.Width, imgi.Height), 0, 0, imgi.Width, imgi.Height, GraphicsUnit.Pixel)
                    gr.Dispose()
                    imgi.Dispose()
                    picBox.Image = cpy
                End If
            Else
                picBox.Image = Nothing
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

End Class
