' Removes a genre from the library, once for the SQLite TV show tables and once for the MySQL
' movie tables, driven by the node selected in TreeView1. A node tagged with an id and |SETS
' removes the whole genre: every linked record's slash-separated genre text is rewritten without
' it, then its link rows and genre row are deleted. A node tagged |ITEMS, under a genre node,
' strips that parent genre from the one record whose id it carries and deletes that single link
' row. Each stage commits its own transaction, and then the cached DataTables are refilled,
' orphans cleaned and the tree rebuilt.
Imports MySql.Data.MySqlClient
Imports System.Data.DataTable
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.SQLite


Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form

#Region "Declarations - DON'T CHANGE - Frodo/Gotham Compatible"

    ''' <summary>
    ''' Transaction for the single-link DELETE in the MySQL movie |ITEMS branch. It is begun on
    ''' MysqlConn, committed and disposed within that branch, separately from the shared trans
    ''' field.
    ''' </summary>
    Private trans1 As MySqlTransaction 'MySQL Transactions
    ''' <summary>
    ''' Runs that single-link DELETE. The branch sets its transaction, text and connection before
    ''' each use, and clears its parameters afterwards so the next call starts with none.
    ''' </summary>
    Private command1 As MySqlCommand 'MySQL command

#End Region

#Region "Delete Function - XBMCFrodo-Genre-SQLite"
    ''' <summary>
    ''' Acts only when a node is selected. The order is: rewrite the genre text in tvshow.c08,
    ''' delete the link rows, delete the genre row (whole-genre case only), then reload the cached
    ''' tables and rebuild the tree from them.
    ''' </summary>
    Private Sub DeleteSQLite_Frodo_Genres_TV()

        ' Declared outside the Try so the Catch can still reach the transaction that was open when
        ' an exception came.
        Dim transaction As SQLiteTransaction = Nothing
        Try

            Dim strIdGenre As String
            ' command carries the c08 updates and the whole-genre link delete. linkCommand carries
            ' only the single-link delete of the |ITEMS branch.
            Dim command As New SQLiteCommand, linkCommand As New SQLiteCommand

            If Not TreeView1.SelectedNode Is Nothing Then

                ' The tag is expected to hold an id before the first bar, followed by |SETS or
                ' |ITEMS. A tag with neither skips both branches, and only the reload and tree
                ' rebuild run.
                Dim strNodeTag As String = TreeView1.SelectedNode.Tag           'Selected node tag
                ' Compared against each genre name in c08. The lambda below also accepts it when
                ' it carries the tree's " (1 item)" suffix.
                Dim strSelectedText As String = TreeView1.SelectedNode.Text   'Selected node text
                Dim Index As Integer

                ' The query is lazy and reads only the cached DataTable, so the updates below do
                ' not change what it returns.
                Dim extractTvshow = From info In MysqlDtTVShow.Rows
                                    Select idShow = info(0),
                                           strGenreTVShow = info("c08")

                If strNodeTag.Contains("|SETS") = True Then

                    ' For a tag "12|SETS", IndexOf gives 2 and Substring(0, 2) gives "12".
                    Index = strNodeTag.IndexOf("|")
                    strIdGenre = strNodeTag.Substring(0, Index)

                    ' Every show linked to the genre gets its genre text rewritten.
                    Dim query = From genre In MysqlDtGenreslinktvshow.Rows
                                Where genre("idGenre") = strIdGenre
                                Select idShow = genre("idShow"),
                                       idGenre = genre("idGenre")

                    ' All c08 updates share this transaction, so they commit together once every
                    ' linked show has been processed.
                    transaction = SQLconnect.BeginTransaction()
                    command.Transaction = transaction
                    ' The statement text stays fixed for every row, and only the two parameter
                    ' values change on each pass.
                    command.CommandText = "UPDATE tvshow SET c08 = @c08 WHERE idShow = @idShow"

                    command.Connection = SQLconnect

                    ' The outer loop runs once for each link row of the genre. The inner query
                    ' looks up the cached genre text of the show with that id.
                    For Each SelectedItemGenreLink In query
                        Dim strIdShow As String = SelectedItemGenreLink.idShow

                        For Each showGenres In (From entry In extractTvshow
                                           Where entry.idShow = strIdShow
                                           Select entry.strGenreTVShow)

                            ' Text with at least one slash holds several genres and goes through
                            ' the removal below. Anything else is empty or a single genre, which
                            ' is this one, so the field is set to Nothing instead.
                            If showGenres.ToString.Length > 0 And showGenres.ToString().Contains("/") Then
                                ' Removing the name leaves an empty slot. "Action / Drama /
                                ' Comedy" without "Drama" becomes "Action /  / Comedy", and the
                                ' next line collapses it to "Action / Comedy". Only the whole name
                                ' is removed ("Dark Comedy" stays), without the tree's " (1 item)"
                                ' suffix.
                                Dim genreRemoved As String = String.Join(" / ", showGenres.ToString.Split(New String() {" / "}, StringSplitOptions.None).Select(Function(g) If(g = strSelectedText OrElse g & " (1 item)" = strSelectedText, "", g)))
                                Dim genreCollapsed As String = genreRemoved.Replace("/  /", "/").Trim
                                ' Removing the first genre leaves a leading slash. "Action /
                                ' Drama" without "Action" joins to " / Drama", trims to "/ Drama",
                                ' and Substring(1).Trim gives "Drama".
                                Dim firstChar As String = genreCollapsed.Substring(0, 1)

                                Dim withoutLeadingSlash As String
                                If firstChar.Contains("/") Then
                                    withoutLeadingSlash = genreCollapsed.Substring(1, genreCollapsed.Length - 1).Trim
                                Else
                                    withoutLeadingSlash = genreCollapsed
                                End If

                                ' Removing the last genre leaves a trailing slash. "Action / Drama
                                ' / Comedy" without "Comedy" becomes "Action / Drama /". Its last
                                ' three characters "a /" contain a slash, so the last character is
                                ' cut and the trim gives "Action / Drama".
                                Dim lastThreeChars As String = withoutLeadingSlash.Substring(withoutLeadingSlash.Length - 3, 3)

                                Dim withoutTrailingSlash As String
                                If lastThreeChars.Contains("/") Then
                                    withoutTrailingSlash = withoutLeadingSlash.Substring(0, withoutLeadingSlash.Length - 1).Trim
                                Else
                                    withoutTrailingSlash = withoutLeadingSlash
                                End If

                                ' The parameters are cleared after each execution. Without that,
                                ' the reused command would collect a second @c08 and @idShow on
                                ' the next pass.
                                command.Parameters.AddWithValue("@c08", withoutTrailingSlash)
                                command.Parameters.AddWithValue("@idShow", SelectedItemGenreLink.idShow)
                                command.ExecuteNonQuery()
                                command.Parameters.Clear()
                            Else
                                command.Parameters.AddWithValue("@c08", Nothing)
                                command.Parameters.AddWithValue("@idShow", SelectedItemGenreLink.idShow)
                                command.ExecuteNonQuery()
                                command.Parameters.Clear()
                            End If
                        Next
                    Next
                    ' Commit and Dispose end the update transaction before a new one is begun on
                    ' the same connection for the link delete.
                    transaction.Commit()
                    transaction.Dispose()

                    Dim transaction1 As SQLiteTransaction = SQLconnect.BeginTransaction()
                    command.Transaction = transaction1
                    ' One statement removes every link row of the genre at once, whatever shows
                    ' they point to.
                    command.CommandText = "DELETE FROM genrelinktvshow WHERE idGenre = @idGenre"

                    command.Connection = SQLconnect
                    command.Parameters.AddWithValue("@idGenre", strIdGenre)
                    command.ExecuteNonQuery()
                    command.Parameters.Clear()
                    transaction1.Commit()
                    transaction1.Dispose()

                    ' Val turns the id text into a number before it is joined into the SQL. "12"
                    ' gives "DELETE FROM genre WHERE idGenre =12", and text with no leading digits
                    ' gives 0.
                    CreateSQLiteCommand("DELETE FROM genre WHERE idGenre =" & Val(strIdGenre), SQLconnect)
                End If


                ' Here the selected node is an item under a genre node. The id before its bar is
                ' used as the show id, the parent's text is the genre name, and the parent's tag
                ' gives the genre id.
                If strNodeTag.Contains("|ITEMS") = True Then


                    Dim strParentTitle As String = TreeView1.SelectedNode.Parent.Text
                    Index = strNodeTag.IndexOf("|")
                    strIdGenre = strNodeTag.Substring(0, Index)

                    ' CInt makes the row's id compare as a number against the id from the tag, and
                    ' the result holds that show's row, normally one.
                    Dim query = From showRow In MysqlDtTVShow.Rows
                                Where CInt(showRow(0)) = strIdGenre
                                Select idShow = showRow(0),
                                       genreShow = showRow("c08")

                    transaction = SQLconnect.BeginTransaction()
                    command.Transaction = transaction
                    command.CommandText = "UPDATE tvshow SET c08 = @c08 WHERE idShow = @idShow"

                    command.Connection = SQLconnect

                        For Each Item In query

                            If Item.ToString.Length > 0 And Item.ToString().Contains("/") Then
                                ' The same whole-name removal as in the |SETS branch, matched
                                ' against the parent genre's text instead of the selected node's
                                ' text.
                                Dim genreRemoved As String = String.Join(" / ", Item.genreShow.ToString.Split(New String() {" / "}, StringSplitOptions.None).Select(Function(g) If(g = strParentTitle OrElse g & " (1 item)" = strParentTitle, "", g)))
                                Dim genreCollapsed As String = genreRemoved.Replace("/  /", "/").Trim
                                Dim firstChar As String = genreCollapsed.Substring(0, 1)

                                Dim withoutLeadingSlash As String
                                If firstChar.Contains("/") Then
                                    withoutLeadingSlash = genreCollapsed.Substring(1, genreCollapsed.Length - 1).Trim
                                Else
                                    withoutLeadingSlash = genreCollapsed
                                End If

                                Dim lastThreeChars As String = withoutLeadingSlash.Substring(withoutLeadingSlash.Length - 3, 3)

                                Dim withoutTrailingSlash As String
                                If lastThreeChars.Contains("/") Then
                                    withoutTrailingSlash = withoutLeadingSlash.Substring(0, withoutLeadingSlash.Length - 1).Trim
                                Else
                                    withoutTrailingSlash = withoutLeadingSlash
                                End If

                                command.Parameters.AddWithValue("@c08", withoutTrailingSlash)
                                ' The show id comes from this node's tag, so every update targets
                                ' the one selected show.
                                command.Parameters.AddWithValue("@idShow", strIdGenre)
                                command.ExecuteNonQuery()
                                command.Parameters.Clear()
                            Else
                                command.Parameters.AddWithValue("@c08", Nothing)
                                command.Parameters.AddWithValue("@idShow", strIdGenre)
                                command.ExecuteNonQuery()
                                command.Parameters.Clear()
                            End If
                        Next
                        transaction.Commit()
                        transaction.Dispose()

                        ' This transaction is begun only after the update transaction has been
                        ' committed and disposed, so the two never overlap on the connection.
                        Dim transaction1 As SQLiteTransaction = SQLconnect.BeginTransaction()
                        linkCommand.Transaction = transaction1
                        linkCommand.CommandText = "DELETE FROM genrelinktvshow WHERE idGenre = @idGenre AND idShow = @idShow"
                        linkCommand.Connection = SQLconnect

                    ' For a parent tag "7|SETS", IndexOf gives 1 and the genre id is "7".
                    Dim parentIndex As Integer = TreeView1.SelectedNode.Parent.Tag.IndexOf("|")
                    Dim strParentIdGenre As String = TreeView1.SelectedNode.Parent.Tag.Substring(0, parentIndex)

                    ' Both ids are bound, so only the link between this genre and this show is
                    ' removed. The genre row itself stays.
                    linkCommand.Parameters.AddWithValue("@idGenre", strParentIdGenre)
                        linkCommand.Parameters.AddWithValue("@idShow", strIdGenre)
                        linkCommand.ExecuteNonQuery()
                        linkCommand.Parameters.Clear()
                        transaction1.Commit() 'commit transaction
                        transaction1.Dispose() 'dispose transaction


                End If

                ' These calls run after every write has been committed, so whatever they read
                ' reflects the changes.
                clearAndRefillDataTables_SQLite_TV()
                cleanOrphans_genres_Frodo_SQLite_TV()

                'Refresh TreeView
                TreeView1.Nodes.Clear()

                If My.Settings.TreeType = "GENRES" Then
                    getAutocomplete_Genres_TV()
                    fillTreeView_Frodo_Genres_TV()
                End If

                strNodeTag = Nothing
                Index = 0
                strIdGenre = Nothing
            End If
        Catch ex As Exception
            ' The Catch shows every failure in a message box. Transactions that have already
            ' committed are not undone. Disposing the one still open rolls it back.
            MsgBox(ex.Message & "   " & ex.ToString)
            If transaction IsNot Nothing Then transaction.Dispose()
        End Try

    End Sub
