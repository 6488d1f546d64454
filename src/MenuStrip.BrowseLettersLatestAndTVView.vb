' Builds the contents of ListView1 from the in-memory movie and TV-show tables and handles the
' toolbar, menu and list events around it. Each list builder filters rows with LINQ, either by the
' first letter picked in cboLetter or by the ten highest ids. It then turns each row into a
' ListViewItem whose Tag holds the row id and whose colour and trailing " *" depend on
' My.Settings.TreeType. The items are sorted with SortListArray and replace the list's contents.
' My.Settings.Group and TreeType are shared state: the toolbar handler sets them, and the builders
' and the selection handler read them.
Imports MySql.Data.MySqlClient
Imports System.Data.SQLite
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports System.CodeDom

Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form

#Region "SORT MOVIES"

    ''' <summary>
    ''' Lists the movies whose title starts with the letter in cboLetter. The match ignores case,
    ''' and an empty cboLetter.Text matches every row.
    ''' </summary>
    Private Sub sortMoviesByLetter()

        ' Items are collected in an ArrayList so they can be sorted before one AddRange call,
        ' instead of being added to the ListView one at a time.
        Dim listItems As New ArrayList
        Dim sortAscending As Boolean = True

        Dim movies = From movieRow In MysqlDtMovies.Rows.Cast(Of System.Data.DataRow)() _
            Where movieRow("c00").ToString.StartsWith(cboLetter.Text, True, Nothing)
        Select _
            movieTitle = movieRow("c00").ToString, _
            movieTitleSort = movieRow("c10").ToString, _
            year = movieRow("c07"), _
            idMovie = movieRow("idMovie"), _
            idSet = movieRow("idSet"), _
            sortTitle = movieRow("c10"), _
            genres = movieRow("c14")

        Dim SortedListComparer As SortListArray

        For Each Row In movies

            Dim title As String = Row.movieTitle
            Dim TitleSort As String = Row.movieTitleSort
            Dim Year As String = CStr(Row.year)

            Dim lvi As New ListViewItem
            ' Rows produce items only when TreeType is "SETS" or "GENRES". With any other value
            ' the list ends up empty after the Clear below.
            If My.Settings.TreeType = "SETS" Then
                ' An empty sort title falls back to the title.
                If TitleSort.Length = 0 Then
                    ' A null (DBNull) idSet converts to an empty string, so such movies take the
                    ' Black branch. A movie with a set is shown as, for example, "Alien (1979) *"
                    ' in DarkGreen.
                    If Row.idSet.ToString.Length > 0 Then
                        lvi.Tag = Row.idMovie
                        lvi.ForeColor = Color.DarkGreen
                        lvi.Text = Row.movieTitle & " (" & Year & ")" & " *"
                    Else
                        lvi.Tag = Row.idMovie
                        lvi.ForeColor = Color.Black
                        lvi.Text = Row.movieTitle & " (" & Year & ")"
                    End If
                    listItems.Add(lvi)
                Else
                    If Row.idSet.ToString.Length > 0 Then
                        lvi.Tag = Row.idMovie
                        lvi.ForeColor = Color.DarkGreen
                        lvi.Text = Row.movieTitleSort & " (" & Year & ")" & " *"
                    Else
                        lvi.Tag = Row.idMovie
                        lvi.ForeColor = Color.Black
                        lvi.Text = Row.movieTitleSort & " (" & Year & ")"
                    End If
                    listItems.Add(lvi)
                End If
            End If
            ' In genre mode the marker flags movies that have no genres. An empty genres value
            ' gives red text with " *", such as "Alien (1979) *".
            If My.Settings.TreeType = "GENRES" Then
                If TitleSort.Length = 0 Then
                    If Row.genres.ToString.Length = 0 Then
                        lvi.Tag = Row.idMovie
                        lvi.ForeColor = Color.Red
                        lvi.Text = Row.movieTitle & " (" & Year & ")" & " *"
                    Else
                        lvi.Tag = Row.idMovie
                        lvi.ForeColor = Color.Black
                        lvi.Text = Row.movieTitle & " (" & Year & ")"
                    End If
                    listItems.Add(lvi)
                Else
                    If Row.genres.ToString.Length = 0 Then
                        lvi.Tag = Row.idMovie
                        lvi.ForeColor = Color.Red
                        lvi.Text = Row.movieTitleSort & " (" & Year & ")" & " *"
                    Else
                        lvi.Tag = Row.idMovie
                        lvi.ForeColor = Color.Black
                        lvi.Text = Row.movieTitleSort & " (" & Year & ")"
                    End If
                    listItems.Add(lvi)
                End If
            End If

        Next

        ' SortListArray is built with sortAscending = True and orders the collected items before
        ' they are shown.
        SortedListComparer = New SortListArray(sortAscending)
        listItems.Sort(SortedListComparer)
        ListView1.Items.Clear()
        ' ToArray with GetType(ListViewItem) returns a typed ListViewItem array, which AddRange
        ' needs. A plain Object array would not match.
        ListView1.Items.AddRange(listItems.ToArray(GetType(ListViewItem)))
    End Sub
    ''' <summary>
    ''' TV version of the letter filter. Show items carry no year, and they are produced only when
    ''' TreeType is "GENRES", so in any other mode the list is cleared and left empty.
    ''' </summary>
    Private Sub sortMoviesByLetterTV()

        Dim listItems As New ArrayList
        Dim sortAscending As Boolean = True

        Dim SortedListComparer As SortListArray

        Dim shows = From showRow In MysqlDtTVShow.Rows.Cast(Of System.Data.DataRow)() _
        Where showRow("c00").ToString.StartsWith(cboLetter.Text, True, Nothing)
        Select _
            movieTitle = showRow("c00"), _
            movieTitleSort = showRow("c15").ToString, _
            idShow = showRow("idShow"), _
            sortTitle = showRow("c15"), _
            genres = showRow("c08")

        For Each Row In shows

            Dim title As String = Row.movieTitle
            Dim TitleSort As String = Row.movieTitleSort

            Dim lvi As New ListViewItem
            ' Shows with no genres are marked red with " *", the same way as movies in genre mode.
            If My.Settings.TreeType = "GENRES" Then
                If TitleSort.Length = 0 Then
                    If Row.genres.ToString.Length = 0 Then
                        lvi.Tag = Row.idShow
                        lvi.ForeColor = Color.Red
                        lvi.Text = Row.movieTitle & " *"
                    Else
                        lvi.Tag = Row.idShow
                        lvi.ForeColor = Color.Black
                        lvi.Text = Row.movieTitle
                    End If
                    listItems.Add(lvi)
                Else
                    If Row.genres.ToString.Length = 0 Then
                        lvi.Tag = Row.idShow
                        lvi.ForeColor = Color.Red
                        lvi.Text = Row.movieTitleSort & " *"
                    Else
                        lvi.Tag = Row.idShow
                        lvi.ForeColor = Color.Black
                        lvi.Text = Row.movieTitleSort
                    End If
                    listItems.Add(lvi)
                End If
            End If
        Next

        SortedListComparer = New SortListArray(sortAscending)
        listItems.Sort(SortedListComparer)
        ListView1.Items.Clear()
        ListView1.Items.AddRange(listItems.ToArray(GetType(ListViewItem)))

    End Sub
    ''' <summary>
    ''' Clears the other two filters so that only the chosen letter applies, then rebuilds the movie
    ''' list. Any exception is shown in a message box instead of being passed on.
    ''' </summary>
    Private Sub cboLetter_TextChanged(sender As System.Object, e As System.EventArgs)
        Try
            cboMain.ResetText()
            txtFind.Text = Nothing

            sortMoviesByLetter()
        Catch ex As Exception
            MsgBox(ex.Message & "   " & ex.ToString)
        End Try
    End Sub

