' Deletes genres and movie sets, and their link rows, from a media library held in MySQL or
' SQLite, and converts MySQL tables and columns to the utf8 character set. The orphan cleaners and
' the genre deleter work from DataTables filled earlier by the data adapters and do not change
' them, so those tables must be loaded first and are stale afterwards until refilled. Tree-based
' deletes read the selected node's Tag, whose part before the first pipe is an id and whose suffix
' "|SETS" or "|ITEMS" picks a group or a member. Button3 dispatches on the Group, Connection and
' TreeType settings. The shared trans and command objects are reassigned by every MySQL routine
' here.
Imports MySql.Data
Imports MySql.Data.MySqlClient

Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Data.Sql
Imports System.Security.Cryptography
Imports System.IO


Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' 0xB is the Windows message that turns a window's redraw flag on or off.
    ''' </summary>
    Private Const WM_SETREDRAW As Integer = &HB


    ''' <summary>
    ''' Shows progress in Button6_Click, which rewrites and repaints it between ALTER statements.
    ''' </summary>
    Friend WithEvents Label1 As System.Windows.Forms.Label

#Region "clean_Frodo"

    ''' <summary>
    ''' Deletes genres that no movie link and no tvshow link uses, then deletes movie links whose
    ''' genre row is gone. It does both in two transactions on the shared MySQL command.
    ''' </summary>
    Private Sub cleanOrphans_genres_Frodo()

        Try


            ' Order By only sets the order of the genre deletes. Each query is lazy and runs when
            ' its loop enumerates it.
            Dim genreIds = From i As DataRow In MysqlDtGenres.Rows
                                Order By i("strGenre")
                                Select New With {.idgenre = i("idGenre")}

            ' Holds one entry per link row, so a genre id linked to several movies appears several
            ' times.
            Dim linkIds = From j As DataRow In MysqlDtGenreslinkmovie.Rows
                                       Select New With {.idgenre = j("idGenre")}


            ' Left anti-join: keeps genres that no link row points to. DefaultIfEmpty
            ' yields Nothing for a genre without links, and only those pass the filter. The key is
            ' the boxed column value compared with Equals, so both tables must return idGenre as
            ' the same .NET type, or no ids match.
            Dim unusedGenres = From i In genreIds
                         Group Join j In linkIds On i.idgenre Equals j.idgenre Into grp = Group
                         From p In grp.DefaultIfEmpty()
                         Where p Is Nothing AndAlso MysqlDtGenreslinktvshow.Select("idGenre = " & i.idgenre).Length = 0
                         Select i



            ' Reverse anti-join: link entries whose idGenre matches no genre row. Duplicate ids
            ' make the same DELETE run again, and the later runs remove nothing.
            Dim orphanLinks = From j In linkIds
                         Group Join i In genreIds On j.idgenre Equals i.idgenre Into grp = Group
                         From p In grp.DefaultIfEmpty()
                         Where p Is Nothing
                         Select j


            ' The genre deletes commit before the link deletes begin. A failure in the second loop
            ' leaves the first batch committed.
            trans = MysqlConn.BeginTransaction()
            command.Transaction = trans


            ' Genres found unused are only those absent from both link tables in memory, so
            ' deleting them leaves no link row pointing at them.
            command.CommandText = "DELETE FROM genre WHERE idGenre = ?idGenre"
            command.Connection = MysqlConn

            For Each row In unusedGenres
                command.Parameters.AddWithValue("?idGenre", row.idgenre)
                command.ExecuteNonQuery()
                ' Clearing is needed because AddWithValue on each pass would otherwise add a
                ' second ?idGenre to the reused command.
                command.Parameters.Clear()
            Next row

            trans.Commit()
            trans.Dispose()

            trans = MysqlConn.BeginTransaction()
            command.Transaction = trans

            ' Deletes every genrelinkmovie row for the orphan id, not one row, because the WHERE
            ' names only idGenre.
            command.CommandText = "DELETE FROM genrelinkmovie WHERE idGenre = ?idGenre"
            command.Connection = MysqlConn

            For Each row In orphanLinks
                command.Parameters.AddWithValue("?idGenre", row.idgenre)
                command.ExecuteNonQuery()
                command.Parameters.Clear()
            Next row

            trans.Commit()
            trans.Dispose()
        Catch ex As Exception
            MsgBox(ex.Message & "   " & ex.ToString)
        End Try


    End Sub

    ''' <summary>
    ''' Same as the movie version but against genrelinktvshow. A genre counts as unused here when no
    ''' tvshow link and no movie link refers to it.
    ''' </summary>
    Private Sub cleanOrphans_genres_Frodo_TV()

        Try


            Dim genreIds = From i As DataRow In MysqlDtGenres.Rows
                                Order By i("strGenre")
                                Select New With {.idgenre = i("idGenre")}

            Dim linkIds = From j As DataRow In MysqlDtGenreslinktvshow.Rows
                                       Select New With {.idgenre = j("idGenre")}


            ' Mirror of the movie version. Here the lookup into the other link table builds a
            ' filter such as "idGenre = 7" for genre 7.
            Dim unusedGenres = From i In genreIds
                         Group Join j In linkIds On i.idgenre Equals j.idgenre Into grp = Group
                         From p In grp.DefaultIfEmpty()
                         Where p Is Nothing AndAlso MysqlDtGenreslinkmovie.Select("idGenre = " & i.idgenre).Length = 0
                         Select i



            ' Tvshow link entries whose genre id has no genre row, repeated once per such link
            ' row.
            Dim orphanLinks = From j In linkIds
                         Group Join i In genreIds On j.idgenre Equals i.idgenre Into grp = Group
                         From p In grp.DefaultIfEmpty()
                         Where p Is Nothing
                         Select j


            trans = MysqlConn.BeginTransaction()
            command.Transaction = trans


            command.CommandText = "DELETE FROM genre WHERE idGenre = ?idGenre"
            command.Connection = MysqlConn

            For Each row In unusedGenres
                command.Parameters.AddWithValue("?idGenre", row.idgenre)
                command.ExecuteNonQuery()
                command.Parameters.Clear()
            Next row

            trans.Commit()
            trans.Dispose()

            trans = MysqlConn.BeginTransaction()
            command.Transaction = trans

            ' This second transaction touches genrelinktvshow only; stale movie links are left to
            ' the movie version.
            command.CommandText = "DELETE FROM genrelinktvshow WHERE idGenre = ?idGenre"
            command.Connection = MysqlConn

            For Each row In orphanLinks
                command.Parameters.AddWithValue("?idGenre", row.idgenre)
                command.ExecuteNonQuery()
                command.Parameters.Clear()
            Next row

            trans.Commit()
            trans.Dispose()
        Catch ex As Exception
            MsgBox(ex.Message & "   " & ex.ToString)
        End Try


    End Sub


