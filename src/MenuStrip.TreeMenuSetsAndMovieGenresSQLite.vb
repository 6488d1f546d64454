' Reassigns movies between sets and between genres from a tree view. It also switches the visible
' panel for the current library group. Each move handler reads the target id from the clicked menu
' item's Tag, and reads the source id and node kind from the selected tree node's Tag. It writes
' the change to SQLite or MySQL, then clears and refills the shared in-memory DataTables and
' rebuilds the tree from them. The LINQ lookups read those tables, so every write is followed by a
' refill before the tree or autocomplete lists are rebuilt.
Imports MySql.Data.MySqlClient
Imports MySql.Data
Imports System.Data.SQLite
Imports System.Data.SQLite.SQLiteConnection
Imports System.Environment

Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the id parsed from the selected node's Tag, which is the text before its first "|".
    ''' Every move handler overwrites it before reading it, so no value carries over between clicks.
    ''' </summary>
    Dim selectedNodeId As String

    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button22 As System.Windows.Forms.Button
    Friend WithEvents Button21 As System.Windows.Forms.Button
    Friend WithEvents cxTree As System.Windows.Forms.ContextMenuStrip

    ''' <summary>
    ''' For the TVSHOWS and MOVIES groups this brings Panel1 to the front and hides Panels 5 and 6.
    ''' TVSHOWS also relabels Button21 as "Genres" and hides Button22. Any other group value leaves
    ''' the layout unchanged.
    ''' </summary>
    Private Sub Button24_Click(sender As System.Object, e As System.EventArgs) Handles Button24.Click

        SuspendDrawing(Me)

        If My.Settings.Group = "TVSHOWS" Then
            Button3.Visible = False
            Button1.Visible = True
            Button21.Text = "Genres"
            Button22.Visible = False
            txtDestination.Visible = False
            Button18.Visible = False

            Panel1.BringToFront()
            Panel4.SendToBack()
            Panel5.SendToBack()
            Panel5.Visible = False
            Panel6.SendToBack()
            Panel6.Visible = False
        End If

        If My.Settings.Group = "MOVIES" Then
            Button3.Visible = False
            Button1.Visible = True
            txtDestination.Visible = False
            Button18.Visible = False

            Panel1.BringToFront()
            Panel4.SendToBack()
            Panel5.SendToBack()
            Panel5.Visible = False
            Panel6.SendToBack()
            Panel6.Visible = False
        End If

        ResumeDrawing(Me)

    End Sub

    'Move movie from set to another set SQLITE


    Private Sub MenuClickhandlerSet_SQLite(sender As Object, e As EventArgs)

        ' Moves movies into the set whose id is in the clicked item's Tag. A node tagged "|SET"
        ' moves all its movies and then deletes the emptied source set. A node tagged "|ITEMS" is
        ' one movie under a set node and moves alone. Any other tag writes nothing.
        SuspendDrawing(Me)

        ' Opening an already open connection throws, so it is closed first. Every exit path below
        ' closes it again.
        If SQLconnect.State <> ConnectionState.Closed Then
            SQLconnect.Close()
        End If

        SQLconnect.Open()

        ' sender is late bound and must expose Tag and Text, as a menu item does.
        Dim targetSetId As String = sender.tag.ToString()
        Dim targetSetName As String = sender.text.ToString()
        Dim cmd As New SQLiteCommand

        If Me.TreeView1.SelectedNode IsNot Nothing Then

            Dim nodeTag As String = TreeView1.SelectedNode.Tag

            ' Tags look like "12|SET": IndexOf("|") gives 2 and Substring(0, 2) gives "12". A Tag
            ' must contain "|" for Substring to succeed.
            If nodeTag.Contains("|SET") Then

                ' The child nodes are the set's movies. With none, no set is updated or deleted.
                If TreeView1.SelectedNode.Nodes.Count = 0 Then
                    MsgBox("Nothing to move")
                    SQLconnect.Close()
                    ResumeDrawing(Me)
                    Exit Sub
                End If

                Dim k As Integer = nodeTag.IndexOf("|")
                selectedNodeId = nodeTag.Substring(0, k)

                ' A set moved onto itself would keep its movies, and the DELETE below would then
                ' remove the set they still point to.
                If selectedNodeId = targetSetId Then
                    MsgBox("Really@ No Way!")
                    SQLconnect.Close()
                    ResumeDrawing(Me)
                    Exit Sub
                End If

                '// CREATE LIST OF REQUIRED RECORD (MOVIES IN SET)

                Dim films = From row1 As DataRow In MysqlDtMovies.Rows
                            Select idSet = row1.Item("idSet"), idMovie = row1.Item("idMovie")

                Dim sets = From row As DataRow In MysqlDtSets.Rows
                           Select idSet = row.Item("idSet"), strSet = row.Item("strSet")

                ' The join keeps only movies whose idSet also appears in the sets table. The query
                ' is deferred, so it reads MysqlDtMovies when the loop enumerates it, before the
                ' tables are cleared.
                Dim query = From set1 In sets
                            Join film In films
                            On set1.idSet Equals film.idSet
                            Where film.idSet = selectedNodeId
                            Select film.idMovie

                '//add transaction

                Dim trans As SQLiteTransaction
                trans = SQLconnect.BeginTransaction

                cmd.Transaction = trans
                cmd.CommandText = "UPDATE movie SET idSet = @idSet " & _
                                        "WHERE idMovie = @idMovie"
                cmd.Connection = SQLconnect

                ' Parameters are cleared after each row because AddWithValue appends. Reusing the
                ' command without clearing would add a second @idSet and @idMovie.
                For Each item In query
                    cmd.Parameters _
                        .AddWithValue("@idSet", targetSetId)
                    cmd.Parameters _
                        .AddWithValue("@idMovie", item)
                    cmd.ExecuteNonQuery()
                    cmd.Parameters.Clear()
                Next

                ' All movie updates commit together. The set row is deleted afterwards, outside
                ' the transaction.
                trans.Commit()
                trans.Dispose()

                Dim cmd3 As New SQLiteCommand("DELETE FROM sets WHERE idSet = @idSet", SQLconnect)
                cmd3.Parameters.AddWithValue("@idSet", selectedNodeId)
                cmd3.ExecuteNonQuery()

                ' Rows are cleared before Fill so each table reflects only the database's current
                ' rows. getSetsToRightClick is called only in this branch, where a set row was
                ' deleted.
                MysqlDtMovies.Rows.Clear()
                MysqlDtSets.Rows.Clear()
                SQLiteAdapterMovie.Fill(MysqlDtMovies)
                SQLiteAdapterSets.Fill(MysqlDtSets)
                getAutocomplete_Sets()
                getSetsToRightClick()

                TreeView1.Nodes.Clear()
                fillTreeView_Frodo_Sets()

            End If


            ' An "|ITEMS" node is a movie. Its set id comes from the parent node's Tag, so the
            ' node must sit under a set node.
            If nodeTag.Contains("|ITEMS") Then


                Dim parentTag As String = TreeView1.SelectedNode.Parent.Tag
                Dim n = parentTag.IndexOf("|")
                Dim parentSetId As String = parentTag.Substring(0, n)

                Dim k As Integer = nodeTag.IndexOf("|")
                selectedNodeId = nodeTag.Substring(0, k)

                ' A movie already in the target set is refused before any write.
                If parentSetId = targetSetId Then
                    MsgBox("Really@ No Way!")
                    SQLconnect.Close()
                    ResumeDrawing(Me)
                    Exit Sub
                End If

                ' A single-row update with no transaction. The sets table is refilled even though
                ' no set row changed.
                Dim cmd2 As New SQLiteCommand("UPDATE movie SET idSet = @idSet " & _
                                        "WHERE idMovie = @idMovie", SQLconnect)
                cmd2.Parameters.AddWithValue("@idSet", targetSetId)
                cmd2.Parameters.AddWithValue("@idMovie", selectedNodeId)
                cmd2.ExecuteNonQuery()

                MysqlDtMovies.Rows.Clear()
                MysqlDtSets.Rows.Clear()
                SQLiteAdapterMovie.Fill(MysqlDtMovies)
                SQLiteAdapterSets.Fill(MysqlDtSets)
                getAutocomplete_Sets()

                TreeView1.Nodes.Clear()
                fillTreeView_Frodo_Sets()

            End If

        End If


        SQLconnect.Close()

        ResumeDrawing(Me)
    End Sub



    ''' <summary>
    ''' MySQL counterpart of the SQLite set handler, using ?-prefixed parameters, MysqlConn, the
    ''' shared command and trans, and MySqlDataAdapter refills. It neither opens nor closes the
    ''' connection, so MysqlConn must already be open for BeginTransaction.
    ''' </summary>
    Private Sub MenuClickhandlerSet(sender As Object, e As EventArgs)

        SuspendDrawing(Me)

        Dim targetSetId As String = sender.tag.ToString()
        Dim targetSetName As String = sender.text.ToString()

        If Me.TreeView1.SelectedNode IsNot Nothing Then

            Dim nodeTag As String = TreeView1.SelectedNode.Tag

            If nodeTag.Contains("|SET") Then

                If TreeView1.SelectedNode.Nodes.Count = 0 Then
                    MsgBox("Nothing to move")
                    ResumeDrawing(Me)
                    Exit Sub
                End If

                Dim k As Integer = nodeTag.IndexOf("|")
                selectedNodeId = nodeTag.Substring(0, k)

                If selectedNodeId = targetSetId Then
                    MsgBox("Really? No Way!")
                    ResumeDrawing(Me)
                    Exit Sub
                End If

                '// CREATE LIST OF REQUIRED RECORD (MOVIES IN SET)

                Dim films = From row1 As DataRow In MysqlDtMovies.Rows
                            Select idSet = row1.Item("idSet"), idMovie = row1.Item("idMovie")

                Dim sets = From row As DataRow In MysqlDtSets.Rows
                           Select idSet = row.Item("idSet"), strSet = row.Item("strSet")

                Dim query = From set1 In sets
                            Join film In films
                            On set1.idSet Equals film.idSet
                            Where film.idSet = selectedNodeId
                            Select film.idMovie

                '// UPDATE FOR NEW SET SOURCE COLUMN

                trans = MysqlConn.BeginTransaction

                command.Transaction = trans
                command.CommandText = "UPDATE movie SET idSet = ?idSet " & _
                                        "WHERE idMovie = ?idMovie"
                command.Connection = MysqlConn

                ' As in the SQLite version, parameters are cleared each pass because AddWithValue
                ' would otherwise accumulate duplicates.
                For Each item In query
                    command.Parameters _
                        .AddWithValue("?idSet", targetSetId)
                    command.Parameters _
                        .AddWithValue("?idMovie", item)
                    command.ExecuteNonQuery()
                    command.Parameters.Clear()
                Next

                trans.Commit()
                trans.Dispose()

                ' // DELETE THE RECORD

                Dim cmd1 As New MySqlCommand("DELETE FROM sets WHERE idSet = ?idSet", MysqlConn)
                ' The source set row is deleted after the commit, as in the SQLite version.
                cmd1.Parameters.AddWithValue("?idSet", selectedNodeId)
                cmd1.ExecuteNonQuery()


                MysqlDtMovies.Rows.Clear()
                MysqlDtSets.Rows.Clear()
                MySqlDataAdapterMovie.Fill(MysqlDtMovies)
                MySqlDataAdapterSets.Fill(MysqlDtSets)
                getAutocomplete_Sets()
                getSetsToRightClick()

                TreeView1.Nodes.Clear()
                fillTreeView_Frodo_Sets()

            End If


            If nodeTag.Contains("|ITEMS") Then


                Dim parentTag As String = TreeView1.SelectedNode.Parent.Tag
                Dim n = parentTag.IndexOf("|")
                Dim parentSetId As String = parentTag.Substring(0, n)

                Dim k As Integer = nodeTag.IndexOf("|")
                selectedNodeId = nodeTag.Substring(0, k)


                If parentSetId = targetSetId Then
                    MsgBox("Really? No Way!")
                    ResumeDrawing(Me)
                    Exit Sub
                End If

                Dim cmd2 As New MySqlCommand("UPDATE movie SET idSet = ?idSet " & _
                                        "WHERE idMovie = ?idMovie", MysqlConn)
                cmd2.Parameters.AddWithValue("?idSet", targetSetId)
                cmd2.Parameters.AddWithValue("?idMovie", selectedNodeId)
                cmd2.ExecuteNonQuery()

                ' Only the movies table is refilled here because no set row is deleted in this
                ' branch.
                MysqlDtMovies.Rows.Clear()
                MySqlDataAdapterMovie.Fill(MysqlDtMovies)

                getAutocomplete_Sets()

                TreeView1.Nodes.Clear()
                fillTreeView_Frodo_Sets()

            End If


        End If

        ResumeDrawing(Me)

    End Sub


    ''' <summary>
    ''' Moves movies between genres and rebuilds each affected movie's c14 text from the names of
    ''' all its genres, joined with " / ". A genre node ("|SET") hands all its links to the target
    ''' genre. A movie node ("|ITEMS") moves its one link from the parent genre to the target.
    ''' </summary>
    Private Sub MenuClickhandler_SQLite(sender As Object, e As EventArgs)

        SuspendDrawing(Me)

        Dim targetGenreId As String = sender.tag.ToString()
        Dim targetGenreName As String = sender.text.ToString()
        Dim cmd As New SQLiteCommand

        ' Closing before Open avoids the exception that opening an already open connection raises.
        If SQLconnect.State <> ConnectionState.Closed Then
            SQLconnect.Close()
        End If

        SQLconnect.Open()

        If Me.TreeView1.SelectedNode IsNot Nothing Then

            Dim nodeTag As String = TreeView1.SelectedNode.Tag
            Dim nodeText As String = TreeView1.SelectedNode.Text
            ' Collects every movie touched by a genre merge so its c14 can be rebuilt once the
            ' link table is refilled.
            Dim movedMovieIds As New ArrayList

            ' A genre merged into itself keeps its links: there is nothing to move.
            If nodeTag.Contains("|SET") AndAlso nodeTag.Substring(0, nodeTag.IndexOf("|")) <> targetGenreId Then
                Dim k As Integer = nodeTag.IndexOf("|")
                selectedNodeId = nodeTag.Substring(0, k)

                ' Link table rows hold idGenre in column 0 and idMovie in column 1.
                Dim sourceLinks = From row As DataRow In MysqlDtGenreslinkmovie.Rows
                             Where row.Item(0) = selectedNodeId
                             Select idGenre = row.Item(0), idMovie = row.Item(1)

                Dim trans As SQLiteTransaction
                trans = SQLconnect.BeginTransaction

                ' Removes every link of the source genre before they are re-inserted under the
                ' destination, in the same transaction as the inserts.
                Dim cmd3 As New SQLiteCommand("DELETE FROM genrelinkmovie WHERE idGenre = @idGenre", SQLconnect, trans)
                cmd3.Parameters.AddWithValue("@idGenre", selectedNodeId)
                cmd3.ExecuteNonQuery()

                Dim cmd2 As New SQLiteCommand
                cmd2.Transaction = trans
                cmd2.CommandText = "INSERT INTO genrelinkmovie (idGenre,idMovie) VALUES (@idGenre,@idMovie)"
                cmd2.Connection = SQLconnect

                ' The sourceLinks query is deferred and reads the in-memory link table, which still
                ' holds the source genre's rows removed by the DELETE above until the refill
                ' below; enumerating it after that refill would find nothing to move.
                For Each item In sourceLinks
                    ' A movie already linked to the destination genre gets no duplicate link, but
                    ' its c14 is rebuilt too.
                    Dim existing = (From row As DataRow In MysqlDtGenreslinkmovie.Rows
                                    Where row.Item(0) = targetGenreId AndAlso row.Item(1) = item.idMovie).Count
                    ' Recorded whether or not a link is inserted, so every movie that lost the
                    ' source genre gets new text.
                    movedMovieIds.Add(item.idMovie)
                    If existing = 0 Then
                        cmd2.Parameters _
                           .AddWithValue("@idGenre", targetGenreId)
                        cmd2.Parameters _
                           .AddWithValue("@idMovie", item.idMovie)
                        cmd2.ExecuteNonQuery()
                        cmd2.Parameters.Clear()
                    End If

                Next

                trans.Commit()
                trans.Dispose()

                ' Refilled between the two transactions so the c14 rebuild sees the new links,
                ' with the source genre gone and the destination added. Without this, a moved
                ' movie's text would still name the source genre.
                MysqlDtGenres.Rows.Clear()
                MysqlDtGenreslinkmovie.Rows.Clear()

                SQLiteAdapterGenre.Fill(MysqlDtGenres)
                SQLiteAdapterGenreLinkMovie.Fill(MysqlDtGenreslinkmovie)

                Dim trans1 As SQLiteTransaction
                trans1 = SQLconnect.BeginTransaction

                cmd2.Transaction = trans1
                cmd2.CommandText = "UPDATE movie SET c14 = @c14 WHERE idMovie = @idMovie"
                cmd2.Connection = SQLconnect

                ' Example: a movie linked to genres 3 and 7, whose column 1 names are "Action" and
                ' "Drama", gets c14 "Action / Drama", in link table row order. A movie with no
                ' remaining links gets an empty string.
                For Each item In movedMovieIds

                    Dim linkedGenreIds = From row1 As DataRow In MysqlDtGenreslinkmovie.Rows
                               Where row1.Item(1) = CStr(item)
                               Select row1.Item(0)

                    Dim allGenres = From row2 As DataRow In MysqlDtGenres.Rows
                                Select id = row2.Item(0),
                                        Genre = row2.Item(1)

                    Dim genreNames = From l1 In linkedGenreIds
                                Join l2 In allGenres
                                On l1 Equals l2.id
                                Select l2.Genre

                    Dim genreText As String

                    genreText = String.Join(" / ", genreNames)

                    cmd2.Parameters.AddWithValue("@c14", genreText)
                    cmd2.Parameters.AddWithValue("@idMovie", item)
                    cmd2.ExecuteNonQuery()
                    cmd2.Parameters.Clear()

                Next

                trans1.Commit()
                trans1.Dispose()

            End If

            ' The parent node's Tag gives the genre this movie's link leaves.
            If nodeTag.Contains("|ITEMS") Then


                Dim parentTag As String = TreeView1.SelectedNode.Parent.Tag
                Dim n = parentTag.IndexOf("|")
                Dim parentGenreId As String = parentTag.Substring(0, n)

                Dim k As Integer = nodeTag.IndexOf("|")
                selectedNodeId = nodeTag.Substring(0, k)

                ' This also catches a target equal to the parent genre, because that link already
                ' exists in the in-memory table, so the movie keeps its link untouched.
                Dim existingLinks = From row As DataRow In MysqlDtGenreslinkmovie.Rows
                             Where row.Item(0) = targetGenreId AndAlso row.Item(1) = selectedNodeId

                If existingLinks.Count = 1 Then
                    MsgBox("This genre for movie " & " """ & nodeText & """" & " already exist")
                    SQLconnect.Close()
                    ResumeDrawing(Me)
                    Exit Sub
                End If


                ' The delete and insert run as separate statements, each committed on its own,
                ' with no transaction.
                Dim cmd2 As New SQLiteCommand("DELETE FROM genrelinkmovie WHERE idGenre = @idGenre AND idMovie = @idMovie", SQLconnect)
                cmd2.Parameters.AddWithValue("@idGenre", parentGenreId)
                cmd2.Parameters.AddWithValue("@idMovie", selectedNodeId)
                cmd2.ExecuteNonQuery()

                Dim cmd1 As New SQLiteCommand("INSERT INTO genrelinkmovie (idGenre,idMovie) VALUES (@idGenre,@idMovie)", SQLconnect)
                cmd1.Parameters.AddWithValue("@idGenre", targetGenreId)
                cmd1.Parameters.AddWithValue("@idMovie", selectedNodeId)
                cmd1.ExecuteNonQuery()

                ' Row update for c14 column

                MysqlDtGenres.Rows.Clear()
                MysqlDtGenreslinkmovie.Rows.Clear()

                ' Refilled before the text is built so the lookup below includes the new link and
                ' excludes the old one.
                SQLiteAdapterGenre.Fill(MysqlDtGenres)
                SQLiteAdapterGenreLinkMovie.Fill(MysqlDtGenreslinkmovie)

                ' Same rebuild as in the merge branch, applied to the single moved movie.
                Dim linkedGenreIds = From row1 As DataRow In MysqlDtGenreslinkmovie.Rows
                           Where row1.Item(1) = selectedNodeId
                           Select row1.Item(0)

                Dim allGenres = From row2 As DataRow In MysqlDtGenres.Rows
                            Select id = row2.Item(0),
                                    Genre = row2.Item(1)

                Dim genreNames = From l1 In linkedGenreIds
                            Join l2 In allGenres
                            On l1 Equals l2.id
                            Select l2.Genre

                Dim genreText As String

                genreText = String.Join(" / ", genreNames)

                Dim cmd3 As New SQLiteCommand("UPDATE movie SET c14 = @c14 WHERE idMovie = @idMovie", SQLconnect)
                cmd3.Parameters.AddWithValue("@c14", genreText)
                cmd3.Parameters.AddWithValue("@idMovie", selectedNodeId)
                cmd3.ExecuteNonQuery()

            End If

            ' This refresh runs for any selected node, including a genre node merged into itself
            ' where nothing was written. It reloads movies so the new c14 values show before the
            ' genre tree is rebuilt.
            MysqlDtMovies.Rows.Clear()
            SQLiteAdapterMovie.Fill(MysqlDtMovies)
            getAutocomplete_Genres()

            TreeView1.Nodes.Clear()
            fillTreeView_Frodo_Genres()

        End If

        ' Closes the connection opened at the start. The "already exist" exit closes it itself
        ' before returning.
        SQLconnect.Close()

        ResumeDrawing(Me)

    End Sub


End Class
