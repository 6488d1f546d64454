' Assigns the genre typed in txtNewSet to the titles selected in ListView1, either movies or TV
' shows, in a SQLite database, then rewrites each affected title's genre text column. Each method
' first scans the cached genre table for an equal name and records the result in
' My.Settings.checkBox and myIdGenre; that flag picks one of two branches. The new-genre branch
' inserts the genre, reloads the cache to learn its id, and links every selected title; the
' existing-genre branch links only titles not yet linked. Both then reload the genre and link
' caches, rebuild c14 (movies) or c08 (shows) as " / "-joined names, reload the title table, and
' refresh autocomplete and TreeView1.
Imports System.Data.SQLite
Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These adapters refill the cached DataTables after each write. Each must already have its
    ''' select command before either save method runs, because Fill is called on them directly.
    ''' </summary>
    Dim SQLiteAdapterMovie As SQLiteDataAdapter
    Dim SQLiteAdapterGenre As SQLiteDataAdapter
    Dim SQLiteAdapterGenreLinkMovie As SQLiteDataAdapter
    Dim SQLiteAdapterTVShow As SQLiteDataAdapter
    Dim SQLiteAdapterGenreLinkTVShow As SQLiteDataAdapter

    ''' <summary>
    ''' The shared connection used by every command here. It must already be open, since
    ''' BeginTransaction and ExecuteNonQuery are called on it directly.
    ''' </summary>
    Dim SQLconnect As SQLiteConnection

    ''' <summary>
    ''' Holds the id of the genre being assigned. The lookup at the start of each save method sets
    ''' it, and every link insert reads it. It is kept as a string so it compares with
    ''' idGenre.ToString() in the duplicate-link check.
    ''' </summary>
    Dim myIdGenre As String

    'FOR GENRE
    Private Sub SaveSQLite_Genres_Frodo()
        ' The persisted checkBox setting is reused as a two-state flag: "NO" means no genre named
        ' txtNewSet.Text exists yet, and the scan below flips it to "YES". It is reset here so an
        ' earlier call's result cannot carry into this one.
        My.Settings.checkBox = "NO"
        myIdGenre = Nothing
        Dim command As SQLiteCommand
        Dim idGenre As String
        Dim movieIds As ArrayList = New ArrayList()
        command = New SQLiteCommand()
        Dim transaction As SQLiteTransaction

        ' A linear scan over the cached genres. With duplicate names, the last matching row's id
        ' wins. An empty table leaves the flag at "NO".
        If MysqlDtGenres.Rows.Count <> 0 Then
            Dim Genrecount As Integer = (MysqlDtGenres.Rows.Count - 1)
            For i = 0 To Genrecount
                Dim strGenre As String = MysqlDtGenres.Rows(i)("strGenre").ToString()
                idGenre = MysqlDtGenres.Rows(i)("idGenre").ToString()
                ' Names are compared with VB string equality, so whether "action" matches "Action"
                ' depends on the project's Option Compare setting.
                If (txtNewSet.Text = strGenre) Then
                    My.Settings.checkBox = "YES"
                    myIdGenre = idGenre
                End If
            Next

        End If

        ' New-genre branch. The genre row is inserted even when no titles are selected; in that
        ' case the link transaction is empty and no c14 is rewritten.
        If My.Settings.checkBox = "NO" Then
            Dim selectedItems As ListView.SelectedListViewItemCollection = ListView1.SelectedItems

            ' This insert runs outside any transaction, so the genre stays in the database even if
            ' a later link insert fails.
            Dim insertGenreCommand As New SQLiteCommand("INSERT INTO genre (strGenre) VALUES (@strGenre)", SQLconnect)
            insertGenreCommand.Parameters.AddWithValue("@strGenre", txtNewSet.Text)
            insertGenreCommand.ExecuteNonQuery()

            ' The cache is reloaded so the new row, with its database-assigned id, is visible to
            ' the query below.
            MysqlDtGenres.Rows.Clear()
            SQLiteAdapterGenre.Fill(MysqlDtGenres)

            ' Finds the id of the row just inserted by matching its name. The loop keeps the last
            ' match; if nothing matches, myIdGenre stays Nothing.
            Dim newGenreRows = From row In MysqlDtGenres.Rows().Cast(Of DataRow)
                        Where row("strGenre") = txtNewSet.Text
                        Select New With {
                            .idGenre = row("idGenre")
                            }

            For Each item In newGenreRows
                myIdGenre = item.idGenre
            Next

            ' All link inserts share one transaction and commit together. One command is reused,
            ' with its parameters cleared after each row so the next AddWithValue calls do not
            ' stack duplicates.
            transaction = SQLconnect.BeginTransaction()
            command.Transaction = transaction
            command.CommandText = "INSERT INTO genrelinkmovie (idGenre,idMovie) VALUES (@idGenre,@idMovie)"
            command.Connection = SQLconnect

            For Each listItem In selectedItems
                ' Each ListView item's Tag holds the title id, converted to a string through late
                ' binding. movieIds keeps these ids for the c14 pass.
                Dim movieId As String = listItem.tag
                movieIds.Add(movieId)
                command.Parameters.AddWithValue("@idGenre", myIdGenre)
                command.Parameters.AddWithValue("@idMovie", movieId)
                command.ExecuteNonQuery()
                command.Parameters.Clear()
            Next
            transaction.Commit()
            transaction.Dispose()


            ' Both caches are reloaded so the join below sees the new links together with links
            ' the titles already had to other genres.
            MysqlDtGenres.Rows.Clear()
            MysqlDtGenreslinkmovie.Rows.Clear()
            SQLiteAdapterGenre.Fill(MysqlDtGenres)
            SQLiteAdapterGenreLinkMovie.Fill(MysqlDtGenreslinkmovie)

            transaction = SQLconnect.BeginTransaction()
            command.Transaction = transaction
            command.CommandText = "UPDATE movie SET c14 = @c14 WHERE idMovie = @idMovie"
            command.Connection = SQLconnect
            For Each movieId In movieIds

                ' For each title, collects the names of all its linked genres by joining link rows
                ' to genre rows on idGenre. Like treats the id as a pattern, so a plain digit id
                ' matches only itself. The output order follows the order of the link rows in the
                ' cache.
                Dim genreNames = From row2 In MysqlDtGenreslinkmovie.Rows().Cast(Of DataRow)
                            Where row2("idMovie") Like movieId.ToString()
                            Join row In MysqlDtGenres.Rows().Cast(Of DataRow)
                            On row2("idGenre") Equals row("idGenre")
                            Select If(CStr(row("strGenre")) IsNot Nothing, CStr(row("strGenre")), "")

                ' Example: a title linked to Action and then Drama gets c14 = "Action / Drama"; a
                ' title with no links would get an empty string.
                Dim joinedGenres = String.Join(" / ", genreNames)

                command.Parameters.AddWithValue("@c14", joinedGenres)
                command.Parameters.AddWithValue("@idMovie", movieId.ToString())
                command.ExecuteNonQuery()
                command.Parameters.Clear()
            Next

            transaction.Commit()
            transaction.Dispose()

            ' The movie cache and the UI are reloaded last so they show the updated c14 values and
            ' the new genre list.
            MysqlDtMovies.Rows.Clear()
            SQLiteAdapterMovie.Fill(MysqlDtMovies)
            getAutocomplete_Genres()
            TreeView1.Nodes.Clear()
            fillTreeView_Frodo_Genres()
        End If

        ' Existing-genre branch. myIdGenre already holds the id matched by the scan above.
        If My.Settings.checkBox = "YES" Then
            Dim selectedItems As ListView.SelectedListViewItemCollection = ListView1.SelectedItems

            For Each listItem In selectedItems
                Dim movieId As String = listItem.tag

                ' A title already linked to this genre is skipped, and its c14 is left unchanged.
                Dim existingLinks As IEnumerable(Of Object) = From row2 In MysqlDtGenreslinkmovie.Rows().Cast(Of DataRow)
                                Where row2("idMovie") Like movieId AndAlso row2("idGenre").ToString = myIdGenre
                                Select New With {
                                    .idMovie = row2("idMovie")
                                    }
                ' Each selected title gets its own transaction, begun and committed even when the
                ' insert is skipped. If a failure happens midway, links for earlier titles stay
                ' committed. The duplicate check uses the cache as it was loaded before this loop.
                transaction = SQLconnect.BeginTransaction()
                command.Transaction = transaction
                command.CommandText = "INSERT INTO genrelinkmovie (idGenre,idMovie) VALUES (@idGenre,@idMovie)"
                command.Connection = SQLconnect
                If existingLinks.Count() = 0 Then
                    ' Only titles that are actually linked here are added to movieIds, so only their
                    ' c14 is rewritten below.
                    movieIds.Add(movieId)
                    command.Parameters.AddWithValue("@idGenre", myIdGenre)
                    command.Parameters.AddWithValue("@idMovie", movieId)
                    command.ExecuteNonQuery()
                    command.Parameters.Clear()
                End If
                transaction.Commit()
                transaction.Dispose()

            Next listItem

            ' A reload is needed only after all inserts are done; the skip check above relied on
            ' the pre-insert cache.
            MysqlDtGenres.Rows.Clear()
            MysqlDtGenreslinkmovie.Rows.Clear()
            SQLiteAdapterGenre.Fill(MysqlDtGenres)
            SQLiteAdapterGenreLinkMovie.Fill(MysqlDtGenreslinkmovie)

            ' If every selected title was already linked, movieIds is empty and this transaction
            ' commits without any updates.
            transaction = SQLconnect.BeginTransaction()
            command.Transaction = transaction
            command.CommandText = "UPDATE movie SET c14 = @c14 WHERE idMovie = @idMovie"
            command.Connection = SQLconnect
            For Each movieId In movieIds
                Dim genreNames = From row2 In MysqlDtGenreslinkmovie.Rows().Cast(Of DataRow)
                                Where row2("idMovie") Like movieId.ToString()
                                Join row In MysqlDtGenres.Rows().Cast(Of DataRow)
                                On row2("idGenre") Equals row("idGenre")
                                Select If(CStr(row("strGenre")) IsNot Nothing, CStr(row("strGenre")), "")

                Dim joinedGenres = String.Join(" / ", genreNames)

                command.Parameters.AddWithValue("@c14", joinedGenres)
                command.Parameters.AddWithValue("@idMovie", movieId.ToString())
                command.ExecuteNonQuery()
                command.Parameters.Clear()
            Next

            transaction.Commit()
            transaction.Dispose()

            MysqlDtMovies.Rows.Clear()
            SQLiteAdapterMovie.Fill(MysqlDtMovies)
            getAutocomplete_Genres()
            TreeView1.Nodes.Clear()
            fillTreeView_Frodo_Genres()

        End If
    End Sub

    'FOR TV GENRE
    Private Sub SaveSQLite_Genres_Frodo_TV()
        ' Follows the same flow as the movie method, but writes to genrelinktvshow and to the
        ' tvshow table, whose genre text column is c08, keyed by idShow. It shares myIdGenre,
        ' MysqlDtGenres and the checkBox flag with the movie method.
        My.Settings.checkBox = "NO"
        myIdGenre = Nothing
        Dim command As SQLiteCommand
        Dim idGenre As String
        Dim showIds As ArrayList = New ArrayList()
        command = New SQLiteCommand()
        Dim transaction As SQLiteTransaction

        ' The genre table is shared by movies and shows, so a name created by either method is
        ' found here.
        If MysqlDtGenres.Rows.Count <> 0 Then
            Dim Genrecount As Integer = (MysqlDtGenres.Rows.Count - 1)
            For i = 0 To Genrecount
                Dim strGenre As String = MysqlDtGenres.Rows(i)("strGenre").ToString()
                idGenre = MysqlDtGenres.Rows(i)("idGenre").ToString()
                If (txtNewSet.Text = strGenre) Then
                    My.Settings.checkBox = "YES"
                    myIdGenre = idGenre
                End If
            Next

        End If

        ' New-genre branch for shows. As with movies, the genre is inserted even when nothing is
        ' selected.
        If My.Settings.checkBox = "NO" Then
            Dim selectedItems As ListView.SelectedListViewItemCollection = ListView1.SelectedItems

            Dim insertGenreCommand As New SQLiteCommand("INSERT INTO genre (strGenre) VALUES (@strGenre)", SQLconnect)
            insertGenreCommand.Parameters.AddWithValue("@strGenre", txtNewSet.Text)
            insertGenreCommand.ExecuteNonQuery()

            MysqlDtGenres.Rows.Clear()
            SQLiteAdapterGenre.Fill(MysqlDtGenres)

            Dim newGenreRows = From row In MysqlDtGenres.Rows().Cast(Of DataRow)
                        Where row("strGenre") = txtNewSet.Text
                        Select New With {
                            .idGenre = row("idGenre")
                            }

            For Each item In newGenreRows
                myIdGenre = item.idGenre
            Next

            ' All show links are inserted in one transaction; parameters are cleared after each
            ' row for reuse.
            transaction = SQLconnect.BeginTransaction()
            command.Transaction = transaction
            command.CommandText = "INSERT INTO genrelinktvshow (idGenre,idShow) VALUES (@idGenre,@idShow)"
            command.Connection = SQLconnect

            For Each listItem In selectedItems
                Dim showId As String = listItem.tag
                showIds.Add(showId)
                command.Parameters.AddWithValue("@idGenre", myIdGenre)
                command.Parameters.AddWithValue("@idShow", showId)
                command.ExecuteNonQuery()
                command.Parameters.Clear()
            Next
            transaction.Commit()
            transaction.Dispose()


            MysqlDtGenres.Rows.Clear()
            ' Both caches are refreshed so the join sees the new links alongside each show's
            ' existing ones.
            MysqlDtGenreslinktvshow.Rows.Clear()
            SQLiteAdapterGenre.Fill(MysqlDtGenres)
            SQLiteAdapterGenreLinkTVShow.Fill(MysqlDtGenreslinktvshow)

            transaction = SQLconnect.BeginTransaction()
            command.Transaction = transaction
            ' c08 receives the joined names in the same format as c14 for movies, for example
            ' "Comedy / Drama".
            command.CommandText = "UPDATE tvshow SET c08 = @c08 WHERE idShow = @idShow"
            command.Connection = SQLconnect
            For Each showId In showIds

                ' Joins the show's link rows to genre names. The order follows the link cache, and
                ' Like matches plain digit ids exactly.
                Dim genreNames = From row2 In MysqlDtGenreslinktvshow.Rows().Cast(Of DataRow)
                            Where row2("idShow") Like showId.ToString()
                            Join row In MysqlDtGenres.Rows().Cast(Of DataRow)
                            On row2("idGenre") Equals row("idGenre")
                            Select If(CStr(row("strGenre")) IsNot Nothing, CStr(row("strGenre")), "")

                Dim joinedGenres = String.Join(" / ", genreNames)

                command.Parameters.AddWithValue("@c08", joinedGenres)
                command.Parameters.AddWithValue("@idShow", showId.ToString())
                command.ExecuteNonQuery()
                command.Parameters.Clear()
            Next

            transaction.Commit()
            transaction.Dispose()

            MysqlDtTVShow.Rows.Clear()
            SQLiteAdapterTVShow.Fill(MysqlDtTVShow)
            getAutocomplete_Genres_TV()
            TreeView1.Nodes.Clear()
            fillTreeView_Frodo_Genres_TV()
        End If

        ' Existing-genre branch for shows. Only newly linked shows go into showIds, so only their
        ' c08 is rewritten.
        If My.Settings.checkBox = "YES" Then
            Dim selectedItems As ListView.SelectedListViewItemCollection = ListView1.SelectedItems

            For Each listItem In selectedItems
                Dim showId As String = listItem.tag

                ' A show already linked to this genre is skipped.
                Dim existingLinks = From row2 In MysqlDtGenreslinktvshow.Rows().Cast(Of DataRow)
                                Where row2("idShow") Like showId AndAlso row2("idGenre").ToString = myIdGenre
                                Select New With {
                                    .idShow = row2("idShow")
                                    }
                ' One transaction per show, committed even when the insert is skipped, so links
                ' for earlier shows persist if a later one fails.
                transaction = SQLconnect.BeginTransaction()
                command.Transaction = transaction
                command.CommandText = "INSERT INTO genrelinktvshow (idGenre,idShow) VALUES (@idGenre,@idShow)"
                command.Connection = SQLconnect
                If existingLinks.Count() = 0 Then
                    showIds.Add(showId)
                    command.Parameters.AddWithValue("@idGenre", myIdGenre)
                    command.Parameters.AddWithValue("@idShow", showId)
                    command.ExecuteNonQuery()
                    command.Parameters.Clear()
                End If
                transaction.Commit()
                transaction.Dispose()

            Next listItem

            ' Caches are reloaded only after the loop, so the duplicate check above saw the state
            ' from before any insert.
            MysqlDtGenres.Rows.Clear()
            MysqlDtGenreslinktvshow.Rows.Clear()
            SQLiteAdapterGenre.Fill(MysqlDtGenres)
            SQLiteAdapterGenreLinkTVShow.Fill(MysqlDtGenreslinktvshow)

            transaction = SQLconnect.BeginTransaction()
            command.Transaction = transaction
            command.CommandText = "UPDATE tvshow SET c08 = @c08 WHERE idShow = @idShow"
            command.Connection = SQLconnect
            For Each showId In showIds

                Dim genreNames = From row2 In MysqlDtGenreslinktvshow.Rows().Cast(Of DataRow)
                                Where row2("idShow") Like showId.ToString()
                                Join row In MysqlDtGenres.Rows().Cast(Of DataRow)
                                On row2("idGenre") Equals row("idGenre")
                                Select If(CStr(row("strGenre")) IsNot Nothing, CStr(row("strGenre")), "")

                Dim joinedGenres = String.Join(" / ", genreNames)

                command.Parameters.AddWithValue("@c08", joinedGenres)
                command.Parameters.AddWithValue("@idShow", showId.ToString())
                command.ExecuteNonQuery()
                command.Parameters.Clear()
            Next

            transaction.Commit()
            transaction.Dispose()

            ' The TV cache is reloaded, and the TV-specific autocomplete and tree are rebuilt, so
            ' the new genre and the c08 values appear.
            MysqlDtTVShow.Rows.Clear()
            SQLiteAdapterTVShow.Fill(MysqlDtTVShow)
            getAutocomplete_Genres_TV()
            TreeView1.Nodes.Clear()
            fillTreeView_Frodo_Genres_TV()

        End If
    End Sub

End Class
