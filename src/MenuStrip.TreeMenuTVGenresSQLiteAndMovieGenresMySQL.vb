Imports MySql.Data.Types
Imports MySql.Data.MySqlClient
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Data.Common
Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form


    'declare sqlite

    'for genre tv shows
    Private Sub MenuClickhandler_SQLite_TV(sender As Object, e As EventArgs)
        ' Handles a genre menu item for TV shows. The sender's Tag holds the target genre id. A
        ' selected genre node ("id|SET") is merged into that genre, and a selected show node
        ' ("id|ITEMS") is moved to it from its parent genre.
        SuspendDrawing(Me)


        Dim idgenrerecup As String = sender.tag.ToString

        Dim SQLcommanddelete As SQLiteCommand
        Dim SQLtransact As SQLiteTransaction

        Dim SQLcommandChangeGenre As SQLiteCommand
        Dim SQLtransactUPDATE As SQLiteTransaction
        Dim LEVEL As String = sender.text.ToString
        Dim SQLcommand As New SQLiteCommand

        ' The connection is closed and reopened so this handler always starts with it open,
        ' whatever state an earlier call left it in.
        If SQLconnect.State <> ConnectionState.Closed Then
            SQLconnect.Close()
        End If
        SQLconnect.Open()
        If TreeView1.SelectedNode IsNot Nothing Then
            Dim mystring As String = TreeView1.SelectedNode.Tag
            Dim myGenrename As String
            myGenrename = TreeView1.SelectedNode.Text
            Dim Myarray As New ArrayList
            ' Tags carry an id before the first "|", so "12|SET" gives "12". A genre merged into
            ' itself keeps its links: there is nothing to move.
            If mystring.Contains("|SET") AndAlso mystring.Substring(0, mystring.IndexOf("|")) <> idgenrerecup Then
                Dim index = mystring.IndexOf("|")
                selectedNodeId = mystring.Substring(0, index)
                ' This query is deferred. It runs in the loop below, after the DELETE, but over
                ' the in-memory table, which still holds the old links until it is refilled.
                Dim myrow = (From row As DataRow In MysqlDtGenreslinktvshow.Rows
                            Where row("idGenre").ToString = selectedNodeId
                            Select New With {.idShow = row("idShow")})

                SQLtransact = SQLconnect.BeginTransaction()
                ' Every link to the source genre is removed at once, and the shows are re-linked
                ' one by one below, in the same transaction.
                SQLcommanddelete = New SQLiteCommand("DELETE FROM genrelinktvshow WHERE idGenre = @idGenre", SQLconnect, SQLtransact)
                SQLcommanddelete.Parameters.AddWithValue("@idGenre", selectedNodeId)
                SQLcommanddelete.ExecuteNonQuery()

                SQLcommand.Transaction = SQLtransact
                SQLcommand.CommandText = "INSERT INTO genrelinktvshow (idGenre,idShow) VALUES (@idGenre,@idShow)"
                SQLcommand.Connection = SQLconnect
                For Each row1 In myrow
                    Dim mynumberShow As String = row1.idShow

                    ' A show already linked to the target genre gets no duplicate link row.
                    Dim mynewloopshow = (From row2 As DataRow In MysqlDtGenreslinktvshow.Rows
                        Where row2("idGenre").ToString = idgenrerecup AndAlso row2("idShow").ToString = mynumberShow
                        Select New With {.idShow = row2("idShow")})

                    Myarray.Add(row1.idShow)
                    If mynewloopshow.Count = 0 Then

                        ' AddWithValue appends rather than replaces, so the parameters are cleared
                        ' after each row and the same names can be added again.
                        SQLcommand.Parameters.AddWithValue("@idGenre", idgenrerecup)
                        SQLcommand.Parameters.AddWithValue("@idShow", row1.idShow)
                        SQLcommand.ExecuteNonQuery()
                        'on nettoie
                        SQLcommand.Parameters.Clear()
                    End If
                Next

                SQLtransact.Commit()
                SQLtransact.Dispose()

                ' The tables are refilled before the text is rebuilt so the join below sees the
                ' links as they now stand in the database.
                MysqlDtGenres.Rows.Clear()
                MysqlDtGenreslinktvshow.Rows.Clear()
                myAdapter10.Fill(MysqlDtGenres)
                myAdapter15.Fill(MysqlDtGenreslinktvshow)

                ' A second transaction holds all the c08 updates, so they commit together.
                SQLtransact = SQLconnect.BeginTransaction()
                SQLcommand.Transaction = SQLtransact
                SQLcommand.CommandText = "UPDATE tvshow SET c08 = @c08 WHERE idShow = @idShow"
                SQLcommand.Connection = SQLconnect

                For Each row In Myarray
                    Dim mynumbershow = row.ToString

                    Dim myrow2 = (From row1 As DataRow In MysqlDtGenreslinktvshow.Rows
                                  Where row1("idShow").ToString = mynumbershow
                                  Select New With {.idGenre = row1("idgenre")})

                    Dim myrow3 = (From row1 As DataRow In MysqlDtGenres.Rows
                                  Select New With {.idgenre = row1("idGenre"), .strGenre = row1("strGenre")})

                    ' The show's links are joined to genre names, and the text is those names
                    ' joined with " / ". For example, genres Drama and Crime give "Drama / Crime".
                    ' A show with no link gets an empty string.
                    Dim mynewrow = (From myrow11 In myrow2
                         Join myrow12 In myrow3 On
                         myrow11.idGenre Equals myrow12.idgenre
                         Select myrow12.strGenre)

                    Dim resultstrg As String
                    resultstrg = String.Join(" / ", mynewrow)

                    SQLcommand.Parameters.AddWithValue("@c08", resultstrg)
                    SQLcommand.Parameters.AddWithValue("@idShow", mynumbershow)

                    SQLcommand.ExecuteNonQuery()

                    'on nettoie
                    SQLcommand.Parameters.Clear()
                Next
                SQLtransact.Commit()
                SQLtransact.Dispose()

            End If


            If mystring.Contains("|ITEMS") Then
                ' The parent node is the genre the show is listed under, and its tag gives the
                ' genre the link is removed from.
                Dim parentnode As String = TreeView1.SelectedNode.Parent.Text
                Dim mystringlevel As String = TreeView1.SelectedNode.Parent.Tag

                Dim indexlevel = mystringlevel.IndexOf("|")
                Dim levelvalue = mystringlevel.Substring(0, indexlevel)

                Dim index = mystring.IndexOf("|")
                selectedNodeId = mystring.Substring(0, index)

                Dim myrow = (From row As DataRow In MysqlDtGenreslinktvshow.Rows
                            Where row("idShow").ToString = selectedNodeId AndAlso row("idGenre").ToString = idgenrerecup
                            Select New With {.idShow = row("idShow")})

                ' If the show already has the target genre, nothing is changed and the handler
                ' stops here.
                If myrow.Count = 1 Then
                    MsgBox("This genre for TV Series  """ & myGenrename & """ already exist")
                    SQLconnect.Close()
                    ResumeDrawing(Me)
                    Return
                End If

                ' The old link is deleted before the new one is inserted, so the show ends with
                ' the target genre in place of its parent genre.
                SQLcommanddelete = New SQLiteCommand("DELETE FROM genrelinktvshow WHERE idGenre = @idGenre AND idShow = @idShow", SQLconnect)
                SQLcommanddelete.Parameters.AddWithValue("@idGenre", levelvalue)
                SQLcommanddelete.Parameters.AddWithValue("@idShow", selectedNodeId)
                SQLcommanddelete.ExecuteNonQuery()

                SQLcommandChangeGenre = New SQLiteCommand("INSERT INTO genrelinktvshow (idGenre,idShow) VALUES (@idGenre,@idShow)", SQLconnect)
                SQLcommandChangeGenre.Parameters.AddWithValue("@idGenre", idgenrerecup)
                SQLcommandChangeGenre.Parameters.AddWithValue("@idShow", selectedNodeId)
                SQLcommandChangeGenre.ExecuteNonQuery()

                ' The tables are refilled so the rebuilt c08 reflects the moved link.
                MysqlDtGenres.Rows.Clear()
                MysqlDtGenreslinktvshow.Rows.Clear()
                myAdapter10.Fill(MysqlDtGenres)
                myAdapter15.Fill(MysqlDtGenreslinktvshow)

                Dim myrow2 = (From row1 As DataRow In MysqlDtGenreslinktvshow.Rows
                              Where row1("idshow").ToString = selectedNodeId
                              Select New With {.idGenre = row1("idgenre")})

                Dim myrow3 = (From row1 As DataRow In MysqlDtGenres.Rows
                              Select New With {.idgenre = row1("idGenre"), .strGenre = row1("strGenre")})

                Dim mynewrow = (From myrow11 In myrow2
                     Join myrow12 In myrow3 On
                     myrow11.idGenre Equals myrow12.idgenre
                     Select myrow12.strGenre)

                Dim resultstrg As String
                resultstrg = String.Join(" / ", mynewrow)

                SQLcommand = New SQLiteCommand("UPDATE tvshow SET c08 = @c08 WHERE idShow = @idShow", SQLconnect)
                SQLcommand.Parameters.AddWithValue("@c08", resultstrg)
                SQLcommand.Parameters.AddWithValue("@idShow", selectedNodeId)
                SQLcommand.ExecuteNonQuery()
            End If

            ' The show table is refilled after the c08 changes, then the autocomplete and the tree
            ' are rebuilt from the refreshed tables.
            MysqlDtTVShow.Rows.Clear()
            myAdapter12.Fill(MysqlDtTVShow)
            getAutocomplete_Genres_TV()
            TreeView1.Nodes.Clear()
            fillTreeView_Frodo_Genres_TV()
        End If


        SQLconnect.Close()

        ResumeDrawing(Me)
        Return
    End Sub

    'context menu handler pour genre movie
    Private Sub MenuClickhandler(sender As Object, e As EventArgs)
        ' This does the same as the TV handler but for movies on the MySQL connection. Links live
        ' in genrelinkmovie and the genre text in movie.c14.
        SuspendDrawing(Me)
        Dim myrow As String
        Dim idgenrerecup As String = sender.tag.ToString

        Dim LEVEL As String = sender.text.ToString
        If TreeView1.SelectedNode IsNot Nothing Then

            Dim mystring As String = TreeView1.SelectedNode.Tag
            Dim myGenrename As String
            myGenrename = TreeView1.SelectedNode.Text
            Dim Myarray As New ArrayList
            ' A genre merged into itself keeps its links: there is nothing to move.
            If mystring.Contains("|SET") AndAlso mystring.Substring(0, mystring.IndexOf("|")) <> idgenrerecup Then
                Dim index = mystring.IndexOf("|")
                selectedNodeId = mystring.Substring(0, index)
                ' This is deferred like the TV version. It is evaluated after the DELETE, against
                ' the table that still holds the old links.
                Dim myrow1 = (From row As DataRow In MysqlDtGenreslinkmovie.Rows
                            Where row("idGenre").ToString = selectedNodeId
                            Select New With {.idMovie = row("idMovie")})

                trans = MysqlConn.BeginTransaction()
                ' All links of the source genre are deleted, and the movies are re-linked to the
                ' target below, all inside one transaction.
                Dim MySqlCommandtmp As New MySqlCommand("DELETE FROM genrelinkmovie WHERE idGenre = ?idGenre", MysqlConn, trans)
                MySqlCommandtmp.Parameters.AddWithValue("?idGenre", selectedNodeId)
                MySqlCommandtmp.ExecuteNonQuery()

                command.Transaction = trans
                command.CommandText = "INSERT INTO genrelinkmovie (idGenre,idMovie) VALUES (?idGenre,?idMovie)"
                command.Connection = MysqlConn
                For Each rowkeep In myrow1
                    Dim mynumbermovie As String = rowkeep.idMovie

                    ' Movies that already carry the target genre are skipped, which avoids
                    ' duplicate links.
                    Dim mynewloopmovie = (From row As DataRow In MysqlDtGenreslinkmovie.Rows
                        Where row("idGenre").ToString = idgenrerecup AndAlso row("idMovie").ToString = mynumbermovie
                        Select New With {.idMovie = row("idMovie")})


                    Myarray.Add(rowkeep.idMovie)
                    If mynewloopmovie.Count = 0 Then

                        ' MySQL Connector/NET takes "?name" parameters. They are cleared after
                        ' each row because AddWithValue adds rather than replaces.
                        command.Parameters.AddWithValue("?idGenre", idgenrerecup)
                        command.Parameters.AddWithValue("?idMovie", rowkeep.idMovie)
                        command.ExecuteNonQuery()
                        'on nettoie
                        command.Parameters.Clear()
                    End If
                Next
                trans.Commit()
                trans.Dispose()

                ' The tables are refilled so c14 is built from the links just committed.
                MysqlDtGenres.Rows.Clear()
                MysqlDtGenreslinkmovie.Rows.Clear()
                MySqlDataAdapter10.Fill(MysqlDtGenres)
                MySqlDataAdapter11.Fill(MysqlDtGenreslinkmovie)

                ' A second transaction holds all the c14 updates, so they commit together.
                trans = MysqlConn.BeginTransaction()
                command.Transaction = trans
                command.CommandText = "UPDATE movie SET c14 = ?c14 WHERE idMovie = ?idMovie"
                command.Connection = MysqlConn
                For Each rowc14 In Myarray
                    Dim mynumbermovie = rowc14.ToString

                    Dim myrow2 = (From row As DataRow In MysqlDtGenreslinkmovie.Rows
                                  Where row("idMovie").ToString = mynumbermovie
                                  Select New With {.idGenre = row("idgenre")})

                    Dim myrow3 = (From row As DataRow In MysqlDtGenres.Rows
                                  Select New With {.idgenre = row("idGenre"), .strGenre = row("strGenre")})

                    Dim mynewrow = (From myrow11 In myrow2
                                    Join myrow12 In myrow3 On
                         myrow11.idGenre Equals myrow12.idgenre
                         Select myrow12.strGenre)

                    Dim resultstrg As String
                    resultstrg = String.Join(" / ", mynewrow)

                    command.Parameters.AddWithValue("?c14", resultstrg)
                    command.Parameters.AddWithValue("?idMovie", mynumbermovie)
                    command.ExecuteNonQuery()

                    'on nettoie
                    command.Parameters.Clear()
                Next
                trans.Commit()
                trans.Dispose()
            End If

            If mystring.Contains("|ITEMS") Then
                ' The parent node's tag holds the movie's current genre, the one the link is
                ' removed from.
                Dim parentnode As String = TreeView1.SelectedNode.Parent.Text
                Dim tagparent As String = TreeView1.SelectedNode.Parent.Tag

                Dim indexped = tagparent.IndexOf("|")
                Dim idparent = tagparent.Substring(0, indexped)
                Dim index = mystring.IndexOf("|")
                selectedNodeId = mystring.Substring(0, index)


                Dim myrow9 = (From row As DataRow In MysqlDtGenreslinkmovie.Rows
                              Where row("idMovie").ToString = selectedNodeId AndAlso row("idGenre").ToString = idgenrerecup
                              Select New With {.idMovie = row("idMovie")})
                ' A movie already linked to the target genre is left unchanged and a message is
                ' shown.
                If myrow9.Count = 1 Then
                    MsgBox("This genre for movie  """ & myGenrename & """ already exist")
                    ResumeDrawing(Me)
                    Return
                Else
                    Dim MySqlCommand5a As New MySqlCommand("DELETE FROM genrelinkmovie WHERE idGenre = ?idGenre AND idMovie = ?idMovie", MysqlConn)
                    MySqlCommand5a.Parameters.AddWithValue("?idGenre", idparent)
                    MySqlCommand5a.Parameters.AddWithValue("?idMovie", selectedNodeId)
                    MySqlCommand5a.ExecuteNonQuery()

                    Dim MySqlCommand6 As New MySqlCommand("INSERT INTO genrelinkmovie (idGenre,idMovie) VALUES (?idGenre,?idMovie)", MysqlConn)
                    MySqlCommand6.Parameters.AddWithValue("?idGenre", idgenrerecup)
                    MySqlCommand6.Parameters.AddWithValue("?idMovie", selectedNodeId)
                    MySqlCommand6.ExecuteNonQuery()

                    MysqlDtGenres.Rows.Clear()
                    MysqlDtGenreslinkmovie.Rows.Clear()
                    MySqlDataAdapter10.Fill(MysqlDtGenres)
                    MySqlDataAdapter11.Fill(MysqlDtGenreslinkmovie)

                    Dim myrow2 = (From row As DataRow In MysqlDtGenreslinkmovie.Rows
                              Where row("idMovie").ToString = selectedNodeId
                              Select New With {.idGenre = row("idgenre")})

                    Dim myrow3 = (From row As DataRow In MysqlDtGenres.Rows
                                  Select New With {.idgenre = row("idGenre"), .strGenre = row("strGenre")})

                    Dim mynewrow = (From myrow11 In myrow2
                                    Join myrow12 In myrow3 On
                         myrow11.idGenre Equals myrow12.idgenre
                         Select myrow12.strGenre)

                    Dim resultstrg As String
                    resultstrg = String.Join(" / ", mynewrow)

                    ' The rebuilt text, for example "Action / Comedy", is written back to c14 for
                    ' this movie only.
                    Dim MySqlCommand10a As New MySqlCommand("UPDATE movie SET c14 = ?c14 WHERE idMovie = ?idMovie", MysqlConn)
                    MySqlCommand10a.Parameters.AddWithValue("?c14", resultstrg)
                    MySqlCommand10a.Parameters.AddWithValue("?idMovie", selectedNodeId)
                    MySqlCommand10a.ExecuteNonQuery()
                End If
            End If
            ' Movies are reloaded so the autocomplete and the rebuilt tree show the new c14 text.
            MysqlDtMovies.Rows.Clear()
            MySqlDataAdapter1.Fill(MysqlDtMovies)
            getAutocomplete_Genres()
            TreeView1.Nodes.Clear()
            fillTreeView_Frodo_Genres()
        End If


        ResumeDrawing(Me)
        Return
    End Sub
End Class
