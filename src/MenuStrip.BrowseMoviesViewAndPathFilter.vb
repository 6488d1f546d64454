' Drives the path filter of the browse view: fillComboTV fills cboMain with the storage paths
' joined to TV shows, and picking an entry runs cboMain_SelectedIndexChanged, which sends movies
' to loadListViewFromCombo and shows to loadListViewFromComboTV according to My.Settings.Group.
' Both loaders keep only rows whose path column begins with the chosen text, build coloured
' ListViewItems, sort them and replace ListView1's contents. The entry "Reset" instead refills the
' full list and sets My.Settings.Search. ToolStripButton1_Click switches the form to movie sets
' and reloads list, tree and combo, while fixSortTitle_SQLite rewrites the movie sort title column
' c10 in SQLite and reloads MysqlDtMovies to match.
Imports MySql.Data.MySqlClient.MySqlException
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb
Imports System.Data
Imports System.Data.SQLite
Imports System.Drawing.Drawing2D
Imports System.Data.Odbc
Imports System.Runtime.InteropServices

Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds entries to cboMain without clearing it first, so a second call lists the same paths
    ''' again after the first set.
    ''' </summary>
    Private Sub fillComboTV()

        'get the season
        '------------------------------------------------------------------------------------------------------------------------------------------
        Dim tvShowRows = From daTVShow In MysqlDtTVShow.Rows.Cast(Of DataRow)()
                         Where Not IsDBNull(daTVShow("idShow"))
                         Select c00 = daTVShow("c00"),
                            c01 = daTVShow("c01"),
                            c02 = daTVShow("c02"),
                            c03 = daTVShow("c03"),
                            c04 = daTVShow("c04"),
                            c05 = daTVShow("c05"),
                            c06 = daTVShow("c06"),
                            c07 = daTVShow("c07"),
                            c08 = daTVShow("c08"),
                            c14 = daTVShow("c14"),
                            idShow = daTVShow("idShow"),
                            c12 = daTVShow("c12"),
                            c13 = daTVShow("c13")

        Dim pathRows = From daPath In MysqlDtPath.Rows.Cast(Of DataRow)()
                           Select idPath = daPath("idPath"),
                           strPath = daPath("strPath")

        ' Both keys are compared through ToString, so the join matches whatever column types the
        ' two tables hold; as an inner join it drops shows whose c13 matches no idPath.
        Dim showPaths = From A In tvShowRows
                          Join B In pathRows On A.c13.ToString Equals B.idPath.ToString
                          Select A.idShow, B.strPath

        Dim distinctShowPaths = (From tv In showPaths
                            Select tv.idShow, tv.strPath).Distinct

        For Each item In distinctShowPaths
        Next

        ' Paths are sorted as strings, and "Reset" is added after them so it is always the last
        ' entry; loadListViewFromComboTV treats that text as the command to list every show again.
        cboMain.Items.AddRange((From a In distinctShowPaths Order By a.strPath Select CStr(a.strPath)).ToArray())
        cboMain.Items.Add("Reset")

    End Sub

    ''' <summary>
    ''' Switches the browser to movies grouped by sets. Group and TreeType are set first because
    ''' loadListViewFromCombo reads them to decide which items to build and how to colour them.
    ''' </summary>
    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click

        Try

            ' Drawing stays suspended for the whole reload and is resumed in Finally, so the form
            ' redraws even when a step throws.
            SuspendDrawing(Me)

            My.Settings.Group = "MOVIES"
            My.Settings.TreeType = "SETS"

            Button21.Text = "Sets"
            Button22.Visible = True

            ' Clears the poster and detail labels so nothing from the previous selection stays
            ' shown after the switch.
            Panel1.SendToBack()
            Panel4.SendToBack()
            Me.PictureBox1.Image = Nothing
            Me.Label14.Text = Nothing
            Me.Label13.Text = Nothing
            Me.Label12.Text = Nothing
            Me.Label3.Text = Nothing
            Me.Label4.Text = Nothing
            Me.Label9.Text = Nothing
            Me.Label2.Text = Nothing
            Me.Label5.Text = Nothing
            Me.Label9.Text = Nothing
            Me.Label6.Text = Nothing
            Me.Label16.Text = Nothing
            Me.Label6.Text = Nothing
            Me.Label10.Text = Nothing
            Me.Label8.Text = Nothing
            Me.Label15.Text = Nothing
            Button3.Visible = True
            Button1.Visible = True

            cboLetter.Text = Nothing

            cboMain.ResetText()
            txtFind.Text = Nothing
            txtNewSet.Text = Nothing

            ListView1.Items.Clear()

            fillListView_Frodo()

            fillTreeView_Frodo_Sets()

            getAutocomplete_Sets()

            getSetsToRightClick()

            ToolStripButton7.Text = "Latest Movies"

            ' The combo items are cleared before fillCombo so the movie paths replace the earlier
            ' entries instead of being appended to them.
            cboMain.Items.Clear()

            fillCombo()

        Catch ex As Exception

            ' Errors are shown to the user and not rethrown; Finally still resumes drawing.
            MsgBox(ex.Message & "   " & ex.ToString)

        Finally
            ResumeDrawing(Me)
        End Try

    End Sub

    ''' <summary>
    ''' Filters ListView1 to the movies under the path chosen in cboMain. "Reset" sets Search to YES
    ''' and leaves the full reload to fillListView_Frodo; any other text sets Search to NO and
    ''' builds the list here.
    ''' </summary>
    Private Sub loadListViewFromCombo()


        If cboMain.Text = "Reset" Then

            My.Settings.Search = "YES"

            ListView1.Items.Clear()

            fillListView_Frodo()

        Else

            My.Settings.Search = "NO"

            Dim listItems As New ArrayList
            Dim sortAscending As Boolean = True

            Dim mymovieTitle As String
            Dim mymovieSortTitle As String
            Dim myyear As String

            Dim item As ListViewItem

            ' A null title reads as "" through ToString. Rows with empty titles and files outside
            ' the chosen path are left out.
            Dim moviesUnderPath = From DaMovies In MysqlDtMovies.Rows.Cast(Of DataRow)() _
            Where DaMovies("c00").ToString.Length > 0 AndAlso DaMovies("c22").ToString.StartsWith(cboMain.Text) _
            Select _
            movieTitle = DaMovies("c00"), _
            movieTitleSort = DaMovies("c10"), _
            year = DaMovies("c07"), _
            idSet = DaMovies("idSet"), _
            genres = DaMovies("c14"), _
            Writer = DaMovies("c06"), _
            idMovie = DaMovies("idMovie")
            ' The filter is a case-sensitive prefix test on c22: with cboMain.Text "/media/films/"
            ' a movie whose c22 is "/media/films/Alien/Alien.mkv" is kept and one under
            ' "/media/Films/" is not. An empty combo text keeps every titled movie.
            For Each Mov In moviesUnderPath

                mymovieTitle = Mov.movieTitle
                mymovieSortTitle = Mov.movieTitleSort
                myyear = Mov.year

                item = New ListViewItem()

                ' Only the SETS and GENRES tree types add items, so under any other TreeType the
                ' list ends empty. The sort title c10 is shown when it is non-empty, else the
                ' title c00, followed by the year in brackets.
                If My.Settings.TreeType = "SETS" Then

                    If mymovieSortTitle.Length = 0 Then

                        ' A non-empty idSet marks set membership: title "Alien", year "1979" and
                        ' idSet 3 give "Alien (1979) *" in dark green, and without a set "Alien
                        ' (1979)" in black. Tag carries idMovie in both cases.
                        If Mov.idSet.ToString.Length > 0 Then
                            item.Tag = Mov.idMovie
                            item.ForeColor = Color.DarkGreen
                            item.Text = Mov.movieTitle & " " & "(" & myyear & ")" & " " & "*"
                        Else
                            item.Tag = Mov.idMovie
                            item.ForeColor = Color.Black
                            item.Text = Mov.movieTitle & " " & "(" & myyear & ")"
                        End If

                        listItems.Add(item)
                    Else

                        ' Same choice using the sort title, so "Matrix, The" with year 1999 in no
                        ' set shows as "Matrix, The (1999)".
                        If Mov.idSet.ToString.Length > 0 Then
                            item.Tag = Mov.idMovie
                            item.ForeColor = Color.DarkGreen
                            item.Text = Mov.movieTitleSort & " " & "(" & myyear & ")" & " " & "*"
                        Else
                            item.Tag = Mov.idMovie
                            item.ForeColor = Color.Black
                            item.Text = Mov.movieTitleSort & " " & "(" & myyear & ")"
                        End If

                        listItems.Add(item)
                    End If

                End If

                If My.Settings.TreeType = "GENRES" Then

                    If mymovieSortTitle.Length = 0 Then

                        ' In GENRES mode the star marks the opposite case: a movie with an empty
                        ' c14 is drawn red with a star, and one with genres is black and unmarked.
                        If Mov.genres.ToString.Length = 0 Then
                            item.Tag = Mov.idMovie
                            item.ForeColor = Color.Red
                            item.Text = Mov.movieTitle & " " & "(" & myyear & ")" & " " & "*"
                        Else
                            item.Tag = Mov.idMovie
                            item.ForeColor = Color.Black
                            item.Text = Mov.movieTitle & " " & "(" & myyear & ")"
                        End If

                        listItems.Add(item)
                    Else

                        If Mov.genres.ToString.Length = 0 Then
                            item.Tag = Mov.idMovie
                            item.ForeColor = Color.Red
                            item.Text = Mov.movieTitleSort & " " & "(" & myyear & ")" & " " & "*"
                        Else
                            item.Tag = Mov.idMovie
                            item.ForeColor = Color.Black
                            item.Text = Mov.movieTitleSort & " " & "(" & myyear & ")"
                        End If

                        listItems.Add(item)
                    End If

                End If

            Next

            'sort the listviewitem array used above here
            Dim comparer As New SortListArray(sortAscending)
            ' The collected items are sorted by SortListArray, built with sortAscending set to
            ' True, before anything is shown.
            listItems.Sort(comparer)

            ListView1.Items.Clear()

            ' ToArray with the ListViewItem type yields the typed array that AddRange takes;
            ' clearing first makes the filtered items replace the old ones.
            ListView1.Items.AddRange(DirectCast(listItems.ToArray((GetType(ListViewItem))), ListViewItem()))

        End If

    End Sub

    ''' <summary>
    ''' TV counterpart of loadListViewFromCombo: filters shows by the prefix of c17 and lists titles
    ''' without a year.
    ''' </summary>
    Private Sub loadListViewFromComboTV()


        If cboMain.Text = "Reset" Then

            My.Settings.Search = "YES"

            ListView1.Items.Clear()

            fillListView_Frodo_TV()

        Else

            My.Settings.Search = "NO"

            Dim listItems As New ArrayList
            Dim sortAscending As Boolean = True

            Dim mymovieTitle As String
            Dim mymovieSortTitle As String

            Dim item As ListViewItem

            ' The sort title c15 is read through ToString, so a null becomes "" and the plain
            ' title c00 is shown instead.
            Dim showsUnderPath = From DaMovies In MysqlDtTVShow.Rows.Cast(Of DataRow)() _
            Where DaMovies.Field(Of String)("c00").Length > 0 AndAlso DaMovies("c17").ToString.StartsWith(cboMain.Text) _
            Select _
            movieTitle = DaMovies("c00"), _
            movieTitleSort = DaMovies("c15").ToString, _
            genres = DaMovies("c08"), _
            idShow = DaMovies("idShow")
            For Each Mov In showsUnderPath

                mymovieTitle = Mov.movieTitle
                mymovieSortTitle = Mov.movieTitleSort

                item = New ListViewItem()

                ' Only GENRES builds items here; under any other TreeType, SETS included, the list
                ' is cleared and left empty.
                If My.Settings.TreeType = "GENRES" Then

                    If mymovieSortTitle.Length = 0 Then

                        ' A show whose c08 is empty is red with a star, so "Lost" without genres
                        ' shows as "Lost *"; one with genres is black and unmarked.
                        If Mov.genres.ToString.Length = 0 Then
                            item.Tag = Mov.idShow
                            item.ForeColor = Color.Red
                            item.Text = Mov.movieTitle & " " & "*"
                        Else
                            item.Tag = Mov.idShow
                            item.ForeColor = Color.Black
                            item.Text = Mov.movieTitle
                        End If

                        listItems.Add(item)
                    Else

                        If Mov.genres.ToString.Length = 0 Then
                            item.Tag = Mov.idShow
                            item.ForeColor = Color.Red
                            item.Text = Mov.movieTitleSort & " " & "*"
                        Else
                            item.Tag = Mov.idShow
                            item.ForeColor = Color.Black
                            item.Text = Mov.movieTitleSort
                        End If

                        listItems.Add(item)
                    End If

                End If

            Next

            'sort the listviewitem array used above here
            Dim comparer As New SortListArray(sortAscending)
            listItems.Sort(comparer)

            ListView1.Items.Clear()

            ListView1.Items.AddRange(DirectCast(listItems.ToArray((GetType(ListViewItem))), ListViewItem()))

        End If

    End Sub

    ''' <summary>
    ''' Runs the loader for the active group and clears cboLetter first. Both checks run in turn,
    ''' but Group holds a single value, so at most one loader runs.
    ''' </summary>
    Private Sub cboMain_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboMain.SelectedIndexChanged

        SuspendDrawing(Me)

        If My.Settings.Group = "TVSHOWS" Then
            cboLetter.Text = Nothing
            loadListViewFromComboTV()
        End If

        If My.Settings.Group = "MOVIES" Then
            cboLetter.Text = Nothing
            loadListViewFromCombo()
        End If

        ResumeDrawing(Me)

    End Sub
    ''' <summary>
    ''' Rebuilds c10 for every movie: titles starting with "The ", "A " or "An " in any case get the
    ''' article moved to the end, and all others get their plain title. The column is cleared first
    ''' so sort titles left from an earlier run do not survive.
    ''' </summary>
    Private Sub fixSortTitle_SQLite()

        ' Closing an open connection first lets the Open below start from a closed state every
        ' time.
        If SQLconnect.State <> ConnectionState.Closed Then
            SQLconnect.Close()
        End If

        SQLconnect.Open()

        Dim clearCommand As System.Data.SQLite.SQLiteCommand
        ' This clear runs outside any transaction, so it is committed at once, before the article
        ' passes start.
        clearCommand = New SQLite.SQLiteCommand("UPDATE movie SET c10 = Null", SQLconnect)
        clearCommand.ExecuteNonQuery()

        ' Refilled so the in-memory table reflects the cleared column before the passes read it.
        MysqlDtMovies.Rows.Clear()
        SQLiteAdapterMovie.Fill(MysqlDtMovies)

        Dim updateCommand As New SQLiteCommand
        Dim cmd11 As New SQLiteCommand

        Dim movieTitles = (From movieRow In MysqlDtMovies.Rows.Cast(Of DataRow)()
                         Where Not IsDBNull(movieRow("idMovie"))
                         Select movieTitle = movieRow("c00"), _
                         idMovie = movieRow("idMovie"))

        Dim trans1 As SQLiteTransaction
        ' Each pass runs in its own transaction, and the command's Transaction is set again each
        ' time because the previous one has been committed and disposed.
        trans1 = SQLconnect.BeginTransaction
        updateCommand.Transaction = trans1
        updateCommand.CommandText = "UPDATE movie SET c10 = @c10 WHERE idMovie = @idMovie"
        updateCommand.Connection = SQLconnect
        ' movieTitles is a deferred query, so each of the three passes reads MysqlDtMovies again.
        ' The table is not refilled between passes, so all three see the same titles. No title can
        ' start with two of "THE ", "A " and "AN ", so each row is updated by at most one pass and
        ' the order of the passes does not matter.
        For Each movie In movieTitles
            ' A null title reads as "" through ToString, and the length check skips it.
            Dim title As String = movie.movieTitle.ToString
            Dim prefix As String
            Dim theIndex As Integer
            Dim titleLength As Integer = title.Length
            If titleLength >= Len("THE ") Then
                prefix = title.Substring(0, Len("THE "))
                ' theIndex is never assigned and stays 0, so the test asks whether IndexOf returns
                ' 0. The prefix is exactly four characters, so that happens only when it equals
                ' "THE " after ToUpper: "The Matrix" gives sort title "Matrix, The", while
                ' "Theory" gives "THEO", -1, and is skipped.
                If theIndex = prefix.ToUpper.IndexOf("THE ") Then
                    Dim sortTitle As String = title.Substring(Len("THE "), titleLength - Len("THE ")).Trim & ", " & ("The")
                    updateCommand.Parameters.AddWithValue("@c10", sortTitle)
                    updateCommand.Parameters.AddWithValue("@idMovie", movie.idMovie)
                    updateCommand.ExecuteNonQuery()
                    ' Parameters are cleared after each run so the next row adds one fresh @c10
                    ' and @idMovie instead of piling up duplicates.
                    updateCommand.Parameters.Clear()
                End If
            End If
        Next
        trans1.Commit()
        trans1.Dispose()

        Dim trans2 As SQLiteTransaction
        trans2 = SQLconnect.BeginTransaction
        updateCommand.Transaction = trans2
        updateCommand.CommandText = "UPDATE movie SET c10 = @c10 WHERE idMovie = @idMovie"
        updateCommand.Connection = SQLconnect
        For Each movie In movieTitles
            Dim title As String = movie.movieTitle.ToString
            Dim prefix As String
            Dim aIndex As Integer
            Dim titleLength As Integer = title.Length
            ' A length of at least 2 keeps Substring in range. "A Beautiful Mind" becomes
            ' "Beautiful Mind, A", while "Avatar" has prefix "AV" and is skipped.
            If titleLength >= Len("A ") Then
                prefix = title.Substring(0, Len("A "))
                If aIndex = prefix.ToUpper.IndexOf("A ") Then
                    Dim sortTitle As String = title.Substring(Len("A "), titleLength - Len("A ")).Trim & ", " & ("A")
                    updateCommand.Parameters.AddWithValue("@c10", sortTitle)
                    updateCommand.Parameters.AddWithValue("@idMovie", movie.idMovie)
                    updateCommand.ExecuteNonQuery()
                    updateCommand.Parameters.Clear()
                End If
            End If
        Next
        trans2.Commit()
        trans2.Dispose()

        Dim trans3 As SQLiteTransaction
        trans3 = SQLconnect.BeginTransaction
        updateCommand.Transaction = trans3
        updateCommand.CommandText = "UPDATE movie SET c10 = @c10 WHERE idMovie = @idMovie"
        updateCommand.Connection = SQLconnect
        For Each movie In movieTitles
            Dim title As String = movie.movieTitle.ToString
            Dim prefix As String
            Dim anIndex As Integer
            Dim titleLength As Integer = title.Length
            If titleLength >= Len("AN ") Then
                prefix = title.Substring(0, Len("AN "))
                ' "An American Tail" becomes "American Tail, An". The trailing space in "AN "
                ' keeps "Annie" out, since its prefix "ANN" does not match.
                If anIndex = prefix.ToUpper.IndexOf("AN ") Then
                    Dim sortTitle As String = title.Substring(Len("AN "), titleLength - Len("AN ")).Trim & ", " & ("An")
                    updateCommand.Parameters.AddWithValue("@c10", sortTitle)
                    updateCommand.Parameters.AddWithValue("@idMovie", movie.idMovie)
                    updateCommand.ExecuteNonQuery()
                    updateCommand.Parameters.Clear()
                End If
            End If
        Next
        trans3.Commit()
        trans3.Dispose()

        ' Reload so the last pass sees the sort titles the three article passes wrote.
        MysqlDtMovies.Rows.Clear()
        SQLiteAdapterMovie.Fill(MysqlDtMovies)

        Dim moviesWithoutSortTitle = (From movieRow In MysqlDtMovies.Rows.Cast(Of DataRow)()
                         Where IsDBNull(movieRow("c10"))
                         Select movieTitle = movieRow("c00"), _
                         idMovie = movieRow("idMovie"))

        Dim trans4 As SQLiteTransaction
        trans4 = SQLconnect.BeginTransaction
        updateCommand.Transaction = trans4
        updateCommand.CommandText = "UPDATE movie SET c10 = @c10 WHERE idMovie = @idMovie"
        updateCommand.Connection = SQLconnect
        ' Movies that no article pass rewrote get their plain title as sort title.
        For Each movie In moviesWithoutSortTitle
            ' The title is passed as read, so a row whose c00 is null writes null back and still
            ' has no sort title.
            updateCommand.Parameters.AddWithValue("@c10", movie.movieTitle)
            updateCommand.Parameters.AddWithValue("@idMovie", movie.idMovie)
            updateCommand.ExecuteNonQuery()
            updateCommand.Parameters.Clear()
        Next
        trans4.Commit()
        trans4.Dispose()

        ' The final refill leaves MysqlDtMovies holding the new sort titles, which
        ' loadListViewFromCombo reads from c10.
        MysqlDtMovies.Rows.Clear()
        SQLiteAdapterMovie.Fill(MysqlDtMovies)

        SQLconnect.Close()

    End Sub

End Class
