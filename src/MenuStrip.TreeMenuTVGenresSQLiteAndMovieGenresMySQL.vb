' Handles clicks on genre context-menu items that move TV shows (in SQLite) or movies (in MySQL)
' from one genre to another in the tree view. Each menu item holds the target genre id in its Tag.
' The selected node's tag decides the action: "|SET" merges a whole genre into the target, and
' "|ITEMS" moves one title out of its parent genre. Both handlers change the link table with SQL,
' refill the cached DataTables from the database, and rebuild each affected title's genre text
' from that fresh cache. They then refill the title table and rebuild autocomplete and the tree.
Imports MySql.Data.Types
Imports MySql.Data.MySqlClient
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Data.Common
Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form


    'for genre tv shows
    Private Sub MenuClickhandler_SQLite_TV(sender As Object, e As EventArgs)
        ' Drawing stays suspended until the tree has been rebuilt, and each Return below first
        ' calls ResumeDrawing so the form is never left frozen.
        SuspendDrawing(Me)


        ' The clicked menu item's Tag is the target genre id, compared as a string with the cached
        ' idGenre values.
        Dim targetGenreId As String = sender.tag.ToString

        Dim SQLcommanddelete As SQLiteCommand
        Dim SQLtransact As SQLiteTransaction

        Dim SQLcommandChangeGenre As SQLiteCommand
        Dim targetGenreName As String = sender.text.ToString
        Dim SQLcommand As New SQLiteCommand

        ' The shared SQLite connection is reopened from a known state, because the handler runs
        ' its commands and adapter fills on it and closes it again on each exit.
        If SQLconnect.State <> ConnectionState.Closed Then
            SQLconnect.Close()
        End If
        SQLconnect.Open()
        If TreeView1.SelectedNode IsNot Nothing Then
            Dim nodeTag As String = TreeView1.SelectedNode.Tag
            Dim nodeText As String
            nodeText = TreeView1.SelectedNode.Text
            ' This records every show that loses its source link, including shows already linked
            ' to the target, because each of them needs its genre text rewritten.
            Dim movedShowIds As New ArrayList
            ' Tags carry an id before the first "|", so "12|SET" gives "12". A genre merged into
            ' itself keeps its links: there is nothing to move.
            If nodeTag.Contains("|SET") AndAlso nodeTag.Substring(0, nodeTag.IndexOf("|")) <> targetGenreId Then
                Dim index = nodeTag.IndexOf("|")
                ' selectedNodeId is a shared field that is set here from the tag's id part, such
                ' as "12" from "12|SET".
                selectedNodeId = nodeTag.Substring(0, index)
                ' This query is deferred and reads the cached link table, not the database. It is
                ' only run in the loop below, after the DELETE, and still finds the source rows
                ' only because the cache has not been refilled yet. Refilling before the loop
                ' would leave nothing to move.
                Dim sourceLinks = (From row As DataRow In MysqlDtGenreslinktvshow.Rows
                            Where row("idGenre").ToString = selectedNodeId
                            Select New With {.idShow = row("idShow")})

                SQLtransact = SQLconnect.BeginTransaction()
                ' Every link to the source genre is removed at once, and the shows are re-linked
                ' one by one below, in the same transaction.
                SQLcommanddelete = New SQLiteCommand("DELETE FROM genrelinktvshow WHERE idGenre = @idGenre", SQLconnect, SQLtransact)
                SQLcommanddelete.Parameters.AddWithValue("@idGenre", selectedNodeId)
                SQLcommanddelete.ExecuteNonQuery()

                ' The shared command is bound to the open transaction; without this the INSERTs
                ' would fail against a connection that has a pending transaction.
                SQLcommand.Transaction = SQLtransact
                SQLcommand.CommandText = "INSERT INTO genrelinktvshow (idGenre,idShow) VALUES (@idGenre,@idShow)"
                SQLcommand.Connection = SQLconnect
                For Each sourceLink In sourceLinks
                    Dim showId As String = sourceLink.idShow

                    ' A show already linked to the target genre gets no duplicate link row.
                    Dim existingLinks = (From row2 As DataRow In MysqlDtGenreslinktvshow.Rows
                        Where row2("idGenre").ToString = targetGenreId AndAlso row2("idShow").ToString = showId
                        Select New With {.idShow = row2("idShow")})

                    ' The show is recorded even when it gets no new link row, since its old source
                    ' genre is gone either way.
                    movedShowIds.Add(sourceLink.idShow)
                    ' The duplicate check also reads the cache, so pairs inserted earlier in this
                    ' loop are not seen. Each show appears once per genre in the source rows, so
                    ' one insert per show is all that is needed.
                    If existingLinks.Count = 0 Then

                        SQLcommand.Parameters.AddWithValue("@idGenre", targetGenreId)
                        SQLcommand.Parameters.AddWithValue("@idShow", sourceLink.idShow)
                        SQLcommand.ExecuteNonQuery()
                        'on nettoie
                        SQLcommand.Parameters.Clear()
                    End If
                Next

                SQLtransact.Commit()
                SQLtransact.Dispose()

                ' The SQL above changed only the database, so both caches are refilled before the
                ' genre text is rebuilt from them.
                MysqlDtGenres.Rows.Clear()
                MysqlDtGenreslinktvshow.Rows.Clear()
                SQLiteAdapterGenre.Fill(MysqlDtGenres)
                SQLiteAdapterGenreLinkTVShow.Fill(MysqlDtGenreslinktvshow)

                ' A second transaction covers the text updates. The same command object is reused,
                ' and its parameters were already cleared in the insert loop.
                SQLtransact = SQLconnect.BeginTransaction()
                SQLcommand.Transaction = SQLtransact
                SQLcommand.CommandText = "UPDATE tvshow SET c08 = @c08 WHERE idShow = @idShow"
                SQLcommand.Connection = SQLconnect

                For Each movedShowId In movedShowIds
                    Dim showId = movedShowId.ToString

                    ' These are the show's links after the merge, for example genres 3 and 5.
                    Dim showLinks = (From row1 As DataRow In MysqlDtGenreslinktvshow.Rows
                                  Where row1("idShow").ToString = showId
                                  Select New With {.idGenre = row1("idgenre")})

                    Dim allGenres = (From row1 As DataRow In MysqlDtGenres.Rows
                                  Select New With {.idgenre = row1("idGenre"), .strGenre = row1("strGenre")})

                    ' The join turns the link ids into names in link-table order, so genres 3
                    ' "Drama" and 5 "Comedy" become "Drama / Comedy" in c08. A show with no links
                    ' gets an empty string.
                    Dim genreNames = (From showLink In showLinks
                         Join genreRow In allGenres On
                         showLink.idGenre Equals genreRow.idgenre
                         Select genreRow.strGenre)

                    Dim genreText As String
                    genreText = String.Join(" / ", genreNames)

                    SQLcommand.Parameters.AddWithValue("@c08", genreText)
                    SQLcommand.Parameters.AddWithValue("@idShow", showId)

                    SQLcommand.ExecuteNonQuery()

                    'on nettoie
                    SQLcommand.Parameters.Clear()
                Next
                SQLtransact.Commit()
                SQLtransact.Dispose()

            End If


            ' An "|ITEMS" node is a single show placed under a genre node, so the parent's tag
            ' gives the genre it is moved out of.
            If nodeTag.Contains("|ITEMS") Then
                Dim parentTag As String = TreeView1.SelectedNode.Parent.Tag

                Dim parentIndex = parentTag.IndexOf("|")
                Dim parentGenreId = parentTag.Substring(0, parentIndex)

                Dim index = nodeTag.IndexOf("|")
                selectedNodeId = nodeTag.Substring(0, index)

                ' This checks in the cache whether the show is already linked to the target genre
                ' before anything is deleted.
                Dim existingLinks = (From row As DataRow In MysqlDtGenreslinktvshow.Rows
                            Where row("idShow").ToString = selectedNodeId AndAlso row("idGenre").ToString = targetGenreId
                            Select New With {.idShow = row("idShow")})

                ' The move is refused when one such row exists. The connection is closed and
                ' drawing is resumed here, because this exit skips the shared cleanup at the end.
                If existingLinks.Count = 1 Then
                    MsgBox("This genre for TV Series  """ & nodeText & """ already exist")
                    SQLconnect.Close()
                    ResumeDrawing(Me)
                    Return
                End If

                ' The delete and the insert run without a transaction, each committing on its own.
                SQLcommanddelete = New SQLiteCommand("DELETE FROM genrelinktvshow WHERE idGenre = @idGenre AND idShow = @idShow", SQLconnect)
                SQLcommanddelete.Parameters.AddWithValue("@idGenre", parentGenreId)
                SQLcommanddelete.Parameters.AddWithValue("@idShow", selectedNodeId)
                SQLcommanddelete.ExecuteNonQuery()

                SQLcommandChangeGenre = New SQLiteCommand("INSERT INTO genrelinktvshow (idGenre,idShow) VALUES (@idGenre,@idShow)", SQLconnect)
                SQLcommandChangeGenre.Parameters.AddWithValue("@idGenre", targetGenreId)
                SQLcommandChangeGenre.Parameters.AddWithValue("@idShow", selectedNodeId)
                SQLcommandChangeGenre.ExecuteNonQuery()

                ' The caches are refilled so that the genre text below reflects the swapped link.
                MysqlDtGenres.Rows.Clear()
                MysqlDtGenreslinktvshow.Rows.Clear()
                SQLiteAdapterGenre.Fill(MysqlDtGenres)
                SQLiteAdapterGenreLinkTVShow.Fill(MysqlDtGenreslinktvshow)

                Dim showLinks = (From row1 As DataRow In MysqlDtGenreslinktvshow.Rows
                              Where row1("idshow").ToString = selectedNodeId
                              Select New With {.idGenre = row1("idgenre")})

                Dim allGenres = (From row1 As DataRow In MysqlDtGenres.Rows
                              Select New With {.idgenre = row1("idGenre"), .strGenre = row1("strGenre")})

                Dim genreNames = (From showLink In showLinks
                     Join genreRow In allGenres On
                     showLink.idGenre Equals genreRow.idgenre
                     Select genreRow.strGenre)

                Dim genreText As String
                genreText = String.Join(" / ", genreNames)

                ' A fresh command is used here, so the transaction-bound command from the merge
                ' path is not reused.
                SQLcommand = New SQLiteCommand("UPDATE tvshow SET c08 = @c08 WHERE idShow = @idShow", SQLconnect)
                SQLcommand.Parameters.AddWithValue("@c08", genreText)
                SQLcommand.Parameters.AddWithValue("@idShow", selectedNodeId)
                SQLcommand.ExecuteNonQuery()
            End If

            ' The show table, autocomplete and tree are rebuilt after either action, because genre
            ' text and genre membership may both have changed.
            MysqlDtTVShow.Rows.Clear()
            SQLiteAdapterTVShow.Fill(MysqlDtTVShow)
            getAutocomplete_Genres_TV()
            TreeView1.Nodes.Clear()
            fillTreeView_Frodo_Genres_TV()
        End If


        ' Closing here pairs with the open at the start; the only other close is on the
        ' duplicate-link return.
        SQLconnect.Close()

        ResumeDrawing(Me)
        Return
    End Sub

    'context menu handler pour genre movie
    Private Sub MenuClickhandler(sender As Object, e As EventArgs)
        ' This movie handler follows the same steps as the TV handler, but it works on the MySQL
        ' connection, the shared trans and command fields, and "?"-prefixed parameters. It never
        ' opens or closes MysqlConn, so that connection must already be open.
        SuspendDrawing(Me)
        Dim targetGenreId As String = sender.tag.ToString

        Dim targetGenreName As String = sender.text.ToString
        If TreeView1.SelectedNode IsNot Nothing Then

            Dim nodeTag As String = TreeView1.SelectedNode.Tag
            Dim nodeText As String
            nodeText = TreeView1.SelectedNode.Text
            Dim movedMovieIds As New ArrayList
            ' A genre merged into itself keeps its links: there is nothing to move.
            If nodeTag.Contains("|SET") AndAlso nodeTag.Substring(0, nodeTag.IndexOf("|")) <> targetGenreId Then
                Dim index = nodeTag.IndexOf("|")
                selectedNodeId = nodeTag.Substring(0, index)
                ' As in the TV path, this deferred query runs against the cached link table after
                ' the DELETE, and it works only because the cache still holds the pre-delete rows.
                Dim sourceLinks = (From row As DataRow In MysqlDtGenreslinkmovie.Rows
                            Where row("idGenre").ToString = selectedNodeId
                            Select New With {.idMovie = row("idMovie")})

                trans = MysqlConn.BeginTransaction()
                ' All links of the source genre are deleted, and the movies are re-linked to the
                ' target below, all inside one transaction.
                Dim deleteLinksCommand As New MySqlCommand("DELETE FROM genrelinkmovie WHERE idGenre = ?idGenre", MysqlConn, trans)
                deleteLinksCommand.Parameters.AddWithValue("?idGenre", selectedNodeId)
                deleteLinksCommand.ExecuteNonQuery()

                ' The shared command field is pointed at the new transaction and the INSERT text.
                ' The same object is later switched to the UPDATE of c14.
                command.Transaction = trans
                command.CommandText = "INSERT INTO genrelinkmovie (idGenre,idMovie) VALUES (?idGenre,?idMovie)"
                command.Connection = MysqlConn
                For Each sourceLink In sourceLinks
                    Dim movieId As String = sourceLink.idMovie

                    Dim existingLinks = (From row As DataRow In MysqlDtGenreslinkmovie.Rows
                        Where row("idGenre").ToString = targetGenreId AndAlso row("idMovie").ToString = movieId
                        Select New With {.idMovie = row("idMovie")})


                    ' Movies already linked to the target are recorded too, because removing the
                    ' source link changes their genre text.
                    movedMovieIds.Add(sourceLink.idMovie)
                    If existingLinks.Count = 0 Then

                        command.Parameters.AddWithValue("?idGenre", targetGenreId)
                        command.Parameters.AddWithValue("?idMovie", sourceLink.idMovie)
                        command.ExecuteNonQuery()
                        'on nettoie
                        command.Parameters.Clear()
                    End If
                Next
                ' The link changes are committed before the caches are refilled, so the fills read
                ' the merged state.
                trans.Commit()
                trans.Dispose()

                MysqlDtGenres.Rows.Clear()
                MysqlDtGenreslinkmovie.Rows.Clear()
                MySqlDataAdapterGenre.Fill(MysqlDtGenres)
                MySqlDataAdapterGenreLinkMovie.Fill(MysqlDtGenreslinkmovie)

                ' A second transaction wraps the c14 updates for every moved movie.
                trans = MysqlConn.BeginTransaction()
                command.Transaction = trans
                command.CommandText = "UPDATE movie SET c14 = ?c14 WHERE idMovie = ?idMovie"
                command.Connection = MysqlConn
                For Each movedMovieId In movedMovieIds
                    Dim movieId = movedMovieId.ToString

                    Dim movieLinks = (From row As DataRow In MysqlDtGenreslinkmovie.Rows
                                  Where row("idMovie").ToString = movieId
                                  Select New With {.idGenre = row("idgenre")})

                    Dim allGenres = (From row As DataRow In MysqlDtGenres.Rows
                                  Select New With {.idgenre = row("idGenre"), .strGenre = row("strGenre")})

                    ' Genre names are joined with " / " in link-table order, so a movie linked to
                    ' "Action" and "Drama" gets "Action / Drama" in c14.
                    Dim genreNames = (From movieLink In movieLinks
                                    Join genreRow In allGenres On
                         movieLink.idGenre Equals genreRow.idgenre
                         Select genreRow.strGenre)

                    Dim genreText As String
                    genreText = String.Join(" / ", genreNames)

                    command.Parameters.AddWithValue("?c14", genreText)
                    command.Parameters.AddWithValue("?idMovie", movieId)
                    command.ExecuteNonQuery()

                    'on nettoie
                    command.Parameters.Clear()
                Next
                trans.Commit()
                trans.Dispose()
            End If

            If nodeTag.Contains("|ITEMS") Then
                ' The parent node's tag supplies the genre id the movie is removed from, for
                ' example "4" from "4|SET".
                Dim parentTag As String = TreeView1.SelectedNode.Parent.Tag

                Dim parentIndex = parentTag.IndexOf("|")
                Dim parentGenreId = parentTag.Substring(0, parentIndex)
                Dim index = nodeTag.IndexOf("|")
                selectedNodeId = nodeTag.Substring(0, index)


                Dim existingLinks = (From row As DataRow In MysqlDtGenreslinkmovie.Rows
                              Where row("idMovie").ToString = selectedNodeId AndAlso row("idGenre").ToString = targetGenreId
                              Select New With {.idMovie = row("idMovie")})
                ' When the movie already has the target genre, nothing changes. This return leaves
                ' the connection open, as the rest of this handler does.
                If existingLinks.Count = 1 Then
                    MsgBox("This genre for movie  """ & nodeText & """ already exist")
                    ResumeDrawing(Me)
                    Return
                Else
                    Dim deleteLinkCommand As New MySqlCommand("DELETE FROM genrelinkmovie WHERE idGenre = ?idGenre AND idMovie = ?idMovie", MysqlConn)
                    deleteLinkCommand.Parameters.AddWithValue("?idGenre", parentGenreId)
                    deleteLinkCommand.Parameters.AddWithValue("?idMovie", selectedNodeId)
                    deleteLinkCommand.ExecuteNonQuery()

                    Dim insertLinkCommand As New MySqlCommand("INSERT INTO genrelinkmovie (idGenre,idMovie) VALUES (?idGenre,?idMovie)", MysqlConn)
                    insertLinkCommand.Parameters.AddWithValue("?idGenre", targetGenreId)
                    insertLinkCommand.Parameters.AddWithValue("?idMovie", selectedNodeId)
                    insertLinkCommand.ExecuteNonQuery()

                    ' The refill is needed because the caches still hold the old link, and the c14
                    ' text would otherwise be built from stale data.
                    MysqlDtGenres.Rows.Clear()
                    MysqlDtGenreslinkmovie.Rows.Clear()
                    MySqlDataAdapterGenre.Fill(MysqlDtGenres)
                    MySqlDataAdapterGenreLinkMovie.Fill(MysqlDtGenreslinkmovie)

                    Dim movieLinks = (From row As DataRow In MysqlDtGenreslinkmovie.Rows
                              Where row("idMovie").ToString = selectedNodeId
                              Select New With {.idGenre = row("idgenre")})

                    Dim allGenres = (From row As DataRow In MysqlDtGenres.Rows
                                  Select New With {.idgenre = row("idGenre"), .strGenre = row("strGenre")})

                    Dim genreNames = (From movieLink In movieLinks
                                    Join genreRow In allGenres On
                         movieLink.idGenre Equals genreRow.idgenre
                         Select genreRow.strGenre)

                    Dim genreText As String
                    genreText = String.Join(" / ", genreNames)

                    ' Only the moved movie's c14 is rewritten, since no other movie's links
                    ' changed on this path.
                    Dim updateC14Command As New MySqlCommand("UPDATE movie SET c14 = ?c14 WHERE idMovie = ?idMovie", MysqlConn)
                    updateC14Command.Parameters.AddWithValue("?c14", genreText)
                    updateC14Command.Parameters.AddWithValue("?idMovie", selectedNodeId)
                    updateC14Command.ExecuteNonQuery()
                End If
            End If
            ' Reloading movies, autocomplete and the tree runs whenever a node is selected, even
            ' when neither tag marker matched.
            MysqlDtMovies.Rows.Clear()
            MySqlDataAdapterMovie.Fill(MysqlDtMovies)
            getAutocomplete_Genres()
            TreeView1.Nodes.Clear()
            fillTreeView_Frodo_Genres()
        End If


        ' Drawing is resumed on the normal exit; the early return above resumes it on its own.
        ResumeDrawing(Me)
        Return
    End Sub
End Class
