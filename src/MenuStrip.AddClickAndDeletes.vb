' Adds sets and genres and deletes them, against a MySQL or a SQLite connection chosen by
' My.Settings.Connection. Each action picks its branch from My.Settings.Group, Connection and
' TreeType, writes to the database, then refills the DataTables (MysqlDtSets, MysqlDtMovies and
' others, which both backends share) and rebuilds the tree view, autocomplete list, right-click
' entries or list view from them. Tree nodes carry tags of the form "<id>|SETS" for a set or genre
' node and "<id>|ITEMS" for a movie under it, and the delete methods take the id from the text
' before the first "|". MySQL work runs on MysqlConn and SQLite work on SQLconnect, and the form
' closes and disposes both when it closes.
Imports System.Threading.Thread
Imports System.Data
Imports MySql.Data.MySqlClient
Imports System.Text.RegularExpressions
Imports System.Net.Mail
Imports System.Data.SQLite
Imports System.Data.Common

Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds the name typed in txtNewSet as a new set or genre. For TV shows only the GENRES tree
    ''' type does anything, while movies have separate save calls for SETS and GENRES. After saving,
    ''' the right-click entries are reloaded and the list view is refilled. Drawing is suspended for
    ''' the whole handler and resumed in Finally, so an early Exit Sub or an exception still resumes
    ''' it.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click


        Try
            SuspendDrawing(Me)

            If My.Settings.Group = "TVSHOWS" Then
                If My.Settings.Connection = "MySQL" Then
                    ' For MySQL nothing happens unless MysqlConn is already not Closed, because
                    ' this handler never opens it.
                    If MysqlConn.State <> ConnectionState.Closed Then
                        If My.Settings.TreeType = "GENRES" Then
                            ' In VB a string compared with Nothing is compared as an empty string,
                            ' so a blank text box is caught here, but text made only of spaces
                            ' passes.
                            If txtNewSet.Text = Nothing Then
                                MsgBox("Please type in a genre name")
                                Exit Sub
                            End If
                            SaveMySQL_Genres_Frodo_TV()
                            getGenresToRightClick_TV()
                            ' With text in cboMain the list view is reloaded through
                            ' loadListViewFromComboTV, and with none it is refilled by
                            ' fillListView_Frodo_TV instead.
                            If cboMain.Text.Length > 0 Then
                                loadListViewFromComboTV()
                            Else
                                fillListView_Frodo_TV()
                            End If
                        End If
                    End If
                End If
                ' SQLite is handled in either state. An open SQLconnect is used as it is, and a
                ' closed one is opened for the save and refresh and then closed again.
                If My.Settings.Connection = "SQLite" Then
                    If SQLconnect.State <> ConnectionState.Closed Then
                        If My.Settings.TreeType = "GENRES" Then
                            If txtNewSet.Text = Nothing Then
                                MsgBox("Please type in a genre name")
                                Exit Sub
                            End If
                            SaveSQLite_Genres_Frodo_TV()
                            getGenresToRightClick_TV()
                            If cboMain.Text.Length > 0 Then
                                loadListViewFromComboTV()
                            Else
                                fillListView_Frodo_TV()
                            End If
                        End If
                    End If
                    ' This test comes after the open-connection block, which does not close the
                    ' connection itself. So it runs only when SQLconnect started out closed, and
                    ' the save is not done twice.
                    If SQLconnect.State = ConnectionState.Closed Then
                        If My.Settings.TreeType = "GENRES" Then
                            If My.Settings.TreeType = "GENRES" Then
                                If txtNewSet.Text = Nothing Then
                                    MsgBox("Please type in a genre name")
                                    Exit Sub
                                End If
                                ' The connection is opened only after the name check, so an empty
                                ' name leaves it closed.
                                SQLconnect.Open()
                                SaveSQLite_Genres_Frodo_TV()
                                getGenresToRightClick_TV()
                                If cboMain.Text.Length > 0 Then
                                    loadListViewFromComboTV()
                                Else
                                    fillListView_Frodo_TV()
                                End If
                                SQLconnect.Close()
                            End If
                        End If
                    End If

                End If
            End If

            ' Movies support both tree types. SETS and GENRES are tested one after the other, and
            ' only one of them can match a given TreeType value.
            If My.Settings.Group = "MOVIES" Then
                If My.Settings.Connection = "MySQL" Then
                    ' Same rule as for TV shows: MySQL is used only when the connection is already
                    ' not Closed.
                    If MysqlConn.State <> ConnectionState.Closed Then
                        If My.Settings.TreeType = "SETS" Then
                            If txtNewSet.Text = Nothing Then
                                MsgBox("Please type in a set name")
                                Exit Sub
                            End If
                            SaveMySQL_Sets_Frodo()
                            getSetsToRightClick()
                            If cboMain.Text.Length > 0 Then
                                loadListViewFromCombo()
                            Else
                                fillListView_Frodo()
                            End If
                        End If
                        If My.Settings.TreeType = "GENRES" Then
                            If txtNewSet.Text = Nothing Then
                                MsgBox("Please type in a genre name")
                                Exit Sub
                            End If
                            SaveMySQL_Genres_Frodo()
                            getGenresToRightClick()
                            If cboMain.Text.Length > 0 Then
                                loadListViewFromCombo()
                            Else
                                fillListView_Frodo()
                            End If
                        End If
                    End If
                End If
                If My.Settings.Connection = "SQLite" Then
                    If SQLconnect.State <> ConnectionState.Closed Then
                        If My.Settings.TreeType = "SETS" Then
                            If txtNewSet.Text = Nothing Then
                                MsgBox("Please type in a set name")
                                Exit Sub
                            End If
                            SaveSQLite_Sets_Frodo()
                            getSetsToRightClick()
                            If cboMain.Text.Length > 0 Then
                                loadListViewFromCombo()
                            Else
                                fillListView_Frodo()
                            End If
                        End If
                        If My.Settings.TreeType = "GENRES" Then
                            If txtNewSet.Text = Nothing Then
                                MsgBox("Please type in a genre name")
                                Exit Sub
                            End If
                            SaveSQLite_Genres_Frodo()
                            getGenresToRightClick()
                            If cboMain.Text.Length > 0 Then
                                loadListViewFromCombo()
                            Else
                                fillListView_Frodo()
                            End If
                        End If
                    End If
                    If SQLconnect.State = ConnectionState.Closed Then
                        ' Here the empty-name check comes before the tree-type test, so the
                        ' message wording is chosen from TreeType, with the set wording for any
                        ' value other than GENRES.
                        If txtNewSet.Text = Nothing Then
                            MsgBox(If(My.Settings.TreeType = "GENRES", "Please type in a genre name", "Please type in a set name"))
                            Exit Sub
                        End If
                        If My.Settings.TreeType = "SETS" Then
                            ' The connection is opened and closed around this one save and
                            ' refresh, the same as in the TV-show branch.
                            SQLconnect.Open()
                            SaveSQLite_Sets_Frodo()
                            getSetsToRightClick()
                            If cboMain.Text.Length > 0 Then
                                loadListViewFromCombo()
                            Else
                                fillListView_Frodo()
                            End If
                            SQLconnect.Close()
                        End If
                        If My.Settings.TreeType = "GENRES" Then
                            SQLconnect.Open()
                            SaveSQLite_Genres_Frodo()
                            getGenresToRightClick()
                            If cboMain.Text.Length > 0 Then
                                loadListViewFromCombo()
                            Else
                                fillListView_Frodo()
                            End If
                            SQLconnect.Close()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors are shown with both the message and the full exception text, which includes
            ' the stack trace.
            MsgBox(ex.Message & "   " & ex.ToString)
        Finally
            ResumeDrawing(Me)
        End Try


    End Sub


    ''' <summary>
    ''' Runs once the form has closed. It empties the combo, then closes and disposes both database
    ''' connections whichever backend was in use.
    ''' </summary>
    Private Sub MenuStrip_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Try

            cboMain.Items.Clear()
            MysqlConn.Close()
            MysqlConn.Dispose()
            SQLconnect.Close()
            SQLconnect.Dispose()
        Catch ex As Exception
            MsgBox(ex.Message & "   " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the set tree from MySQL. The tree and both set tables are emptied before the MySQL
    ''' adapters refill them, because Fill does not empty a table first. The tree is rebuilt only
    ''' when TreeType is SETS.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        TreeView1.Nodes.Clear()

        MysqlDtSets.Clear()
        MysqlDtSetlinkmovie.Clear()
        MySqlDataAdapterSets.Fill(MysqlDtSets)
        MySqlDataAdapterSetlinkmovie.Fill(MysqlDtSetlinkmovie)

        If My.Settings.TreeType = "SETS" Then
            fillTreeView_Frodo_Sets()
        End If

    End Sub


    Private Sub TreeView1_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
        If TreeView1.SelectedNode IsNot Nothing Then
            Dim mynodestring As String = TreeView1.SelectedNode.Tag
        End If

    End Sub

    ''' <summary>
    ''' Runs the given SQL text as a non-query on the given SQLite connection, which must already be
    ''' open. The text is used as it stands, with no parameters, and the affected-row count is
    ''' discarded.
    ''' </summary>
    Public Sub CreateSQLiteCommand(myExecuteQuery As String, ByVal myConnection As SQLite.SQLiteConnection)
        Dim myCommand As New SQLiteCommand(myExecuteQuery, myConnection)
        myCommand.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' MySQL counterpart of CreateSQLiteCommand, with the same rules.
    ''' </summary>
    Public Sub CreateMySqlCommand(myExecuteQuery As String, ByVal myConnection As MySqlConnection)
        Dim myCommand As New MySqlCommand(myExecuteQuery, myConnection)
        myCommand.ExecuteNonQuery()
    End Sub


    ''' <summary>
    ''' Rebuilds txtNewSet's autocomplete list from the strSet column of MysqlDtSets.
    ''' </summary>
    Private Sub getAutocomplete_Sets()
        ' When called from a thread other than the one that owns the form, the call goes to the UI
        ' thread through Invoke, which runs this same method there and waits for it. The Else
        ' branch then does the work.
        If Me.InvokeRequired Then
            Me.Invoke(New delegate_fillAutocomplete(AddressOf getAutocomplete_Sets))
        Else
            Dim myAutoCompleteSource As New ArrayList

            ' The old entries are cleared first, so names of deleted sets drop out and no name is
            ' listed twice.
            txtNewSet.AutoCompleteCustomSource.Clear()

            For intRow As Integer = 0 To MysqlDtSets.Rows.Count - 1
                myAutoCompleteSource.Add(MysqlDtSets.Rows(intRow).Item("strSet").ToString)
            Next

            ' ArrayList.ToArray with a type returns an Array of that element type, and DirectCast
            ' turns it into the String() that AddRange takes.
            txtNewSet.AutoCompleteCustomSource.AddRange(DirectCast(myAutoCompleteSource.ToArray(GetType(String)), String()))
        End If
    End Sub

    ''' <summary>
    ''' Deletes from MySQL through the setlinkmovie link table. For a set node it removes the set's
    ''' links and then the set, and for a movie node it removes every link of that movie. The tree,
    ''' set tables and autocomplete are rebuilt afterwards, even when no node was selected.
    ''' </summary>
    Private Sub DeleteMySQL_Eden()

        Try
            If TreeView1.SelectedNode IsNot Nothing Then

                Dim strNodeTag As String = TreeView1.SelectedNode.Tag
                If strNodeTag.Contains("|SETS") Then
                    ' Tag "12|SETS" gives IndexOf 2 and Substring(0, 2) = "12". Contains has
                    ' already found a "|", so IndexOf cannot be -1 here.
                    Dim intposition = strNodeTag.IndexOf("|")
                    Dim strSetNumber = strNodeTag.Substring(0, intposition)

                    ' Link rows are deleted before the set row, so no setlinkmovie row is left
                    ' pointing at a removed idSet.
                    Dim DeleteSetSQL = "DELETE FROM setlinkmovie WHERE idSet = ?idSet"
                    Dim deleteCommand As New MySqlCommand(DeleteSetSQL, MysqlConn)
                    deleteCommand.Parameters.AddWithValue("?idSet", strSetNumber)
                    deleteCommand.ExecuteNonQuery()

                    DeleteSetSQL = "DELETE FROM sets WHERE idSet = ?idSet"
                    deleteCommand = New MySqlCommand(DeleteSetSQL, MysqlConn)
                    deleteCommand.Parameters.AddWithValue("?idSet", strSetNumber)
                    deleteCommand.ExecuteNonQuery()
                End If

                If strNodeTag.Contains("|ITEMS") Then
                    Dim intposition = strNodeTag.IndexOf("|")
                    Dim strMovieId = strNodeTag.Substring(0, intposition)

                    ' The filter is on idMovie alone, so the movie leaves every set it is linked
                    ' to, not only the set of its parent node.
                    Dim DeleteSetSQL = "DELETE FROM setlinkmovie WHERE idMovie = ?idMovie"
                    Dim deleteCommand As New MySqlCommand(DeleteSetSQL, MysqlConn)
                    deleteCommand.Parameters.AddWithValue("?idMovie", strMovieId)
                    deleteCommand.ExecuteNonQuery()

                End If

            End If

            ' The refresh sits outside the selection test and runs on every call. The tables are
            ' cleared before Fill so no stale rows remain.
            TreeView1.Nodes.Clear()

            MysqlDtSets.Clear()
            MysqlDtSetlinkmovie.Clear()
            MySqlDataAdapterSets.Fill(MysqlDtSets)
            MySqlDataAdapterSetlinkmovie.Fill(MysqlDtSetlinkmovie)

            If My.Settings.TreeType = "SETS" Then
                getAutocomplete_Sets()
                fillTreeView_Frodo_Sets()
            End If

        Catch ex As Exception
            MsgBox(ex.Message & "   " & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Set deletion for SQLite, where each movie row holds its set in movie.idSet and there is no
    ''' link table. A set node deletes the set and sets idSet to NULL on its movies, and a movie
    ''' node gives that one movie's idSet the value Nothing.
    ''' </summary>
    Private Sub DeleteSQLite_Frodo_Sets()

        Try
            If TreeView1.SelectedNode IsNot Nothing Then

                Dim strNodeTag As String = TreeView1.SelectedNode.Tag
                If strNodeTag.Contains("|SETS") Then

                    Dim intposition = strNodeTag.IndexOf("|")
                    Dim strSetNumber = strNodeTag.Substring(0, intposition)

                    ' The set row is deleted and its movies leave it.
                    Dim deleteCommand As New SQLiteCommand("DELETE FROM sets WHERE idSet = @idSet", SQLconnect)
                    deleteCommand.Parameters.AddWithValue("@idSet", strSetNumber)
                    deleteCommand.ExecuteNonQuery()
                    ' Changing CommandText keeps the Parameters collection, so the @idSet bound
                    ' above also applies to this UPDATE.
                    deleteCommand.CommandText = "UPDATE movie SET idSet = NULL WHERE idSet = @idSet"
                    deleteCommand.ExecuteNonQuery()

                End If

                If strNodeTag.Contains("|ITEMS") Then
                    Dim intposition = strNodeTag.IndexOf("|")
                    ' For a movie node the tag prefix is the movie's idMovie.
                    Dim strMovieId = strNodeTag.Substring(0, intposition)
                    Dim sqlCommand As New SQLiteCommand("UPDATE movie SET idSet = @idSet WHERE idMovie = @idMovie", SQLconnect)
                    sqlCommand.Parameters.AddWithValue("@idSet", Nothing)
                    sqlCommand.Parameters.AddWithValue("@idMovie", strMovieId)
                    sqlCommand.ExecuteNonQuery()
                End If

            End If

            TreeView1.Nodes.Clear()

            ' MysqlDtSets and MysqlDtMovies are shared with the MySQL code and are filled here
            ' from the SQLite adapters.
            MysqlDtSets.Clear()
            MysqlDtMovies.Clear()

            ' The tables are filled before fixOrphanedSets_SQLite so it sees the rows left by the
            ' delete. They are filled again afterwards so that the views are built from whatever
            ' state that call leaves.
            SQLiteAdapterSets.Fill(MysqlDtSets)
            SQLiteAdapterMovie.Fill(MysqlDtMovies)

            fixOrphanedSets_SQLite()

            MysqlDtSets.Clear()
            MysqlDtMovies.Clear()
            SQLiteAdapterSets.Fill(MysqlDtSets)
            SQLiteAdapterMovie.Fill(MysqlDtMovies)

            ' The set views are rebuilt only when the tree is showing sets.
            If My.Settings.TreeType = "SETS" Then
                getAutocomplete_Sets()
                getSetsToRightClick()
                fillTreeView_Frodo_Sets()
            End If

        Catch ex As Exception
            MsgBox(ex.Message & "   " & ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Same steps as DeleteSQLite_Frodo_Sets, but with ?name parameters, the MySQL adapters and
    ''' fixOrphanedSets.
    ''' </summary>
    Private Sub DeleteMySQL_Frodo_Sets()
        'set a null value to idSet in movie record (based on strSet) AND delete set from sets table.
        Try
            If TreeView1.SelectedNode IsNot Nothing Then

                Dim strNodeTag As String = TreeView1.SelectedNode.Tag
                If strNodeTag.Contains("|SETS") Then

                    Dim intposition = strNodeTag.IndexOf("|")
                    Dim strSetNumber = strNodeTag.Substring(0, intposition)

                    ' The set row is deleted and its movies leave it.
                    Dim deleteCommand As New MySqlCommand("DELETE FROM sets WHERE idSet = ?idSet", MysqlConn)
                    deleteCommand.Parameters.AddWithValue("?idSet", strSetNumber)
                    deleteCommand.ExecuteNonQuery()
                    ' The text changes, but the ?idSet parameter added above stays in the
                    ' collection and binds the same set id.
                    deleteCommand.CommandText = "UPDATE movie SET idSet = NULL WHERE idSet = ?idSet"
                    deleteCommand.ExecuteNonQuery()

                End If
                If strNodeTag.Contains("|ITEMS") Then
                    Dim intposition = strNodeTag.IndexOf("|")
                    Dim strMovieId = strNodeTag.Substring(0, intposition)
                    Dim sqlCommand As New MySqlCommand("UPDATE movie SET idSet = ?idSet WHERE idMovie = ?idMovie", MysqlConn)
                    sqlCommand.Parameters.AddWithValue("?idSet", Nothing)
                    sqlCommand.Parameters.AddWithValue("?idMovie", strMovieId)
                    sqlCommand.ExecuteNonQuery()
                End If

            End If

            TreeView1.Nodes.Clear()

            MysqlDtSets.Clear()
            MysqlDtMovies.Clear()

            MySqlDataAdapterSets.Fill(MysqlDtSets)
            MySqlDataAdapterMovie.Fill(MysqlDtMovies)

            ' Called between two fills for the same reason as in the SQLite version: it sees the
            ' rows after the delete, and the views are built from the state it leaves.
            fixOrphanedSets()

            MysqlDtSets.Clear()
            MysqlDtMovies.Clear()
            MySqlDataAdapterSets.Fill(MysqlDtSets)
            MySqlDataAdapterMovie.Fill(MysqlDtMovies)


            If My.Settings.TreeType = "SETS" Then
                getAutocomplete_Sets()
                getSetsToRightClick()
                fillTreeView_Frodo_Sets()
            End If

        Catch ex As Exception
            MsgBox(ex.Message & "   " & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Removes a genre, or one movie's membership in a genre, from SQLite. Each movie's genres are
    ''' held twice: as genrelinkmovie rows and as the " / "-separated c14 text on the movie row, and
    ''' both are edited. A genre node strips the genre from c14 of every linked movie, deletes its
    ''' link rows and then the genre row. A movie node strips the parent genre from that movie's c14
    ''' and deletes only its one link row.
    ''' </summary>
    Private Sub DeleteSQLite_Frodo_Genres()

        ' Declared outside Try so the Catch block can reach a transaction that an exception left
        ' open.
        Dim myTrans As SQLiteTransaction = Nothing
        Try
            Dim strIdGenre As String
            ' sqlCommand is reused for the c14 updates and for the genre's link delete, with its
            ' text and transaction replaced each time. sqlCommand2 serves only the single link
            ' delete of a movie node.
            Dim sqlCommand As New SQLiteCommand
            Dim sqlCommand2 As New SQLiteCommand
            If TreeView1.SelectedNode IsNot Nothing Then
                Dim strNodeTag As String = TreeView1.SelectedNode.Tag
                Dim strNodeText As String = TreeView1.SelectedNode.Text
                ' This query is deferred. It projects idMovie and c14 from MysqlDtMovies each time
                ' the loop below enumerates it.
                Dim movieresults = From myRow As DataRow In MysqlDtMovies.Rows
                                   Select idMovie = myRow("idMovie"), c14 = myRow("c14")
                'Get all the info of items linked to the selected view. those items are movies. There will be additional item added with a previous level (e.g. ITEMS) if it was act/dir view.
                If strNodeTag.Contains("|SETS") Then
                    ' For tag "7|SETS" the genre id is "7".
                    Dim intposition = strNodeTag.IndexOf("|")
                    strIdGenre = strNodeTag.Substring(0, intposition)
                    'get all the records from new table for the genrelinkmovieview from genre view

                    Dim genrelinkmovieresults = From myRow As DataRow In MysqlDtGenreslinkmovie.Rows
                                                Where CInt(myRow("idGenre")) = strIdGenre
                                                Select myRow


                    ' All c14 updates for this genre run in one transaction and are committed
                    ' together.
                    myTrans = SQLconnect.BeginTransaction()

                    sqlCommand.Transaction = myTrans
                    sqlCommand.CommandText = "UPDATE movie SET c14 = @c14 WHERE idMovie = @idMovie"
                    sqlCommand.Connection = SQLconnect

                    ' genrelinkmovieresults is also deferred and is evaluated here against
                    ' MysqlDtGenreslinkmovie as it was loaded before this delete. The string id is
                    ' converted to a number for the idGenre comparison.
                    For Each genremovie In genrelinkmovieresults
                        Dim strIdMovie As String = genremovie("idMovie")

                        ' The c14 value of each linked movie is found by matching idMovie as text,
                        ' since the link row's idMovie was read into a String.
                        For Each row In (From myRow In movieresults Where myRow.idMovie.ToString() = strIdMovie Select myRow.c14)

                            If row.ToString.Length > 0 And row.ToString.Contains("/") Then
                                ' c14 holds the movie's genres as one " / "-separated string.
                                ' Removing "Comedy" from "Action / Comedy / Drama" leaves "Action
                                ' /  / Drama", and the next line turns that into "Action / Drama".
                                ' Only the whole name is removed, so "Dark Comedy" stays, and the
                                ' tree's " (1 item)" suffix on a one-movie genre is not part of it.
                                Dim strRemove As String = String.Join(" / ", row.ToString.Split(New String() {" / "}, StringSplitOptions.None).Select(Function(g) If(g = strNodeText OrElse g & " (1 item)" = strNodeText, "", g)))
                                ' Removing "Drama" from "Action / Comedy / Drama" gives "Action /
                                ' Comedy / ", and Trim makes it "Action / Comedy /". Removing
                                ' "Comedy" gives "Action /  / Drama", which the Replace turns into
                                ' "Action / Drama".
                                Dim strRemoveDoubleSpaces As String = strRemove.Replace("/  /", "/").Trim
                                Dim strCheckFirstChar As String = strRemoveDoubleSpaces.Substring(0, 1)
                                Dim strRemoveFirstCharLast As String
                                ' Removing the first genre leaves a leading slash. "Action" taken
                                ' from "Action / Comedy / Drama" leaves "/ Comedy / Drama", and
                                ' this step turns it into "Comedy / Drama".
                                If strCheckFirstChar.Contains("/") Then
                                    strRemoveFirstCharLast = strRemoveDoubleSpaces.Substring(1, strRemoveDoubleSpaces.Length - 1).Trim
                                Else
                                    strRemoveFirstCharLast = strRemoveDoubleSpaces
                                End If

                                ' A trailing slash shows in the last three characters. "Action /
                                ' Comedy /" ends in "y /", so one character is dropped and Trim
                                ' gives "Action / Comedy". "Comedy / Drama" ends in "ama" and is
                                ' kept as it is.
                                Dim strRemoveFirstCharLast_check_if_removed = strRemoveFirstCharLast.Substring(strRemoveFirstCharLast.Length - 3, 3)

                                Dim strRemoveFirstCharLast_RemoveLastChar As String
                                If strRemoveFirstCharLast_check_if_removed.Contains("/") Then strRemoveFirstCharLast_RemoveLastChar = strRemoveFirstCharLast.Substring(0, strRemoveFirstCharLast.Length - 1).Trim Else strRemoveFirstCharLast_RemoveLastChar = strRemoveFirstCharLast
                                ' The parameters are cleared after each run because AddWithValue
                                ' appends entries, and the next movie needs its own @c14 and
                                ' @idMovie.
                                sqlCommand.Parameters.AddWithValue("@c14", strRemoveFirstCharLast_RemoveLastChar)
                                sqlCommand.Parameters.AddWithValue("@idMovie", genremovie("idMovie"))
                                sqlCommand.ExecuteNonQuery()
                                sqlCommand.Parameters.Clear()
                            Else
                                ' A c14 that is empty or has no "/" holds at most one genre, so it
                                ' is overwritten with Nothing instead of being edited.
                                sqlCommand.Parameters.AddWithValue("@c14", Nothing)
                                sqlCommand.Parameters.AddWithValue("@idMovie", genremovie("idMovie"))
                                sqlCommand.ExecuteNonQuery()
                                sqlCommand.Parameters.Clear()
                            End If
                        Next
                    Next

                    ' The c14 edits are committed before the link rows are deleted, and each step
                    ' has its own transaction.
                    myTrans.Commit()
                    myTrans.Dispose()

                    'DELETING THE WHOLE VIEW
                    myTrans = SQLconnect.BeginTransaction()

                    sqlCommand.Transaction = myTrans
                    ' Every link between this genre and any movie is removed.
                    sqlCommand.CommandText = "DELETE FROM genrelinkmovie WHERE idGenre = @idGenre"
                    sqlCommand.Connection = SQLconnect
                    sqlCommand.Parameters.AddWithValue("@idGenre", strIdGenre)
                    sqlCommand.ExecuteNonQuery()
                    sqlCommand.Parameters.Clear()

                    myTrans.Commit()
                    myTrans.Dispose()

                    ' The genre row is deleted last, once no link row refers to it, and this
                    ' delete runs outside any transaction.
                    Dim DeleteGenreSQL = "DELETE FROM genre WHERE idGenre = @idGenre"

                    Dim deleteGenreCommand As New SQLiteCommand(DeleteGenreSQL, SQLconnect)
                    deleteGenreCommand.Parameters.AddWithValue("@idGenre", strIdGenre)
                    deleteGenreCommand.ExecuteNonQuery()

                End If

                ' For a movie node, strIdGenre holds the prefix of the movie node's tag. It is
                ' compared with idMovie below and bound as @idMovie.
                If strNodeTag.Contains("|ITEMS") Then
                    'get the text of the parent because it has the genre name 
                    Dim parentGenreName = TreeView1.SelectedNode.Parent.Text


                    Dim intposition = strNodeTag.IndexOf("|")
                    strIdGenre = strNodeTag.Substring(0, intposition)


                    ' Selects the movie rows whose idMovie, as text, equals that prefix.
                    Dim selectedMovieRows = From myRow As DataRow In MysqlDtMovies.Rows
                                                Where myRow("idMovie").ToString() = strIdGenre
                                                Select idMovie = myRow("idMovie"), c14 = myRow("c14")
                    myTrans = SQLconnect.BeginTransaction()

                    sqlCommand.Transaction = myTrans
                    sqlCommand.CommandText = "UPDATE movie SET c14 = @c14 WHERE idMovie = @idMovie"
                    sqlCommand.Connection = SQLconnect
                    For Each movieRow In selectedMovieRows

                        If movieRow.ToString.Length > 0 And movieRow.ToString.Contains("/") Then
                            ' The same whole-name removal as for a genre node, but the name comes
                            ' from the text of the parent genre node.
                            Dim strRemove As String = String.Join(" / ", movieRow.c14.ToString.Split(New String() {" / "}, StringSplitOptions.None).Select(Function(g) If(g = parentGenreName OrElse g & " (1 item)" = parentGenreName, "", g)))
                            Dim strRemoveDoubleSpaces As String = strRemove.Replace("/  /", "/").Trim
                            Dim strCheckFirstChar As String = strRemoveDoubleSpaces.Substring(0, 1)
                            Dim strRemoveFirstCharLast As String
                            If strCheckFirstChar.Contains("/") Then
                                strRemoveFirstCharLast = strRemoveDoubleSpaces.Substring(1, strRemoveDoubleSpaces.Length - 1).Trim
                            Else
                                strRemoveFirstCharLast = strRemoveDoubleSpaces
                            End If

                            Dim strRemoveFirstCharLast_check_if_removed = strRemoveFirstCharLast.Substring(strRemoveFirstCharLast.Length - 3, 3)

                            Dim strRemoveFirstCharLast_RemoveLastChar As String
                            If strRemoveFirstCharLast_check_if_removed.Contains("/") Then strRemoveFirstCharLast_RemoveLastChar = strRemoveFirstCharLast.Substring(0, strRemoveFirstCharLast.Length - 1).Trim Else strRemoveFirstCharLast_RemoveLastChar = strRemoveFirstCharLast

                            sqlCommand.Parameters.AddWithValue("@c14", strRemoveFirstCharLast_RemoveLastChar)
                            sqlCommand.Parameters.AddWithValue("@idMovie", strIdGenre)
                            sqlCommand.ExecuteNonQuery()
                            sqlCommand.Parameters.Clear()

                        Else

                            '### IMPORTANT NOTE ####
                            'TO UPDATE RECORDS IN SQLITE USE PARAMETERS LIKE IN MYSQL BUT IT IS A BIT DIFFERENT. BELOW IS AN EXAMPLE.
                            'YOU HAVE TO HAVE THE SAME NAMES AS IN THE UPDATE SQL IN MY CASE "@c14" and "@idMovie"
                            'USE THE @SOMETHING  NOT THE ?SOMETHING
                            sqlCommand.Parameters.AddWithValue("@c14", Nothing)
                            sqlCommand.Parameters.AddWithValue("@idMovie", strIdGenre)
                            sqlCommand.ExecuteNonQuery()

                            sqlCommand.Parameters.Clear()

                        End If

                    Next

                    ' The c14 change is committed before the link delete starts in a new
                    ' transaction.
                    myTrans.Commit()
                    myTrans.Dispose()
                    myTrans = SQLconnect.BeginTransaction()
                    sqlCommand2.Transaction = myTrans
                    sqlCommand2.CommandText = "DELETE FROM genrelinkmovie WHERE idGenre = @idGenre AND idMovie = @idMovie"
                    sqlCommand2.Connection = SQLconnect

                    ' The parent genre node's tag has the same "<id>|..." form. Its prefix is the
                    ' idGenre whose single link row to this movie is deleted below, and the
                    ' movie's other genre links are kept.
                    '### IMPORTANT NOTE ####
                    'TO DELETE RECORDS IN SQLITE USE PARAMETERS LIKE IN MYSQL BUT IT IS A BIT DIFFERENT. BELOW IS AN EXAMPLE.
                    'YOU HAVE TO HAVE THE SAME NAMES AS IN THE DELETE SQL IN MY CASE "@idGenre" and "@idMovie"
                    'USE THE @SOMETHING NOT THE ?SOMETHING
                    Dim intpositiongenre As Integer = TreeView1.SelectedNode.Parent.Tag.IndexOf("|")
                    Dim strParentIdGenre As String = TreeView1.SelectedNode.Parent.Tag.Substring(0, intpositiongenre)
                    sqlCommand2.Parameters.AddWithValue("@idGenre", strParentIdGenre)

                    sqlCommand2.Parameters.AddWithValue("@idMovie", strIdGenre)

                    ' Only the one row pairing the parent genre with this movie is deleted.
                    sqlCommand2.ExecuteNonQuery()

                    sqlCommand2.Parameters.Clear()
                    myTrans.Commit()
                    myTrans.Dispose()

                End If

                'reload tables after changes
                clearAndRefillDataTables_SQLite()
                ' Runs after the refill, so it works with the tables in their post-delete state.
                cleanOrphans_genres_Frodo_SQLite()

                ' Unlike the set delete methods, this refresh runs only when a node was selected.
                TreeView1.Nodes.Clear()

                If My.Settings.TreeType = "GENRES" Then
                    getAutocomplete_Genres()
                    fillTreeView_Frodo_Genres()
                End If

                strIdGenre = Nothing

            End If
        Catch ex As Exception
            MsgBox(ex.Message & "   " & ex.ToString)
            ' Disposing the transaction that was still open when the exception came rolls it
            ' back, so the connection can begin the next one.
            If myTrans IsNot Nothing Then myTrans.Dispose()
        End Try
    End Sub

End Class