#End Region

#Region "Delete Function - XBMCFrodo-Mysql-Genre"

    ''' <summary>
    ''' This is the MySQL movie version of the SQLite TV routine above. It works the same way on the
    ''' movie table, using its c14 column and the genrelinkmovie table.
    ''' </summary>
    Private Sub DeleteMySQL_Frodo_Genres()

        ' There is no local transaction here. The shared field trans holds whichever transaction
        ' is current, so the Catch disposes that one.
        Try
            Dim strIdGenre As String

            If Not TreeView1.SelectedNode Is Nothing Then

                Dim strNodeTag As String = TreeView1.SelectedNode.Tag           'Selected node tag
                Dim strSelectedText As String = TreeView1.SelectedNode.Text   'Selected node text
                Dim Index As Integer

                ' Pairs each cached movie row's id in column 0 with its genre text in c14, and is
                ' filtered per movie in the loop below.
                Dim extractMovie = From info In MysqlDtMovies.Rows
                                    Select idMovie = info(0),
                                           strGenreMovie = info("c14")


                If strNodeTag.Contains("|SETS") = True Then


                    Index = strNodeTag.IndexOf("|")
                    strIdGenre = strNodeTag.Substring(0, Index)

                    ' Selects the cached link rows of the genre, one per movie that carries it.
                    Dim query = From genre In MysqlDtGenreslinkmovie.Rows
                                Where genre("idGenre") = strIdGenre
                                Select idMovie = genre("idMovie"),
                                       idGenre = genre("idGenre")

                    ' trans and command are form-level members reused by each stage. Each stage
                    ' sets the transaction, text and connection before it executes.
                    trans = MysqlConn.BeginTransaction()
                    command.Transaction = trans
                    ' The ?name placeholders are the MySQL Connector form of the @name parameters
                    ' used on the SQLite side.
                    command.CommandText = "UPDATE movie SET c14 = ?c14 WHERE idMovie = ?idMovie"

                    command.Connection = MysqlConn
                        For Each SelectedItemGenreLink In query
                        Dim strIdMovie As String = SelectedItemGenreLink.idMovie

                        For Each movieGenres In (From entry In extractMovie
                                           Where entry.idMovie = strIdMovie
                                           Select entry.strGenreMovie)

                            ' Multi-genre text goes through the removal, and empty or single-genre
                            ' text is set to Nothing.
                            If movieGenres.ToString.Length > 0 And movieGenres.ToString().Contains("/") Then
                                ' "Action / Drama / Comedy" without "Drama" becomes "Action /  /
                                ' Comedy", and the next line collapses it to "Action / Comedy".
                                ' Only the whole name is removed ("Dark Comedy" stays), without
                                ' the tree's " (1 item)" suffix.
                                Dim genreRemoved As String = String.Join(" / ", movieGenres.ToString.Split(New String() {" / "}, StringSplitOptions.None).Select(Function(g) If(g = strSelectedText OrElse g & " (1 item)" = strSelectedText, "", g)))
                                Dim genreCollapsed As String = genreRemoved.Replace("/  /", "/").Trim
                                Dim firstChar As String = genreCollapsed.Substring(0, 1)

                                Dim withoutLeadingSlash As String
                                If firstChar.Contains("/") Then
                                    withoutLeadingSlash = genreCollapsed.Substring(1, genreCollapsed.Length - 1).Trim
                                Else
                                    withoutLeadingSlash = genreCollapsed
                                End If

                                ' As in the TV routine, a slash among the last three characters
                                ' marks a trailing separator, which is cut before trimming.
                                Dim lastThreeChars As String = withoutLeadingSlash.Substring(withoutLeadingSlash.Length - 3, 3)

                                Dim withoutTrailingSlash As String
                                If lastThreeChars.Contains("/") Then
                                    withoutTrailingSlash = withoutLeadingSlash.Substring(0, withoutLeadingSlash.Length - 1).Trim
                                Else
                                    withoutTrailingSlash = withoutLeadingSlash
                                End If

                                ' Cleared after execution, so each movie's update binds only its
                                ' own two values.
                                command.Parameters.AddWithValue("?c14", withoutTrailingSlash)
                                command.Parameters.AddWithValue("?idMovie", SelectedItemGenreLink.idMovie)
                                command.ExecuteNonQuery()
                                command.Parameters.Clear()
                            Else
                                command.Parameters.AddWithValue("?c14", Nothing)
                                command.Parameters.AddWithValue("?idMovie", SelectedItemGenreLink.idMovie)
                                command.ExecuteNonQuery()
                                command.Parameters.Clear()
                            End If
                        Next
                    Next
                    trans.Commit()
                    trans.Dispose()


                    ' trans is reassigned to the new transaction, so if the DELETE fails, the
                    ' Catch disposes this one and not the already committed update transaction.
                    trans = MysqlConn.BeginTransaction()
                    command.Transaction = trans
                    command.CommandText = "DELETE FROM genrelinkmovie WHERE idGenre = ?idGenre"

                    command.Connection = MysqlConn
                    command.Parameters.AddWithValue("?idGenre", strIdGenre)
                    command.ExecuteNonQuery()
                    command.Parameters.Clear()
                    trans.Commit()
                    trans.Dispose()

                    ' Val keeps only the numeric value of the id in the concatenated SQL, as in
                    ' the SQLite routine.
                    CreateMySqlCommand("DELETE FROM genre WHERE idGenre =" & Val(strIdGenre), MysqlConn)
                End If


                If strNodeTag.Contains("|ITEMS") = True Then


                    Dim strParentTitle As String = TreeView1.SelectedNode.Parent.Text
                    Index = strNodeTag.IndexOf("|")
                    strIdGenre = strNodeTag.Substring(0, Index)

                    ' Filters by the id from the selected node's tag, which is used as a movie id
                    ' in this branch.
                    Dim query = From movieRow In MysqlDtMovies.Rows
                                Where CInt(movieRow(0)) = strIdGenre
                                Select idMovie = movieRow(0),
                                       genremovie = movieRow("c14")

                    trans = MysqlConn.BeginTransaction()
                    command.Transaction = trans
                    command.CommandText = "UPDATE movie SET c14 = ?c14 WHERE idMovie = ?idMovie"

                    command.Connection = MysqlConn
                    For Each Item In query

                        If Item.ToString.Length > 0 And Item.ToString().Contains("/") Then
                            Dim genreRemoved As String = String.Join(" / ", Item.genremovie.ToString.Split(New String() {" / "}, StringSplitOptions.None).Select(Function(g) If(g = strParentTitle OrElse g & " (1 item)" = strParentTitle, "", g)))
                            Dim genreCollapsed As String = genreRemoved.Replace("/  /", "/").Trim
                            Dim firstChar As String = genreCollapsed.Substring(0, 1)

                            Dim withoutLeadingSlash As String
                            If firstChar.Contains("/") Then
                                withoutLeadingSlash = genreCollapsed.Substring(1, genreCollapsed.Length - 1).Trim
                            Else
                                withoutLeadingSlash = genreCollapsed
                            End If

                            Dim lastThreeChars As String = withoutLeadingSlash.Substring(withoutLeadingSlash.Length - 3, 3)

                            Dim withoutTrailingSlash As String
                            If lastThreeChars.Contains("/") Then
                                withoutTrailingSlash = withoutLeadingSlash.Substring(0, withoutLeadingSlash.Length - 1).Trim
                            Else
                                withoutTrailingSlash = withoutLeadingSlash
                            End If

                            command.Parameters.AddWithValue("?c14", withoutTrailingSlash)
                            ' Every update targets the movie whose id came from the selected
                            ' node's tag.
                            command.Parameters.AddWithValue("?idMovie", strIdGenre)
                            command.ExecuteNonQuery()
                            command.Parameters.Clear()
                        Else
                            command.Parameters.AddWithValue("?c14", Nothing)
                            command.Parameters.AddWithValue("?idMovie", strIdGenre)
                            command.ExecuteNonQuery()
                            command.Parameters.Clear()
                        End If
                    Next
                    trans.Commit()
                    trans.Dispose()


                    ' The single-link delete uses the separate trans1 and command1 fields. It
                    ' commits on its own after the c14 updates have committed.
                    trans1 = MysqlConn.BeginTransaction()
                    command1.Transaction = trans1
                    command1.CommandText = "DELETE FROM genrelinkmovie WHERE idGenre = ?idGenre AND idMovie = ?idMovie"
                    command1.Connection = MysqlConn
                    Dim parentIndex As Integer = TreeView1.SelectedNode.Parent.Tag.IndexOf("|")
                    ' Takes the genre id from the parent node's tag, before its first bar.
                    Dim strParentIdGenre As String = TreeView1.SelectedNode.Parent.Tag.Substring(0, parentIndex)


                    command1.Parameters.AddWithValue("?idGenre", strParentIdGenre)
                        command1.Parameters.AddWithValue("?idMovie", strIdGenre)
                        command1.ExecuteNonQuery()
                        command1.Parameters.Clear()
                        trans1.Commit() 'commit transaction
                        trans1.Dispose() 'dispose transaction


                End If

                ' Runs after all commits, then orphans are cleaned and the tree is refilled from
                ' the reloaded data when the tree type is "GENRES".
                clearAndRefillDataTables()

                cleanOrphans_genres_Frodo()

                'Refresh TreeView
                TreeView1.Nodes.Clear()

                If My.Settings.TreeType = "GENRES" Then
                    getAutocomplete_Genres()
                    fillTreeView_Frodo_Genres()
                End If

                strNodeTag = Nothing
                Index = 0
                strIdGenre = Nothing
            End If
        Catch ex As Exception
            ' Disposing the transaction that was still open when the exception came rolls it
            ' back, so the connection can begin the next one.
            MsgBox(ex.Message & "   " & ex.ToString)
            If trans IsNot Nothing Then trans.Dispose()
        End Try

    End Sub

#End Region

End Class
