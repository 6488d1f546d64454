' Attaches the genre typed in txtNewSet to each movie or TV show selected in ListView1 over the
' MySQL connection, and creates the genre first if no cached row has exactly that name. Each
' method scans the cached genre table first. It then either inserts the genre, reads back its id
' and links every selected title, or reuses the found id and links only titles not linked yet.
' Both then reload the genre and link caches and rewrite each newly linked title's stored genre
' text as its genre names joined with " / ". Last, they reload the title cache and rebuild the
' autocomplete list and tree view. The adapters, the reused command and the current transaction
' below are fields shared by both methods.
Imports MySql.Data.MySqlClient

Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adapters that refill the shared DataTables; Fill is called on them directly, so each one
    ''' used here must already have its select command and connection set.
    ''' </summary>
    Dim MySqlDataAdapterMovie As MySqlDataAdapter
    Dim MySqlDataAdapterGenre As MySqlDataAdapter
    Dim MySqlDataAdapterGenreLinkMovie As MySqlDataAdapter
    Dim MySqlDataAdapterTVShow As MySqlDataAdapter
    Dim MySqlDataAdapterGenreLinkTVShow As MySqlDataAdapter
    Dim MySqlDataAdapterFiles, MySqlDataAdapterPath, MySqlDataAdapterBookmark, MySqlDataAdapterEpisode, MySqlDataAdapterActors, MySqlDataAdapterActorLinkMovie As MySqlDataAdapter
    Dim MySqlDataAdapterTVShowLinkPath, MySqlDataAdapterSeasons, MySqlDataAdapterActorLinkTVShow As MySqlDataAdapter
    Dim MysqlCommandBuilder As MySqlCommandBuilder
    ''' <summary>
    ''' Reassigned for every transaction block below and disposed right after its Commit.
    ''' </summary>
    Dim trans As MySqlTransaction
    ''' <summary>
    ''' Reused for every link insert and text update; only its text, connection, transaction and
    ''' parameters are reset here, so it must already refer to a command object before either method
    ''' runs.
    ''' </summary>
    Dim command As MySqlCommand

    '''''''''''''''''''''''''''''''''''''''''' GENRE''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub SaveMySQL_Genres_Frodo()

        ' The checkBox user setting serves as the found flag for the scan below; it is reset to
        ' "NO" here and still holds the outcome after the call returns.
        My.Settings.checkBox = "NO"
        ' Cleared so an id left over from an earlier call cannot be used when the name is not
        ' found.
        myIdGenre = Nothing
        Dim IdGenre As String
        Dim movieIds As New ArrayList
        If (MysqlDtGenres.Rows.Count <> 0) Then
            ' The loop does not stop at a match, so if two cached rows share the name, the later
            ' row's id is kept.
            For i As Integer = 0 To MysqlDtGenres.Rows.Count - 1
                Dim strGenre As String = MysqlDtGenres.Rows(i)("strGenre").ToString()
                IdGenre = MysqlDtGenres.Rows(i)("idGenre").ToString()
                If (txtNewSet.Text = strGenre) Then
                    My.Settings.checkBox = "YES"
                    myIdGenre = IdGenre
                End If
            Next
        End If

        ' This branch never sets checkBox to "YES", so at most one of the two If blocks runs per
        ' call.
        If (My.Settings.checkBox = "NO") Then


            Dim selectedItems As ListView.SelectedListViewItemCollection = Me.ListView1.SelectedItems
            ' This insert runs outside any transaction, so the genre row stays even if the linking
            ' below throws.
            Dim cmd As New MySqlCommand("INSERT INTO genre (strGenre) VALUES (?strGenre)", MysqlConn)
            cmd.Parameters.AddWithValue("?strGenre", txtNewSet.Text)
            cmd.ExecuteNonQuery()

            ' Reloaded so the id the database assigned to the new genre is in the cache for the
            ' lookup that follows.
            MysqlDtGenres.Rows.Clear()
            MySqlDataAdapterGenre.Fill(MysqlDtGenres)

            Dim newGenreRows = From row As DataRow In MysqlDtGenres.Rows Where CBool(row("strGenre") = txtNewSet.Text)
                             Select New With {.idGenre = row("idGenre")}


            For Each newGenreRow In newGenreRows


                myIdGenre = newGenreRow.idGenre


            Next
            'insert row in movie id genre idmovie
            trans = MysqlConn.BeginTransaction()
            ' The shared command is pointed at the new transaction before use; all link inserts
            ' below run in this one transaction, so nothing from this block is committed if any
            ' insert throws before Commit.
            command.Transaction = trans


            command.CommandText = "INSERT INTO genrelinkmovie (idGenre,idMovie) VALUES (?idGenre,?idMovie)"
            command.Connection = MysqlConn

            ' The genre was created just now, so no link to it can exist and no duplicate check is
            ' made, unlike the other branch.
            For Each item As Object In selectedItems

                ' Each list item's Tag holds the movie id, read late-bound into a string.
                Dim movieId As String = item.tag

                movieIds.Add(movieId)

                command.Parameters.AddWithValue("?idGenre", myIdGenre)
                command.Parameters.AddWithValue("?idMovie", movieId)
                command.ExecuteNonQuery()
                ' AddWithValue appends, so without Clear the next title would add a second set of
                ' parameters with the same names.
                command.Parameters.Clear()
            Next

            trans.Commit()
            trans.Dispose()

            ' Both caches are reloaded so the join below sees the links just committed.
            MysqlDtGenres.Rows.Clear()
            MysqlDtGenreslinkmovie.Rows.Clear()
            MySqlDataAdapterGenre.Fill(MysqlDtGenres)
            MySqlDataAdapterGenreLinkMovie.Fill(MysqlDtGenreslinkmovie)

            trans = MysqlConn.BeginTransaction()
            command.Transaction = trans
            command.CommandText = "UPDATE movie SET c14 = ?c14 WHERE idMovie = ?idMovie"
            command.Connection = MysqlConn

            ' movieIds holds only the titles touched by this call, so only their stored genre text is
            ' rewritten.
            For Each obj As Object In movieIds

                Dim movieId = obj.ToString()

                Dim genreLinks = From movLG As DataRow In MysqlDtGenreslinkmovie.Rows Where CBool(movLG("idMovie") = movieId)
                                    Select New With {.idgen = movLG("idGenre")}

                Dim allGenres = From row As DataRow In MysqlDtGenres.Rows
                                   Select New With {.idgen = row("idGenre"), .strGenre = row("strGenre")}

                Dim genreNames = From gen In genreLinks
                            Join gen2 In allGenres On gen.idgen Equals gen2.idgen
                        Select gen2.strGenre

                ' Example: if the link cache has rows (3, 12) and (8, 12) as (idGenre, idMovie),
                ' and genres 3 and 8 are "Drama" and "Comedy", movie 12 gets "Drama / Comedy",
                ' ordered as its links appear in the link cache; a movie with no links gets an
                ' empty string.
                Dim c14 As String = String.Join(" / ", genreNames)
                command.Parameters.AddWithValue("?c14", c14)
                command.Parameters.AddWithValue("?idMovie", obj.ToString())
                command.ExecuteNonQuery()
                command.Parameters.Clear()


            Next
            trans.Commit()
            trans.Dispose()
            MysqlDtMovies.Rows.Clear()
            ' Reloaded so the movie cache carries the new c14 text.
            MySqlDataAdapterMovie.Fill(MysqlDtMovies)
            ' Autocomplete and tree are rebuilt last, after every cache they read from has been
            ' reloaded.
            getAutocomplete_Genres()
            TreeView1.Nodes.Clear()
            fillTreeView_Frodo_Genres()


        End If
        ' Here myIdGenre is the id found by the scan above.
        If (My.Settings.checkBox = "YES") Then
            Dim selectedItems As ListView.SelectedListViewItemCollection = Me.ListView1.SelectedItems

            For Each item As Object In selectedItems

                Dim movieId As String = item.tag

                ' Evaluated lazily at Count against the link cache as loaded before this loop;
                ' links inserted in this loop are not in it, which does not matter because each
                ' selected title is visited once.
                Dim existingLinks = From row As DataRow In MysqlDtGenreslinkmovie.Rows Where CBool(row("idMovie") = movieId AndAlso row("idGenre") = myIdGenre)
                                      Select New With {.idGenre = row("idGenre")}


                ' Each title gets its own transaction, committed even when nothing was inserted,
                ' so links written for earlier titles stay committed if a later insert throws.
                trans = MysqlConn.BeginTransaction()
                command.Transaction = trans
                'insert row in movie id genre idmovie
                command.CommandText = "INSERT INTO genrelinkmovie (idGenre,idMovie) VALUES (?idGenre,?idMovie)"
                command.Connection = MysqlConn

                If existingLinks.Count = 0 Then
                    ' Only titles that actually gain the link are queued for the text rewrite.
                    movieIds.Add(movieId)

                    command.Parameters.AddWithValue("?idGenre", myIdGenre)
                    command.Parameters.AddWithValue("?idMovie", movieId)
                    command.ExecuteNonQuery()
                    command.Parameters.Clear()


                End If
                trans.Commit()
                trans.Dispose()


            Next

            ' Reloaded after all per-title commits so the rewrite sees every new link.
            MysqlDtGenres.Rows.Clear()
            MysqlDtGenreslinkmovie.Rows.Clear()

            MySqlDataAdapterGenre.Fill(MysqlDtGenres)
            MySqlDataAdapterGenreLinkMovie.Fill(MysqlDtGenreslinkmovie)

            trans = MysqlConn.BeginTransaction()
            command.Transaction = trans
            command.CommandText = "UPDATE movie SET c14 = ?c14 WHERE idMovie = ?idMovie"
            command.Connection = MysqlConn

            ' If every selected title already had this genre, movieIds is empty and no row is
            ' updated.
            For Each obj As Object In movieIds

                Dim movieId = obj.ToString()
                Dim genreLinks = From movLG As DataRow In MysqlDtGenreslinkmovie.Rows Where CBool(movLG("idMovie") = movieId)
                                    Select New With {.idgen = movLG("idGenre")}

                Dim allGenres = From row As DataRow In MysqlDtGenres.Rows
                                   Select New With {.idgen = row("idGenre"), .strGenre = row("strGenre")}

                Dim genreNames = From gen In genreLinks
                            Join gen2 In allGenres On gen.idgen Equals gen2.idgen
                        Select gen2.strGenre

                Dim c14 As String = String.Join(" / ", genreNames)
                command.Parameters.AddWithValue("?c14", c14)
                command.Parameters.AddWithValue("?idMovie", obj.ToString())
                command.ExecuteNonQuery()
                command.Parameters.Clear()
            Next
            trans.Commit()
            trans.Dispose()
            ' Reloaded so the movie cache carries the rewritten genre text.
            MysqlDtMovies.Rows.Clear()
            MySqlDataAdapterMovie.Fill(MysqlDtMovies)
            getAutocomplete_Genres()
            TreeView1.Nodes.Clear()
            fillTreeView_Frodo_Genres()


        End If
    End Sub

    ''' <summary>
    ''' Follows the movie version step for step, but links through genrelinktvshow by idShow and
    ''' writes the joined genre names to tvshow column c08, using the same checkBox flag, myIdGenre
    ''' field and shared command.
    ''' </summary>
    Private Sub SaveMySQL_Genres_Frodo_TV()

        My.Settings.checkBox = "NO"
        myIdGenre = Nothing
        Dim IdGenre As String
        Dim showIds As New ArrayList
        ' Same exact-name scan as for movies; with duplicate names the last matching row's id is
        ' kept.
        If (MysqlDtGenres.Rows.Count <> 0) Then
            For i As Integer = 0 To MysqlDtGenres.Rows.Count - 1
                Dim strGenre As String = MysqlDtGenres.Rows(i)("strGenre").ToString()
                IdGenre = MysqlDtGenres.Rows(i)("idGenre").ToString()
                If (txtNewSet.Text = strGenre) Then
                    My.Settings.checkBox = "YES"
                    myIdGenre = IdGenre
                End If
            Next
        End If

        ' This branch leaves checkBox at "NO", so the "YES" block below is skipped.
        If (My.Settings.checkBox = "NO") Then


            Dim selectedItems As ListView.SelectedListViewItemCollection = Me.ListView1.SelectedItems
            Dim cmd As New MySqlCommand("INSERT INTO genre (strGenre) VALUES (?strGenre)", MysqlConn)
            cmd.Parameters.AddWithValue("?strGenre", txtNewSet.Text)
            cmd.ExecuteNonQuery()

            MysqlDtGenres.Rows.Clear()
            ' Reloaded so the newly assigned genre id can be looked up by name.
            MySqlDataAdapterGenre.Fill(MysqlDtGenres)

            Dim newGenreRows = From row As DataRow In MysqlDtGenres.Rows Where CBool(row("strGenre") = txtNewSet.Text)
                             Select New With {.idGenre = row("idGenre")}


            For Each newGenreRow In newGenreRows


                myIdGenre = newGenreRow.idGenre


            Next
            'insert row in tvshow id genre idshow
            trans = MysqlConn.BeginTransaction()
            ' All show links for the new genre go into this single transaction.
            command.Transaction = trans


            command.CommandText = "INSERT INTO genrelinktvshow (idGenre,idShow) VALUES (?idGenre,?idShow)"
            command.Connection = MysqlConn

            For Each item As Object In selectedItems

                ' Each list item's Tag holds the show id here.
                Dim showId As String = item.tag

                showIds.Add(showId)

                command.Parameters.AddWithValue("?idGenre", myIdGenre)
                command.Parameters.AddWithValue("?idShow", showId)
                command.ExecuteNonQuery()
                ' Cleared so each insert carries only its own two parameters.
                command.Parameters.Clear()
            Next

            trans.Commit()
            trans.Dispose()

            ' Reloaded so the join below includes the links just committed.
            MysqlDtGenres.Rows.Clear()
            MysqlDtGenreslinktvshow.Rows.Clear()
            MySqlDataAdapterGenre.Fill(MysqlDtGenres)
            MySqlDataAdapterGenreLinkTVShow.Fill(MysqlDtGenreslinktvshow)

            trans = MysqlConn.BeginTransaction()
            command.Transaction = trans
            command.CommandText = "UPDATE tvshow SET c08 = ?c08 WHERE idShow = ?idShow"
            command.Connection = MysqlConn

            For Each obj As Object In showIds

                Dim showId = obj.ToString()

                Dim genreLinks = From showLG As DataRow In MysqlDtGenreslinktvshow.Rows Where CBool(showLG("idShow") = showId)
                                    Select New With {.idgen = showLG("idGenre")}

                Dim allGenres = From row As DataRow In MysqlDtGenres.Rows
                                   Select New With {.idgen = row("idGenre"), .strGenre = row("strGenre")}

                Dim genreNames = From gen In genreLinks
                            Join gen2 In allGenres On gen.idgen Equals gen2.idgen
                        Select gen2.strGenre

                ' Example: a show linked to genres named "Drama" then "Comedy" gets c08 "Drama /
                ' Comedy"; a show with no links gets an empty string.
                Dim c08 As String = String.Join(" / ", genreNames)
                command.Parameters.AddWithValue("?c08", c08)
                command.Parameters.AddWithValue("?idShow", obj.ToString())
                command.ExecuteNonQuery()
                command.Parameters.Clear()


            Next
            trans.Commit()
            trans.Dispose()
            MysqlDtTVShow.Rows.Clear()
            ' Reloaded so the show cache carries the new c08 text before the autocomplete list and
            ' tree are rebuilt.
            MySqlDataAdapterTVShow.Fill(MysqlDtTVShow)
            getAutocomplete_Genres_TV()
            TreeView1.Nodes.Clear()
            fillTreeView_Frodo_Genres_TV()


        End If
        If (My.Settings.checkBox = "YES") Then
            Dim selectedItems As ListView.SelectedListViewItemCollection = Me.ListView1.SelectedItems

            For Each item As Object In selectedItems

                Dim showId As String = item.tag

                ' Checked against the link cache as loaded before this loop, so a show that
                ' already has the genre is skipped.
                Dim existingLinks = From row As DataRow In MysqlDtGenreslinktvshow.Rows Where CBool(row("idShow") = showId AndAlso row("idGenre") = myIdGenre)
                                      Select New With {.idGenre = row("idGenre")}


                ' One transaction per show, committed even when nothing was inserted.
                trans = MysqlConn.BeginTransaction()
                command.Transaction = trans
                'insert row in tvshow id genre idshow
                command.CommandText = "INSERT INTO genrelinktvshow (idGenre,idShow) VALUES (?idGenre,?idShow)"
                command.Connection = MysqlConn

                If existingLinks.Count = 0 Then
                    ' Only shows that gain the link have their c08 text rebuilt.
                    showIds.Add(showId)

                    command.Parameters.AddWithValue("?idGenre", myIdGenre)
                    command.Parameters.AddWithValue("?idShow", showId)
                    command.ExecuteNonQuery()
                    command.Parameters.Clear()


                End If
                trans.Commit()
                trans.Dispose()


            Next

            ' Reloaded after all per-show commits so the rebuild sees every new link.
            MysqlDtGenres.Rows.Clear()
            MysqlDtGenreslinktvshow.Rows.Clear()

            MySqlDataAdapterGenre.Fill(MysqlDtGenres)
            MySqlDataAdapterGenreLinkTVShow.Fill(MysqlDtGenreslinktvshow)

            trans = MysqlConn.BeginTransaction()
            command.Transaction = trans
            command.CommandText = "UPDATE tvshow SET c08 = ?c08 WHERE idShow = ?idShow"
            command.Connection = MysqlConn

            For Each obj As Object In showIds

                Dim showId = obj.ToString()
                Dim genreLinks = From showLG As DataRow In MysqlDtGenreslinktvshow.Rows Where CBool(showLG("idShow") = showId)
                                    Select New With {.idgen = showLG("idGenre")}

                Dim allGenres = From row As DataRow In MysqlDtGenres.Rows
                                   Select New With {.idgen = row("idGenre"), .strGenre = row("strGenre")}

                Dim genreNames = From gen In genreLinks
                            Join gen2 In allGenres On gen.idgen Equals gen2.idgen
                        Select gen2.strGenre

                Dim c08 As String = String.Join(" / ", genreNames)
                command.Parameters.AddWithValue("?c08", c08)
                command.Parameters.AddWithValue("?idShow", obj.ToString())
                command.ExecuteNonQuery()
                command.Parameters.Clear()
            Next
            trans.Commit()
            trans.Dispose()
            MysqlDtTVShow.Rows.Clear()
            ' Reloaded last so the autocomplete list and tree read the updated show rows.
            MySqlDataAdapterTVShow.Fill(MysqlDtTVShow)
            getAutocomplete_Genres_TV()
            TreeView1.Nodes.Clear()
            fillTreeView_Frodo_Genres_TV()


        End If
    End Sub
End Class