#End Region


    ''' <summary>
    ''' Acts on the selected tree node. A "|SETS" node is a genre: its linked movies get c14 =
    ''' "UPDATED", then the genre and its movie links are deleted. An "|ITEMS" node is a movie whose
    ''' c14 is rewritten. The genre tables and tree are then rebuilt.
    ''' </summary>
    Private Sub DeleteMySQL_Frodo_Genres1()

        Try


            Dim idGenre As String
            Dim pos As Integer
            Dim nodeTag As String
            If Me.TreeView1.SelectedNode Is Nothing = False Then


                ' For a tag "42|SETS", IndexOf returns 2 and Substring(0, 2) yields "42". The
                ' Contains test ensures a pipe exists before IndexOf.
                nodeTag = CStr(Me.TreeView1.SelectedNode.Tag)
                If nodeTag.Contains("|SETS") Then

                    pos = nodeTag.IndexOf("|")
                    idGenre = nodeTag.Substring(0, pos)
                    'cannot insert sqlcommand inside linq, need two variables


                    Dim movieLinks = From j As DataRow In MysqlDtGenreslinkmovie.Rows
                                 Where (CStr(j("idGenre")) = idGenre)
                                 Select New With {.idMovie = CStr(j("idMovie"))}

                    ' movieLinks matches ids as strings and is lazy, so Count here and the loop below
                    ' each run it over the DataTable again.
                    MsgBox(movieLinks.Count)

                    ' The links are read from the in-memory table before the deletes, so every
                    ' movie of the genre is updated even though its links are about to go.
                    trans = MysqlConn.BeginTransaction()
                    command.Transaction = trans

                    command.CommandText = "UPDATE movie SET c14 = ?c14 WHERE idMovie = ?idMovie"
                    command.Connection = MysqlConn

                    For Each row In movieLinks

                        ' A new parameter pair is added per row and dropped by Clear, so the
                        ' command never holds duplicate names.
                        command.Parameters.Add(New MySqlParameter("?c14", "UPDATED"))
                        command.Parameters.AddWithValue("?idMovie", row.idMovie)
                        command.ExecuteNonQuery()
                        command.Parameters.Clear()
                    Next row

                    trans.Commit()
                    trans.Dispose()

                    ' Val keeps only the leading number, so only a Long reaches the SQL text. A
                    ' tag starting with non-digits gives 0.
                    CreateMySqlCommand("DELETE FROM genre WHERE idGenre =" & CLng(Val(idGenre)), MysqlConn)
                    CreateMySqlCommand("DELETE FROM genrelinkmovie WHERE idGenre =" & CLng(Val(idGenre)), MysqlConn)

                End If
                ' Independent of the SETS test, so a tag holding both suffixes runs both branches.
                If nodeTag.Contains("|ITEMS") Then

                    pos = nodeTag.IndexOf("|")
                    idGenre = nodeTag.Substring(0, pos)

                    ' The id before the pipe is used here as idMovie. c14 receives the parameter
                    ' whose value was given as Nothing.
                    Dim updateCommand As MySqlCommand = New MySqlCommand("UPDATE movie SET c14 = ?c14 WHERE idMovie = ?idMovie", MysqlConn)
                    updateCommand.Parameters.AddWithValue("?c14", Nothing)
                    updateCommand.Parameters.AddWithValue("?idMovie", idGenre)
                    updateCommand.ExecuteNonQuery()

                End If

            End If


            ' The tree is cleared whatever branch ran, then rebuilt from freshly filled tables by
            ' the last two calls.
            Me.TreeView1.Nodes.Clear()

            MysqlDtMovies.Clear()
            MysqlDtGenres.Clear()
            MysqlDtGenreslinkmovie.Clear()

            ' Tables are cleared before Fill, so Fill does not append rows to the previous
            ' contents.
            MySqlDataAdapterMovie.Fill(MysqlDtMovies)
            MySqlDataAdapterGenre.Fill(MysqlDtGenres)
            MySqlDataAdapterGenreLinkMovie.Fill(MysqlDtGenreslinkmovie)

            getAutocomplete_Genres()
            fillTreeView_Frodo_Genres()

            nodeTag = Nothing
            pos = Nothing
            idGenre = Nothing
        Catch ex As Exception
            MsgBox(ex.Message & "   " & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes a set with its links for a "|SETS" node, or removes a movie from every set for an
    ''' "|ITEMS" node, on the SQLite connection. The set tables are then reloaded.
    ''' </summary>
    Private Sub DeleteSQLite_Sets()
        Try

            Dim pos As Integer
            Dim nodeTag As String
            Dim nodeId As String
            If Me.TreeView1.SelectedNode Is Nothing = False Then


                nodeTag = CStr(Me.TreeView1.SelectedNode.Tag)
                If nodeTag.Contains("|SETS") Then

                    pos = nodeTag.IndexOf("|")
                    nodeId = nodeTag.Substring(0, pos)

                    ' Link rows go before the set row. For "12|SETS" both statements use idSet =
                    ' 12.
                    CreateSQLiteCommand("DELETE FROM setlinkmovie WHERE idSet =" & CLng(Val(nodeId)), SQLconnect)
                    CreateSQLiteCommand("DELETE FROM sets WHERE idSet =" & CLng(Val(nodeId)), SQLconnect)

                End If
                If nodeTag.Contains("|ITEMS") Then

                    pos = nodeTag.IndexOf("|")
                    nodeId = nodeTag.Substring(0, pos)

                    ' The WHERE names idMovie only, so the movie leaves all sets, not only the one
                    ' shown above it in the tree.
                    CreateSQLiteCommand("DELETE FROM setlinkmovie WHERE idMovie =" & CLng(Val(nodeId)), SQLconnect)

                End If

            End If


            Me.TreeView1.Nodes.Clear()

            ' These DataTables are filled here from SQLite adapters despite their names.
            MysqlDtSets.Clear()
            MysqlDtSetlinkmovie.Clear()

            SQLiteAdapterSets.Fill(MysqlDtSets)
            SQLiteAdapterSetLinkMovie.Fill(MysqlDtSetlinkmovie)

            ' The tree was cleared unconditionally above but is rebuilt only while the sets view
            ' is active.
            If My.Settings.TreeType = "SETS" Then
                getAutocomplete_Sets()
                fillTreeView_Frodo_Sets()
            End If

            nodeTag = Nothing
            pos = Nothing
            nodeId = Nothing

        Catch ex As Exception
            MsgBox(ex.Message & "   " & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Routes the delete to the routine for the current group, connection type and tree type, then
    ''' reloads the list view.
    ''' </summary>
    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs) Handles Button3.Click
        Try

            ' ResumeDrawing sits in Finally, so redraw is restored even when an Exit Sub below
            ' leaves early.
            SuspendDrawing(Me)
            If My.Settings.Group = "TVSHOWS" Then

                If My.Settings.Connection = "MySQL" Then

                    ' A closed MySQL connection skips the delete silently, yet the list view below
                    ' is still reloaded.
                    If MysqlConn.State <> ConnectionState.Closed Then
                        If Me.TreeView1.SelectedNode Is Nothing = True Then
                            MsgBox("Please select an item from the list")
                            Exit Sub
                        End If
                        If My.Settings.TreeType = "GENRES" Then
                            DeleteMySQL_Frodo_Genres_TV()
                        End If
                    End If
                End If
                ' An open SQLite connection is used as is. A closed one is opened only around the
                ' delete and closed again.
                If My.Settings.Connection = "SQLite" Then
                    If SQLconnect.State <> ConnectionState.Closed Then
                        If Me.TreeView1.SelectedNode Is Nothing = True Then
                            MsgBox("Please select an item from the list")
                            Exit Sub
                        End If
                        If My.Settings.TreeType = "GENRES" Then
                            DeleteSQLite_Frodo_Genres_TV()
                        End If
                    End If
                    ' Checked after the open-state block. Because that block does not close the
                    ' connection itself, normally only one of the two runs.
                    If SQLconnect.State = ConnectionState.Closed Then
                        If Me.TreeView1.SelectedNode Is Nothing = True Then
                            MsgBox("Please select an item from the list")
                            Exit Sub
                        End If
                        If My.Settings.TreeType = "GENRES" Then
                            SQLconnect.Open()
                            DeleteSQLite_Frodo_Genres_TV()
                            SQLconnect.Close()
                        End If
                    End If

                End If
                ' Clearing the find box first, then reloading from the combo when it has text, or
                ' the full list otherwise.
                Me.txtFind.Text = Nothing
                If Me.cboMain.Text.Length > 0 Then
                    loadListViewFromComboTV()
                Else
                    fillListView_Frodo_TV()
                End If


            End If

            ' Tested separately from TVSHOWS, so the two groups share no code path beyond the
            ' drawing calls.
            If My.Settings.Group = "MOVIES" Then

                If My.Settings.Connection = "MySQL" Then

                    If MysqlConn.State <> ConnectionState.Closed Then
                        If Me.TreeView1.SelectedNode Is Nothing = True Then
                            MsgBox("Please select an item from the list")
                            Exit Sub
                        End If

                        If My.Settings.TreeType = "SETS" Then
                            DeleteMySQL_Frodo_Sets()
                        End If

                        If My.Settings.TreeType = "GENRES" Then
                            DeleteMySQL_Frodo_Genres()
                        End If

                    End If
                End If
                If My.Settings.Connection = "SQLite" Then

                    If SQLconnect.State <> ConnectionState.Closed Then
                        If Me.TreeView1.SelectedNode Is Nothing = True Then
                            MsgBox("Please select an item from the list")
                            Exit Sub
                        End If

                        If My.Settings.TreeType = "SETS" Then
                            DeleteSQLite_Frodo_Sets()
                        End If

                        If My.Settings.TreeType = "GENRES" Then
                            DeleteSQLite_Frodo_Genres()
                        End If

                    End If

                    ' Each tree type opens and closes the connection for its own delete.
                    If SQLconnect.State = ConnectionState.Closed Then
                        If Me.TreeView1.SelectedNode Is Nothing = True Then
                            MsgBox("Please select an item from the list")
                            Exit Sub
                        End If

                        If My.Settings.TreeType = "SETS" Then
                            SQLconnect.Open()
                            DeleteSQLite_Frodo_Sets()
                            SQLconnect.Close()
                        End If
                        If My.Settings.TreeType = "GENRES" Then
                            SQLconnect.Open()
                            DeleteSQLite_Frodo_Genres()
                            SQLconnect.Close()
                        End If
                    End If
                End If
                Me.txtFind.Text = Nothing
                If Me.cboMain.Text.Length > 0 Then
                    loadListViewFromCombo()
                Else
                    fillListView_Frodo()
                End If

            End If

        Catch ex As Exception
            ' Failures are only reported. Any delete already committed stays committed.
            MsgBox(ex.Message & "   " & ex.ToString)
        Finally
            ResumeDrawing(Me)
        End Try
    End Sub

    ''' <summary>
    ''' Turns tvshow columns c01 to c23 into TEXT with utf8, one ALTER per column. It runs on
    ''' MysqlConn without a Try, so a failure stops the loop partway.
    ''' </summary>
    Private Sub Button2_Click_1(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Dim tvshowColumns() As String = {
                               "c01",
                               "c02",
                               "c03",
                               "c04",
                               "c05",
                               "c06",
                               "c07",
                               "c08",
                               "c09",
                               "c10",
                               "c11",
                               "c12",
                               "c13",
                               "c14",
                               "c15",
                               "c16",
                               "c17",
                               "c18",
                               "c19",
                               "c20",
                               "c21",
                               "c22",
                               "c23"
                                  }

        For Each i In tvshowColumns

            ' Column names come only from the fixed array, so the concatenated DDL holds no user
            ' input.
            Dim alterCommand As MySqlCommand = New MySqlCommand("ALTER TABLE tvshow MODIFY " & i & " TEXT CHARACTER SET utf8", MysqlConn)
            alterCommand.ExecuteNonQuery()

        Next i

        MsgBox("Done")
    End Sub

    ''' <summary>
    ''' Converts a fixed list of tables to utf8, then fixes the length of files.strFileName and
    ''' path.strPath before converting those two tables.
    ''' </summary>
    Private Sub Button6_Click(sender As System.Object, e As System.EventArgs) Handles Button6.Click
        Dim chrset As String = "utf8"

        Dim convertFilesCommand As MySqlCommand
        Dim pathCommand As MySqlCommand
        Dim convertPathCommand As MySqlCommand

        Dim fileNameCommand As MySqlCommand
        Dim varcharLength As Integer = 255


        Dim toConvertList() As String = {
                                         "actorlinkepisode",
                                         "actorlinkmovie",
                                         "actorlinktvshow",
                                         "actors",
                                         "artistlinkmusicvideo",
                                         "bookmark",
                                         "country",
                                         "countrylinkmovie",
                                         "directorlinkepisode",
                                         "directorlinkmovie",
                                         "directorlinkmusicvideo",
                                         "directorlinktvshow",
                                         "episode",
                                         "genre",
                                         "genrelinkmovie",
                                         "genrelinkmusicvideo",
                                         "genrelinktvshow",
                                         "movie",
                                         "movielinktvshow",
                                         "musicvideo",
                                         "setlinkmovie",
                                         "sets",
                                         "settings",
                                         "stacktimes",
                                         "streamdetails",
                                         "studio",
                                         "studiolinkmovie",
                                         "studiolinkmusicvideo",
                                         "studiolinktvshow",
                                         "tvshow",
                                         "tvshowlinkepisode",
                                         "tvshowlinkpath",
                                         "version",
                                         "writerlinkepisode",
                                         "writerlinkmovie"
                                         }

        ' Each ALTER is its own statement with no transaction, so an error leaves earlier tables
        ' converted and later ones untouched.
        For Each i In toConvertList

            Dim convertCommand As MySqlCommand = New MySqlCommand("ALTER TABLE " & i & " CONVERT TO CHARACTER SET " & chrset, MysqlConn)
            convertCommand.ExecuteNonQuery()
            ' The label is set after the ALTER, so it names the table just finished. Update
            ' repaints it at once, since the loop blocks the UI thread.
            Me.Label1.Text = "Converting: " & i
            Me.Label1.Update()
        Next i

        ' MODIFY runs before CONVERT for files and path. In MySQL utf8 a VARCHAR(255) needs up to
        ' 765 bytes, at three bytes per character.
        Me.Label1.Text = "Setting files.strFileName VARCHAR to " & varcharLength
        Me.Label1.Update()
        fileNameCommand = New MySqlCommand("ALTER TABLE files MODIFY strFileName VARCHAR(" & varcharLength & ")", MysqlConn)
        fileNameCommand.ExecuteNonQuery()


        Me.Label1.Text = "Converting: files"
        Me.Label1.Update()
        ' files and path are left out of toConvertList so their columns are resized first.
        convertFilesCommand = New MySqlCommand("ALTER TABLE files CONVERT TO CHARACTER SET " & chrset, MysqlConn)
        convertFilesCommand.ExecuteNonQuery()

        Me.Label1.Text = "Setting path.strPath VARCHAR to " & varcharLength
        Me.Label1.Update()
        pathCommand = New MySqlCommand("ALTER TABLE path MODIFY strPath VARCHAR(" & varcharLength & ")", MysqlConn)
        pathCommand.ExecuteNonQuery()

        Me.Label1.Text = "Converting: path"
        Me.Label1.Update()
        convertPathCommand = New MySqlCommand("ALTER TABLE path CONVERT TO CHARACTER SET " & chrset, MysqlConn)
        convertPathCommand.ExecuteNonQuery()


        MsgBox("done")

    End Sub

    ''' <summary>
    ''' Export is delegated to ExportDB_0, with nothing done before or after.
    ''' </summary>
    Private Sub Button7_Click(sender As System.Object, e As System.EventArgs) Handles Button7.Click
        ExportDB_0()
    End Sub


End Class
