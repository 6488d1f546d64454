' Movie-library form code behind toolbar buttons, letter filtering and a disk check of movie
' files. The handlers reset the search controls (cboMain, cboLetter, txtFind), pick the movie or
' TV routine from My.Settings.Group, and wrap the work in SuspendDrawing/ResumeDrawing. fileInfo
' joins the cached file, path and movie tables into local file paths, then reads each file from
' disk. emptyGenres and emptyGenresTV fill ListView1 from the cached movie or show rows, with
' every item marked in red.
Imports System
Imports System.Xml.XPath
Imports System.Data
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb
Imports System.IO
Imports System.Text.RegularExpressions
Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form

    Private Sub fileInfo()

        ' Each query reads the cached DataTables in memory; no database is queried here.
        Dim QuerySQLmovies = From row In MysqlDtMovies.Rows Select idMovie = row("idMovie"), idfiles = row("idFile")
        Dim QuerySQLPath = From row In MysqlDtPath.Rows Select idpath = row("idPath"), strPath = row("strPath")
        Dim QuerySQLfiles = From row In MysqlDtFiles.Rows Where row("strFilename").ToString.Length > 0 Order By row("strFilename") Select idpath = row("idPath"), idfile = row("idFile"), strFilename = row("strFilename")
        Dim QuerySQLepisodes = From row In MysqlDtEpisode.Rows Select idEpisode = row("idEpisode"), idfile = row("idFile")

        ' Pairs every named file with its folder; a file whose idPath has no path row is dropped
        ' by the inner join.
        Dim QueryJoinpath = From fileRow In QuerySQLfiles
                           Join pathRow In QuerySQLPath On fileRow.idpath Equals pathRow.idpath
                           Select fileRow.idfile, pathRow.strPath, fileRow.strFilename

        ' Only files referenced by a movie row reach the loop below, so TV episode files are not
        ' checked here.
        Dim QueryJoinFiles = From movieRow In QuerySQLmovies
                             Join fileWithPath In QueryJoinpath On fileWithPath.idfile Equals movieRow.idfiles
                             Select fileWithPath.strPath, fileWithPath.strFilename

        Dim QueryJoinEpisodes = From episodeRow In QuerySQLepisodes
                                Join fileWithPath In QueryJoinpath On episodeRow.idfile Equals fileWithPath.idfile
                                Select fileWithPath.strPath, fileWithPath.strFilename

        Dim fullPath As String
        Dim backslashPath As String
        Dim localPath As String

        For Each drValue In QueryJoinFiles

            ' The stored path is assumed to end with its separator, because the name is appended
            ' directly.
            fullPath = drValue.strPath & drValue.strFilename
            backslashPath = fullPath.Replace("/", "\")
            localPath = backslashPath.Replace("smb:", "")

            Dim fileOnDisk As System.IO.FileInfo

            fileOnDisk = New IO.FileInfo(localPath)

            ' Reading Length on a missing file throws FileNotFoundException, which ends the whole
            ' loop and reaches the caller's Catch. Only files of exactly 22528 bytes are reported.
            If fileOnDisk.Length = 22528 Then MsgBox(fileOnDisk.Name & " ===" & fileOnDisk.CreationTime.ToString & " ===" & fileOnDisk.Extension & " ===" & fileOnDisk.Length)

        Next

    End Sub

    ''' <summary>
    ''' Runs the disk check. "done" is shown even after an error, because the message follows the
    ''' Try block.
    ''' </summary>
    Private Sub Button27_Click(sender As System.Object, e As System.EventArgs) Handles Button27.Click
        Try
            fileInfo()

        Catch ex As Exception
            MsgBox(ex.Message & ex.ToString)

        End Try
        MsgBox("done")

    End Sub

    Private Sub emptyGenres()
        Dim listItems As New ArrayList
        Dim useCollator As Boolean = True
        ' Rows without a title (c00) are skipped. A DBNull c04 becomes "" through ToString, so it
        ' counts as having no sort title.
        Dim collatorSort = From row In MysqlDtMovies.Rows Where row("c00").ToString.Length > 0 Order By row("c04") Select movieTitle = row("c00"), movieTitleSort = row("c04"), year = row("c07"), idMovie = row("idMovie")
        Dim strSort As String
        Dim strTitle As String
        Dim strTitleYear As String

        For Each rowCollator In collatorSort

            strTitle = rowCollator.movieTitle.ToString
            strSort = rowCollator.movieTitleSort.ToString
            strTitleYear = rowCollator.year.ToString

            Dim itm As New ListViewItem
            ' The sort title is shown when present, otherwise the plain title, e.g. c00 "Alien",
            ' empty c04, c07 "1979" gives "Alien (1979) *". The red colour and the trailing star
            ' are applied on both branches.
            If strSort.Length = 0 Then

                itm.Text = rowCollator.movieTitle & " (" & strTitleYear & ")"
                itm.Tag = rowCollator.idMovie
                itm.ForeColor = Color.Red
                itm.Text = itm.Text & " *"
                listItems.Add(itm)
            Else
                itm.Text = rowCollator.movieTitleSort & " (" & strTitleYear & ")"
                itm.Tag = rowCollator.idMovie
                itm.ForeColor = Color.Red
                itm.Text = itm.Text & " *"
                listItems.Add(itm)
            End If
        Next
        ' The final order comes from this comparer, so the query's Order By only sets the order
        ' before the sort.
        Dim sortClass As New SortListArray(useCollator)
        listItems.Sort(sortClass)

        ListView1.Items.Clear()
        ' ToArray with a type yields a ListViewItem array, which AddRange needs; a plain object
        ' array would not be accepted.
        ListView1.Items.AddRange(listItems.ToArray(GetType(ListViewItem)))

    End Sub

    Private Sub emptyGenresTV()
        Dim listItems As New ArrayList
        Dim useCollator As Boolean = True
        ' Same as emptyGenres but for shows, without a year, with idShow in the Tag.
        Dim collatorSort = From row In MysqlDtTVShow.Rows Where row("c00").ToString.Length > 0 Order By row("c04") Select movieTitle = row("c00"), movieTitleSort = row("c04"), idShow = row("idShow")
        Dim strSort As String
        Dim strTitle As String

        For Each rowCollator In collatorSort

            strTitle = rowCollator.movieTitle.ToString
            strSort = rowCollator.movieTitleSort.ToString

            Dim itm As New ListViewItem
            ' Text is the sort title when present, else the title, e.g. "Lost" with no c04 shows
            ' as "Lost *".
            If strSort.Length = 0 Then

                itm.Text = rowCollator.movieTitle
                itm.Tag = rowCollator.idShow
                itm.ForeColor = Color.Red
                itm.Text = itm.Text & " *"
                listItems.Add(itm)
            Else
                itm.Text = rowCollator.movieTitleSort
                itm.Tag = rowCollator.idShow
                itm.ForeColor = Color.Red
                itm.Text = itm.Text & " *"
                listItems.Add(itm)
            End If
        Next
        Dim sortClass As New SortListArray(useCollator)
        listItems.Sort(sortClass)

        ListView1.Items.Clear()
        ListView1.Items.AddRange(listItems.ToArray(GetType(ListViewItem)))

    End Sub

    ''' <summary>
    ''' Switches to the genre tree. TreeType is set before the tree, the autocomplete list and the
    ''' right-click genres are rebuilt, and ListView1 is then refilled by emptyGenres.
    ''' </summary>
    Private Sub ToolStripButton3_Click_1(sender As System.Object, e As System.EventArgs)
        Try
            SuspendDrawing(Me)
            cboMain.ResetText()
            cboLetter.Text = Nothing
            txtFind.Text = Nothing
            Button3.Visible = True
            Button1.Visible = True
            Panel1.SendToBack()
            Panel4.SendToBack()
            TreeView1.BringToFront()
            My.Settings.TreeType = "GENRES"
            getAutocomplete_Genres()

            TreeView1.Nodes.Clear()

            fillTreeView_Frodo_Genres()

            getGenresToRightClick()

            emptyGenres()


        Catch ex As Exception
            MsgBox(ex.Message & "   " & ex.ToString)
        Finally
            ' Drawing is resumed in Finally so the form repaints even if a step above throws.
            ResumeDrawing(Me)
        End Try
    End Sub

    Private Sub cboLetter_Click(sender As System.Object, e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Reloads the full list for the current group. Group values other than "MOVIES" and "TVSHOWS"
    ''' leave every control untouched.
    ''' </summary>
    Private Sub ToolStripButton6_Click_1(sender As System.Object, e As System.EventArgs) Handles ToolStripButton6.Click
        Try
            SuspendDrawing(Me)
            If My.Settings.Group = "MOVIES" Then
                cboLetter.Text = Nothing
                cboMain.ResetText()
                txtFind.Text = Nothing
                txtNewSet.Text = Nothing
                ' Clearing first means an exception in the fill routine leaves an empty list, not
                ' the old one.
                ListView1.Items.Clear()

                fillListView_Frodo()


            End If
            If My.Settings.Group = "TVSHOWS" Then
                cboLetter.Text = Nothing
                cboMain.ResetText()
                txtFind.Text = Nothing
                txtNewSet.Text = Nothing
                ListView1.Items.Clear()

                fillListView_Frodo_TV()


            End If

        Catch ex As Exception
            MsgBox(ex.Message & "   " & ex.ToString)
        Finally
            ResumeDrawing(Me)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the latest movies or shows, after the letter, path and search filters are cleared so
    ''' they don't apply to the new list.
    ''' </summary>
    Private Sub ToolStripButton7_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton7.Click
        Try
            SuspendDrawing(Me)
            If My.Settings.Group = "MOVIES" Then
                cboMain.ResetText()
                cboLetter.Text = Nothing
                txtFind.Text = Nothing


                latestMovies()
            End If

            If My.Settings.Group = "TVSHOWS" Then
                cboMain.ResetText()
                cboLetter.Text = Nothing
                txtFind.Text = Nothing

                latestTVShows()
            End If

        Catch ex As Exception
            MsgBox(ex.Message & "   " & ex.ToString)
        Finally
            ResumeDrawing(Me)
        End Try
    End Sub

    ''' <summary>
    ''' Fires on every text change of cboLetter, including changes made in code by the other
    ''' handlers here, so each such reset also reruns the letter sort.
    ''' </summary>
    Private Sub ToolStripComboBox1_TextChanged(sender As System.Object, e As System.EventArgs) Handles cboLetter.TextChanged
        Try
            SuspendDrawing(Me)
            If My.Settings.Group = "MOVIES" Then
                ' cboLetter is not cleared here, because doing so would raise this event again. A
                ' cleared letter keeps cboMain's path, which cboMain's own handler then lists.
                If cboLetter.Text <> "" Then cboMain.ResetText()
                ' The search box is cleared so only the letter filter applies to the new list.
                txtFind.Text = Nothing
                sortMoviesByLetter()
            End If
            If My.Settings.Group = "TVSHOWS" Then
                If cboLetter.Text <> "" Then cboMain.ResetText()
                txtFind.Text = Nothing
                sortMoviesByLetterTV()
            End If
        Catch ex As Exception
            MsgBox(ex.Message & "   " & ex.ToString)
        Finally
            ResumeDrawing(Me)
        End Try
    End Sub

    ''' <summary>
    ''' Like ToolStripButton3 but for either group, filling the list with the full movie or show set
    ''' instead of emptyGenres.
    ''' </summary>
    Private Sub ToolStripButton8_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton8.Click
        Try

            If My.Settings.Group = "MOVIES" Then
                SuspendDrawing(Me)
                cboMain.ResetText()
                cboLetter.Text = Nothing
                txtFind.Text = Nothing
                Button3.Visible = True
                Button1.Visible = True
                Panel1.SendToBack()
                Panel4.SendToBack()
                TreeView1.BringToFront()
                ' TreeType is saved in the settings before the genre tree is rebuilt, so later
                ' code sees the genre mode.
                My.Settings.TreeType = "GENRES"
                getAutocomplete_Genres()

                TreeView1.Nodes.Clear()

                fillTreeView_Frodo_Genres()

                getGenresToRightClick()

                fillListView_Frodo()

            End If

            ' The TV branch uses the TV routines for the tree, the right-click genres and the
            ' list, while the autocomplete and control resets are shared with the movie branch.
            If My.Settings.Group = "TVSHOWS" Then

                cboMain.ResetText()
                cboLetter.Text = Nothing
                txtFind.Text = Nothing
                Button3.Visible = True
                Button1.Visible = True
                Panel1.SendToBack()
                Panel4.SendToBack()
                TreeView1.BringToFront()
                My.Settings.TreeType = "GENRES"
                getAutocomplete_Genres()

                fillTreeView_Frodo_Genres_TV()

                getGenresToRightClick_TV()

                fillListView_Frodo_TV()

                ResumeDrawing(Me)

            End If



        Catch ex As Exception
            MsgBox(ex.Message & "   " & ex.ToString)
        Finally
            ResumeDrawing(Me)
        End Try
    End Sub

End Class