#Region "Sort Latest Movie"
    ''' <summary>
    ''' Lists the movies whose idMovie is above the highest idMovie minus 10. For example, a maximum
    ''' of 250 gives lastID 240, so ids 241 to 250 are listed, which is at most ten movies if ids
    ''' are unique.
    ''' </summary>
    Private Sub latestMovies()
        Dim listItems As New ArrayList
        Dim sortAscending As Boolean = True

        Dim SortedListComparer As SortListArray

        ' CInt converts each idMovie before Max, so lastID is an Integer. The Where clause below
        ' compares the raw column value with it.
        Dim lastID As Integer = (Aggregate q In MysqlDtMovies Into Max(CInt(q("idMovie")))) - 10

        Dim movies = From movieRow In MysqlDtMovies.Rows.Cast(Of System.Data.DataRow)() _
         Where movieRow("idMovie") > lastID
        Select _
            movieTitleSort = movieRow("c10").ToString, _
            movieTitle = movieRow("c00").ToString, _
            year = movieRow("c07"), _
            idMovie = movieRow("idMovie"), _
            idSet = movieRow("idSet"), _
            genres = movieRow("c14").ToString

        For Each Row In movies

            Dim title As String = Row.movieTitle
            ' Like the letter views, this uses SortTitle and falls back to Title when SortTitle is
            ' empty.
            Dim TitleSort As String = Row.movieTitleSort
            Dim Year As String = CStr(Row.year)

            Dim lvi As New ListViewItem
            ' Unlike the letter views, this method adds an item for every matching row, whatever
            ' the TreeType. Only the colour and marker depend on the mode.
            If TitleSort.Length = 0 Then
                lvi.Text = Row.movieTitle & " (" & Year & ")"
                lvi.Tag = Row.idMovie

                ' In this branch, any mode other than "SETS" first sets Black. Genre mode can then
                ' turn the item red. In set mode, a movie without a set keeps the default colour.
                If My.Settings.TreeType = "SETS" Then
                    If Row.idSet.ToString.Length > 0 Then
                        lvi.ForeColor = Color.DarkGreen
                        lvi.Text = lvi.Text & " " & "*"
                    End If
                Else
                    lvi.ForeColor = Color.Black
                End If

                If My.Settings.TreeType = "GENRES" Then
                    ' The genres value was already turned into a string by the query (a null gives
                    ' an empty string), so Length can be read directly.
                    If Row.genres.Length = 0 Then
                        lvi.ForeColor = Color.Red
                        lvi.Text = lvi.Text & " " & "*"
                    End If
                End If

                listItems.Add(lvi)
            Else

                lvi.Text = Row.movieTitleSort & " (" & Year & ")"
                lvi.Tag = Row.idMovie

                ' In the sort-title branch, Black is set only in set mode. In genre mode, items
                ' with genres keep the ListView's default colour.
                If My.Settings.TreeType = "SETS" Then
                    If Row.idSet.ToString.Length > 0 Then
                        lvi.ForeColor = Color.DarkGreen
                        lvi.Text = lvi.Text & " " & "*"
                    Else
                        lvi.ForeColor = Color.Black
                    End If
                End If

                If My.Settings.TreeType = "GENRES" Then
                    If Row.genres.Length = 0 Then
                        lvi.ForeColor = Color.Red
                        lvi.Text = lvi.Text & " " & "*"
                    End If
                End If

                listItems.Add(lvi)
            End If

        Next

        SortedListComparer = New SortListArray(sortAscending)
        listItems.Sort(SortedListComparer)

        ListView1.Items.Clear()
        ListView1.Items.AddRange(listItems.ToArray(GetType(ListViewItem)))

    End Sub

    ''' <summary>
    ''' Lists the TV shows whose idShow is within 10 of the highest idShow. For example, a maximum
    ''' of 42 gives lastID 32, so ids 33 to 42 are listed. Items are added in every TreeType, and
    ''' only genre mode adds colour and markers.
    ''' </summary>
    Private Sub latestTVShows()

        Dim listItems As New ArrayList
        Dim sortAscending As Boolean = True

        Dim SortedListComparer As SortListArray

        Dim lastID As Integer = (Aggregate q In MysqlDtTVShow Into Max(CInt(q("idShow")))) - 10

        Dim shows = From showRow In MysqlDtTVShow.Rows.Cast(Of System.Data.DataRow)() _
        Where showRow("idShow") > lastID
        Select _
            movieTitle = showRow("c00"), _
            movieTitleSort = showRow("c15").ToString, _
            idShow = showRow("idShow"), _
            sortTitle = showRow("c15"), _
            genres = showRow("c08").ToString

        For Each Row In shows

            Dim title As String = Row.movieTitle
            Dim TitleSort As String = Row.movieTitleSort

            Dim lvi As New ListViewItem
            ' The sort title from the query is shown when it is non-empty, otherwise the plain
            ' title. No year is appended for shows.
            If TitleSort.Length = 0 Then
                lvi.Text = Row.movieTitle
                lvi.Tag = Row.idShow

                If My.Settings.TreeType = "GENRES" Then
                    If Row.genres.Length = 0 Then
                        lvi.ForeColor = Color.Red
                        lvi.Text = lvi.Text & " " & "*"
                    End If
                End If

                listItems.Add(lvi)
            Else
                lvi.Text = Row.movieTitleSort
                lvi.Tag = Row.idShow

                If My.Settings.TreeType = "GENRES" Then
                    If Row.genres.Length = 0 Then
                        lvi.ForeColor = Color.Red
                        lvi.Text = lvi.Text & " " & "*"
                    End If
                End If

                listItems.Add(lvi)
            End If

        Next

        SortedListComparer = New SortListArray(sortAscending)
        listItems.Sort(SortedListComparer)
        ListView1.Items.Clear()
        ListView1.Items.AddRange(listItems.ToArray(GetType(ListViewItem)))
    End Sub

    ''' <summary>
    ''' A variant of latestMovies that reads the columns "Title", "CompareTitle" and "Year" instead
    ''' of the c-numbered ones. It applies no colour or marker, so every item keeps the default
    ''' colour.
    ''' </summary>
    Private Sub latestMovies1()

        Dim listItems As New ArrayList
        Dim sortAscending As Boolean = True

        Dim SortedListComparer As SortListArray

        ' The same ten-id window as latestMovies, for example a maximum id of 250 gives ids 241 to
        ' 250.
        Dim lastID As Integer = (Aggregate q In MysqlDtMovies Into Max(CInt(q("idMovie")))) - 10

        Dim movies = From movieRow In MysqlDtMovies.Rows.Cast(Of System.Data.DataRow)() Where movieRow("idMovie") > lastID
                    Select movieTitle = movieRow("Title"), movieTitleSort = movieRow("CompareTitle"), year = movieRow("Year"), idMovie = movieRow("idMovie")

        For Each Row In movies

            Dim title As String = Row.movieTitle
            Dim TitleSort As String = Row.movieTitleSort
            Dim Year As String = CStr(Row.year)

            Dim lvi As New ListViewItem
            If TitleSort.Length = 0 Then
                lvi.Text = Row.movieTitle & " (" & Year & ")"
                lvi.Tag = Row.idMovie
                listItems.Add(lvi)
            Else

                lvi.Text = Row.movieTitleSort & " (" & Year & ")"
                lvi.Tag = Row.idMovie
                listItems.Add(lvi)
            End If

        Next

        SortedListComparer = New SortListArray(sortAscending)
        listItems.Sort(SortedListComparer)
        ListView1.Items.Clear()
        ListView1.Items.AddRange(listItems.ToArray(GetType(ListViewItem)))

    End Sub



#End Region

#End Region
    ''' <summary>
    ''' Switches the window to TV shows in genre mode. Group and TreeType are set first because the
    ''' list builders and ListView1_SelectedIndexChanged read them.
    ''' </summary>
    Private Sub ToolStripButton2_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton2.Click

        Try
            ' Drawing stays suspended until ResumeDrawing in Finally, so the many control changes
            ' repaint once.
            SuspendDrawing(Me)
            My.Settings.Group = "TVSHOWS"
            My.Settings.TreeType = "GENRES"

            ' Clears the letter, combo and search filters, so that the TV list starts unfiltered.
            cboMain.ResetText()
            cboLetter.Text = Nothing
            txtFind.Text = Nothing

            Panel1.SendToBack()
            Panel4.SendToBack()

            ' Clears the picture and detail labels, so that data from the previous selection is
            ' not shown next to the TV list.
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
            Label6.Text = Nothing
            Label10.Text = Nothing
            Label8.Text = Nothing
            Label15.Text = Nothing

            Button3.Visible = True
            Button1.Visible = True

            ' The genre autocomplete and the right-click genre entries are loaded before the list
            ' and tree are filled.
            getAutocomplete_Genres_TV()
            getGenresToRightClick_TV()

            Button21.Text = "Genres"
            Button22.Visible = False

            fillListView_Frodo_TV()
            fillTreeView_Frodo_Genres_TV()
            ToolStripButton7.Text = "Latest TV Series"

            ' cboMain is emptied before fillComboTV, so movie entries do not stay mixed in with
            ' the TV entries.
            cboMain.Items.Clear()
            fillComboTV()

        Catch ex As Exception
            ' Any failure in the switch is reported in a message box. Finally still resumes
            ' drawing, so the form does not stay frozen.
            MsgBox(ex.Message & "   " & ex.ToString)
        Finally
            ResumeDrawing(Me)
        End Try


    End Sub



    ''' <summary>
    ''' Clears the letter and combo filters, then shows the latest movies.
    ''' </summary>
    Private Sub ToolStripButton4_Click(sender As System.Object, e As System.EventArgs)
        cboMain.ResetText()
        cboLetter.Text = Nothing

        latestMovies()
    End Sub

    Private Sub ToolStripButton5_Click(sender As System.Object, e As System.EventArgs)
        fillCombo()
    End Sub

    Private Sub ToolStripButton6_Click(sender As System.Object, e As System.EventArgs)
    End Sub


    ''' <summary>
    ''' SQLconnect is opened only for the length of SaveSQLite_Sets_Frodo and is closed once it
    ''' returns.
    ''' </summary>
    Private Sub Button4_Click_1(sender As System.Object, e As System.EventArgs)

        SQLconnect.Open()
        SaveSQLite_Sets_Frodo()
        SQLconnect.Close()

    End Sub


    ''' <summary>
    ''' Clears every filter and the new-set text, then reloads the full movie list through
    ''' fillListView_Frodo.
    ''' </summary>
    Private Sub Button14_Click_1(sender As System.Object, e As System.EventArgs)
        cboLetter.Text = Nothing
        cboMain.ResetText()
        txtFind.Text = Nothing
        txtNewSet.Text = Nothing
        ListView1.Items.Clear()
        fillListView_Frodo()
    End Sub

    Private Sub SettingsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SettingsToolStripMenuItem.Click

        ' Show opens the settings form without blocking, so the main window stays usable while it
        ' is open.
        Dim settingsForm As New frmSettings
        settingsForm.Show()

    End Sub


    Private Sub Panel1_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles Panel1.Paint

    End Sub

    Private Sub Label8_Click(sender As System.Object, e As System.EventArgs) Handles Label8.Click

    End Sub

    ''' <summary>
    ''' Loads the detail panel for the selected item, based on My.Settings.Group. Any Group value
    ''' other than "TVSHOWS" or "MOVIES" does nothing. Errors are shown in a message box.
    ''' </summary>
    Private Sub ListView1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ListView1.SelectedIndexChanged

        Try
            If My.Settings.Group = "TVSHOWS" Then
                getTVInfo()
            End If
            If My.Settings.Group = "MOVIES" Then
                getMovieInfo()

            End If
        Catch ex As Exception
            MsgBox(ex.Message & " " & ex.ToString)
        End Try


    End Sub

End Class
