' Fills a Windows Forms window with details of media library items read from in-memory DataTables.
' For a TV show, the cast, studio, year, rating, status, runtime, plot and poster thumbnail go
' into labels and a picture box. For a movie, its fields, file name and cast are copied into
' application settings before another form is opened. The menu handler picks the database
' connection by the Connection setting and, for SQLite, opens and closes it around the movie
' lookup. Both detail routines match the Tag of selected ListView items against id columns and
' scan rows in memory. A separate routine empties a set of tables and refills them from a backup
' SQLite file whose path comes from settings.
Imports System.IO

Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Connection to the backup file. It must already exist before restoreGetNewTables runs, which
    ''' sets its connection string, opens it and closes it again.
    ''' </summary>
    Private SQLconnectBackup As SQLite.SQLiteConnection

    ''' <summary>
    ''' Tables that restoreGetNewTables empties and refills from the backup, each paired with the
    ''' adapter declared below for the same table.
    ''' </summary>
    Private DtMovies As DataTable
    Private DtBookmark As DataTable
    Private DtEpisode As DataTable
    Private DtFiles As DataTable
    Private DtGenres As DataTable
    Private DtGenreLinkMovie As DataTable
    Private DtPath As DataTable
    Private DtSets As DataTable

    ''' <summary>
    ''' Each adapter is rebuilt on every restore with a SELECT * over one backup table.
    ''' </summary>
    Private adptMovies As SQLite.SQLiteDataAdapter
    Private adptBookmark As SQLite.SQLiteDataAdapter
    Private adptEpisode As SQLite.SQLiteDataAdapter
    Private adptFiles As SQLite.SQLiteDataAdapter
    Private adptGenres As SQLite.SQLiteDataAdapter
    Private adptGenreLinkMovie As SQLite.SQLiteDataAdapter
    Private adptPath As SQLite.SQLiteDataAdapter
    Private adptSets As SQLite.SQLiteDataAdapter

    ''' <summary>
    ''' Rows linking idActor to idShow, read by getTVInfo to build the cast of a show.
    ''' </summary>
    Private MysqlDtActorLinkTVShow As DataTable

    Private SQLiteDataAdapter As SQLite.SQLiteDataAdapter

    'Gets the TV Show infomation
    Private Sub getTVInfo()
        ' These LINQ queries are deferred, so each lookup below enumerates the source rows again.
        ' Tag and idActor stay typed as Object, so the equality tests against TvId are decided by
        ' VB late binding.
        Dim tvShows = From row As DataRow In MysqlDtTVShow.Rows Select New With {.tag = row.Item("idShow"), .path = row.Item("c17").ToString, .desc = row.Item("c01").ToString, .title = row.Item("c00"), .year = row.Item("c12").ToString, .mpaa = row.Item("c13").ToString, .genre = row.Item("c08").ToString, .runtime = row.Item("c16").ToString, .studio = row.Item("c18").ToString, .status = row.Item("c19").ToString}
        Dim actorNames = From row As DataRow In MysqlDtActors.Rows Select New With {.idActor = row.Item("idActor"), .Actorname = row.Item("strActor").ToString}
        Dim actorLinks = From row As DataRow In MysqlDtActorLinkTVShow.Rows Select New With {.idActor = row.Item("idActor"), .idTVShow = row.Item("idShow")}
        Dim textures = From row As DataRow In imgDtTextures.Rows Select New With {.url = row.Item("url"), .cachedurl = row.Item("cachedurl")}

        Dim TvIdCollection As ListView.SelectedListViewItemCollection = ListView1.SelectedItems
        ' Every selected item redraws the same controls, so with several items selected only the
        ' last one's details remain visible.
        For Each TvIdItem In TvIdCollection
            Dim TvId As String = TvIdItem.tag

            Dim tvShowPath As String

            ' Clearing first keeps the previous show's values from staying on screen when a field
            ' finds no match.
            PictureBox1.Image = Nothing

            Label14.Text = Nothing
            Label13.Text = Nothing
            Label12.Text = Nothing

            Label3.Text = Nothing
            Label4.Text = Nothing
            Label9.Text = Nothing

            Label2.Text = Nothing
            Label5.Text = Nothing
            Label9.Text = Nothing
            Label6.Text = Nothing
            Label16.Text = Nothing


            ' Caption labels are set to fixed text on every pass.
            Label6.Text = "Cast"
            Label10.Text = "Network"
            Label8.Text = "Genres"
            Label15.Text = "Status"

            ' Joins this show's link rows with the actor names, keeping link-table order.
            Dim castNames As IEnumerable(Of Object) = From ActorIdEntry In actorLinks
                                                       Where ActorIdEntry.idTVShow = TvId
                                                       Join actor In actorNames On ActorIdEntry.idActor Equals actor.idActor
            Select strActor = actor.Actorname
            ' Example: actors A and B give "A / B"; with no linked actors, Join yields an empty
            ' string.
            Dim castText As String = String.Join(" / ", castNames)
            If castText Is Nothing Then
                Label9.Text = Nothing
            Else
                Label9.Text = castText
            End If

            ' DefaultIfEmpty turns "no match" into a single Nothing, which SingleOrDefault then
            ' returns. Two rows with the same id would make SingleOrDefault throw.
            Dim showStudio As Object = (From c In tvShows Where c.tag = TvId Select c.studio).DefaultIfEmpty.SingleOrDefault

            If showStudio Is Nothing Then
                Label14.Text = Nothing
            Else
                Label14.Text = showStudio
            End If

            Dim Year As Object = (From c In tvShows Where c.tag = TvId Select yearValue = c.year).DefaultIfEmpty.SingleOrDefault

            If Year Is Nothing Then
                Label2.Text = Nothing
            Else
                Label2.Text = Year
            End If

            Dim mpaa As Object = (From c In tvShows Where c.tag = TvId Select mpaaValue = c.mpaa).DefaultIfEmpty.SingleOrDefault

            If mpaa Is Nothing Then
                Label13.Text = Nothing
            Else
                Label13.Text = mpaa
            End If

            Dim Status As Object = (From c In tvShows Where c.tag = TvId Select statusValue = c.status).DefaultIfEmpty.SingleOrDefault

            If Status Is Nothing Then
                Label4.Text = Nothing
            Else
                Label4.Text = Status.ToString
            End If

            Dim showRuntime As Object = (From c In tvShows Where c.tag = TvId Select c.runtime).DefaultIfEmpty.SingleOrDefault

            If showRuntime Is Nothing Then
                Label5.Text = Nothing
            Else
                Label5.Text = showRuntime.ToString
            End If


            ' Without DefaultIfEmpty, a missing show gives Nothing here, but the path handling
            ' below needs a real string containing separators.
            tvShowPath = CStr((From c In tvShows Where c.tag = TvId Select showPath = c.path).SingleOrDefault)
            Label1.Text = tvShowPath
            Label1.Update()

            ' Expects the value to contain at least one "/" or "\". For "a/b/c/x", showFolder is "a/b/c",
            ' LastDir is "/c" because the substring keeps the slash, and thumb is "a/b/c/c.tbn".
            Dim lastSlash = tvShowPath.LastIndexOfAny("/\".ToCharArray)
            Dim showFolder = tvShowPath.Substring(0, lastSlash)
            Dim showFolderLength = showFolder.Length
            Dim lastFolderSlash = showFolder.LastIndexOfAny("/\".ToCharArray)
            Dim LastDir = showFolder.Substring(lastFolderSlash, (showFolderLength - lastFolderSlash)).Trim
            Dim thumb As String = showFolder + LastDir + ".tbn"


            ' Each texture whose url contains the thumb path loads its cached image. When several
            ' match, the last one whose file exists ends up in the picture box.
            For Each texture In textures
                If texture.url.ToString.Contains(thumb) Then
                    ' Single throws unless exactly one texture row has this url.
                    Dim cachedFile As String = (From c In textures Where c.URL = texture.URL Select c.cachedurl).Single
                    If cachedFile.Length > 0 Then
                        ' The cached url is relative with forward slashes. It is turned into a
                        ' path under the Thumbnails folder of the media center's userdata.
                        Dim cachedRelativePath = cachedFile.ToString.Replace("/", IO.Path.DirectorySeparatorChar)
                        Dim thumbnailFile As String = IO.Path.Combine(xbmcUserdataFolder(), "Thumbnails", cachedRelativePath)
                        If (File.Exists(thumbnailFile)) Then
                            AutosizeImage(thumbnailFile, PictureBox1, PictureBoxSizeMode.CenterImage)
                        End If

                    Else
                        ' An empty cached url clears the picture, even if an earlier matching
                        ' texture had set it.
                        PictureBox1.Image = Nothing
                    End If

                End If

            Next

            Dim Plot As Object = (From c In tvShows Where c.tag = TvId Select c.desc).DefaultIfEmpty.SingleOrDefault

            If Plot Is Nothing Then
                Label16.Text = Nothing
            Else
                Label16.Text = Plot.ToString
            End If

        Next


    End Sub

    ''' <summary>
    ''' Loads an image file, shrinks it proportionally when it is larger than the picture box in
    ''' either dimension, and assigns a new copy to the box. Any exception is shown in a message box
    ''' rather than raised to the caller.
    ''' </summary>
    Public Sub AutosizeImage(ByVal ImagePath As String, ByVal picBox As PictureBox, Optional ByVal pSizeMode As PictureBoxSizeMode = PictureBoxSizeMode.CenterImage)
        Try
            Dim objImage As System.Drawing.Bitmap
            Dim objGraphics As Graphics
            Dim widthRatio As Double, heightRatio As Double
            Dim ratio As Double
            Dim objBitmapRedux As System.Drawing.Bitmap
            'assign the new size mode to the picturebox.
            picBox.Image = Nothing
            picBox.SizeMode = pSizeMode
            If System.IO.File.Exists(ImagePath) Then
                'read image into bitmap

                objImage = Bitmap.FromFile(ImagePath)
                'find ARs of image and picture box
                widthRatio = objImage.Width / picBox.Width
                ' Example: an 800x600 image in a 200x200 box gives ratios 4 and 3. The larger one,
                ' 4, is used, so the copy is 200x150 and keeps the aspect ratio.
                heightRatio = objImage.Height / picBox.Height
                'decide which is greater
                If widthRatio > 1 Or heightRatio > 1 Then
                    If widthRatio > heightRatio Then
                        ratio = widthRatio
                    Else
                        ratio = heightRatio
                    End If
                    'resize the image
                    'refactored code to not include a using statement. this prevents the bitmap from being disposed which was causing the unable to access outofmemory exception.
                    objBitmapRedux = New Bitmap(CInt(objImage.Width / ratio), CInt(objImage.Height / ratio))
                    ' Copying the resolution keeps the new bitmap's DPI equal to the original's.
                    objBitmapRedux.SetResolution(objImage.HorizontalResolution, objImage.VerticalResolution)
                    objGraphics = Graphics.FromImage(objBitmapRedux)

                    objGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                    objGraphics.DrawImage(objImage, New Rectangle(0, 0, CInt(objImage.Width / ratio), CInt(objImage.Height / ratio)), 0, 0, objImage.Width, objImage.Height, GraphicsUnit.Pixel)
                    objGraphics.Dispose()
                Else
                    'leave the size alone
                    objBitmapRedux = New Bitmap(objImage.Width, objImage.Height)
                    ' Images that already fit are copied at full size. Both branches therefore
                    ' give the picture box a separate bitmap, and the one read from the file can
                    ' be disposed.
                    objBitmapRedux.SetResolution(objImage.HorizontalResolution, objImage.VerticalResolution)
                    objGraphics = Graphics.FromImage(objBitmapRedux)
                    objGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                    objGraphics.DrawImage(objImage, New Rectangle(0, 0, objImage.Width, objImage.Height), 0, 0, objImage.Width, objImage.Height, GraphicsUnit.Pixel)
                    objGraphics.Dispose()
                End If
                'clear resources of original image
                objImage.Dispose()
                'assign the new image out there to the picturebox
                picBox.Image = objBitmapRedux
            Else
                ' A missing file leaves the box empty.
                picBox.Image = Nothing
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    'Gets the movie infomation
    Private Sub getMovieDetails()
        Dim selectedMovieCollections As ListView.SelectedListViewItemCollection = ListView1.SelectedItems
        Dim myDataRow As DataRow

        myDataRow = MysqlDtSets.NewRow()


        If selectedMovieCollections.Count > 0 Then
            For Each selItem As Object In selectedMovieCollections
                ' Every movie row is scanned for each selected item, and a match copies its fields
                ' into My.Settings. With several items selected, the values of the last matching
                ' one remain.
                For k = 0 To (MysqlDtMovies.Rows.Count - 1)
                    Dim idMovie As String = MysqlDtMovies.Rows(k).Item("idMovie").ToString
                    Dim idFile As String = MysqlDtMovies.Rows(k).Item("idFile").ToString
                    Dim plot As String = MysqlDtMovies.Rows(k).Item("c01").ToString
                    Dim title As String = MysqlDtMovies.Rows(k).Item("c00").ToString
                    Dim year As String = MysqlDtMovies.Rows(k).Item("c07").ToString
                    Dim genre As String = MysqlDtMovies.Rows(k).Item("c14").ToString
                    Dim mpaa As String = MysqlDtMovies.Rows(k).Item("c12").ToString
                    Dim filePath As String = MysqlDtMovies.Rows(k).Item("c22").ToString
                    Dim director As String = MysqlDtMovies.Rows(k).Item("c15").ToString
                    Dim runtime As String = MysqlDtMovies.Rows(k).Item("c11").ToString

                    If selItem.tag = idMovie Then

                        My.Settings.Description = plot
                        My.Settings.Title = title
                        My.Settings.Year = year
                        My.Settings.Genres = genre
                        My.Settings.MPAA = mpaa
                        My.Settings.FilePath = filePath
                        My.Settings.IDFile = idFile
                        My.Settings.IDMovie = idMovie
                        My.Settings.Director = director
                        My.Settings.Runtime = runtime

                    End If

                Next
            Next

            ' Looks up the file name for the stored IDFile. If no row matches, FileWithExt keeps
            ' whatever value it held before.
            For c = 0 To (MysqlDtFiles.Rows.Count - 1)
                Dim idFile = MysqlDtFiles.Rows(c).Item("idFile").ToString
                Dim Filename = MysqlDtFiles.Rows(c).Item("strFilename").ToString

                If idFile = My.Settings.IDFile Then
                    My.Settings.FileWithExt = Filename
                End If

            Next


            Dim actorIds As ArrayList = New ArrayList
            Dim actorNames As ArrayList = New ArrayList

            ' Actor ids are taken from link rows for the stored IDMovie, then each id is resolved
            ' to names. An id with several actor rows adds every matching name.
            For j = 0 To (MysqlDtActorLinkMovie.Rows.Count - 1)
                Dim idActor = MysqlDtActorLinkMovie.Rows(j).Item("idActor").ToString
                Dim idMovie = MysqlDtActorLinkMovie.Rows(j).Item("idMovie").ToString
                If idMovie = My.Settings.IDMovie Then
                    actorIds.Add(idActor)
                End If
            Next

            For Each linkedActorId In actorIds
                For f = 0 To (MysqlDtActors.Rows.Count - 1)
                    Dim idActor = MysqlDtActors.Rows(f).Item("idActor").ToString
                    Dim strActor = MysqlDtActors.Rows(f).Item("strActor").ToString
                    If linkedActorId = idActor Then
                        actorNames.Add(strActor)
                    End If

                Next
            Next


            Dim actorCount As Integer = 0
            Dim actorIndex As Integer = 0
            Dim castLength As Integer
            actorCount = actorNames.Count


            ' VB array bounds are inclusive, so this holds actorCount+1 slots. The last slot stays Nothing,
            ' and String.Join adds it as an empty string.
            Dim castParts(actorCount) As String

            Do While actorIndex <= (actorCount - 1)
                castParts(actorIndex) = actorNames(actorIndex) & " / "
                actorIndex = actorIndex + 1
            Loop

            ' Example: names A and B give "A / B / " (8 characters). Removing the last two leaves
            ' "A / B ", and Trim gives "A / B". With no names, the text is empty and stays empty.
            Dim castText As String = String.Join("", castParts)
            castLength = castText.Length
            If castLength >= 2 Then
                My.Settings.Cast = castText.Substring(0, castLength - 2).Trim
            Else
                My.Settings.Cast = castText.Trim
            End If
            ' All settings are written before Form3 is created and shown.
            Dim myForm3 As Form3 = New Form3()

            myForm3.Show()

        End If
        ' Clearing the selected-items collection deselects the items in ListView1.
        selectedMovieCollections.Clear()
    End Sub

    ''' <summary>
    ''' Runs the movie lookup only when the list has items and a connection is usable for the
    ''' configured backend. Errors are reported in a message box.
    ''' </summary>
    Private Sub ShowInfoToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ShowInfoToolStripMenuItem.Click
        Try
            If My.Settings.Connection = "MySQL" Then
                If MysqlConn.State() <> ConnectionState.Closed And ListView1.Items.Count > 0 Then
                    getMovieDetails()

                End If

            End If
            If My.Settings.Connection = "SQLite" Then
                If SQLconnect.State() <> ConnectionState.Closed And ListView1.Items.Count > 0 Then
                    getMovieDetails()
                End If


                ' This check comes after the one above. An already open connection is used as it
                ' is; a closed one is opened just for the lookup and closed afterwards.
                If SQLconnect.State() = ConnectionState.Closed And ListView1.Items.Count > 0 Then
                    SQLconnect.Open()
                    getMovieDetails()
                    SQLconnect.Close()
                End If

            End If

        Catch ex As Exception
            MsgBox(ex.Message & "   " & ex.ToString)
        End Try
    End Sub

    Private Sub SearchFileToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs)


        ' Returns at once when the sets table is empty. Otherwise it shows a message with the id
        ' and name of every file whose name contains the given text.
        If MysqlDtSets.Rows.Count = 0 Then
            Exit Sub
        End If

        Dim filename1 As String
        Dim idfile1 As String
        For h = 0 To (MysqlDtFiles.Rows.Count - 1)
            filename1 = MysqlDtFiles.Rows(h).Item("strFileName").ToString
            idfile1 = MysqlDtFiles.Rows(h).Item("idFile").ToString
            If filename1.Contains("Crazy") Then
                MsgBox(idfile1 & " = = " & filename1)
            End If
        Next


    End Sub

    Private Sub restoreGetNewTables()
        Label19.Text = "Importing changes"
        Label19.Update()

        ' The new Value must not exceed the bar's Maximum, or setting it throws.
        ProgressBar1.Value = ProgressBar1.Value + 1

        ' Fill adds to whatever rows a table already holds, so the tables are emptied first to end
        ' up with only the backup's rows.
        DtBookmark.Rows.Clear()
        DtEpisode.Rows.Clear()
        DtFiles.Rows.Clear()
        DtGenreLinkMovie.Rows.Clear()
        DtGenres.Rows.Clear()
        DtMovies.Rows.Clear()
        DtPath.Rows.Clear()
        DtSets.Rows.Clear()
        ' Backslashes in the path from settings are doubled before it is placed in the connection
        ' string.
        Dim backupPathEscaped As String = My.Settings.BackupRestore.Replace("\", "\\")
        SQLconnectBackup.ConnectionString = "Data Source=" & backupPathEscaped & ";"
        SQLconnectBackup.Open()

        ' Each adapter reads one whole backup table. The named tables must exist in the backup
        ' file, or Fill throws.
        adptBookmark = New SQLite.SQLiteDataAdapter("SELECT * FROM bookmark", SQLconnectBackup)
        adptEpisode = New SQLite.SQLiteDataAdapter("SELECT * FROM episode", SQLconnectBackup)
        adptFiles = New SQLite.SQLiteDataAdapter("SELECT * FROM files", SQLconnectBackup)
        adptGenreLinkMovie = New SQLite.SQLiteDataAdapter("SELECT * FROM genrelinkmovie", SQLconnectBackup)
        adptGenres = New SQLite.SQLiteDataAdapter("SELECT * FROM genre", SQLconnectBackup)
        adptMovies = New SQLite.SQLiteDataAdapter("SELECT * FROM movie", SQLconnectBackup)
        adptPath = New SQLite.SQLiteDataAdapter("SELECT * FROM path", SQLconnectBackup)
        adptSets = New SQLite.SQLiteDataAdapter("SELECT * FROM sets", SQLconnectBackup)

        adptBookmark.Fill(DtBookmark)
        adptEpisode.Fill(DtEpisode)
        adptFiles.Fill(DtFiles)
        adptGenreLinkMovie.Fill(DtGenreLinkMovie)
        adptGenres.Fill(DtGenres)
        adptMovies.Fill(DtMovies)
        adptPath.Fill(DtPath)
        adptSets.Fill(DtSets)

        ' The backup connection is open only while the tables are read.
        SQLconnectBackup.Close()

    End Sub

End Class
