' Moves genre links for TV shows and movies in a MySQL database from a right-click menu on a genre
' tree. It also keeps each title's genre text column (c08 for tvshow, c14 for movie) in step with
' those links. Each handler reads the target genre id from the clicked menu item's Tag and the
' genre name from its Text. The selected tree node's Tag then picks one of two actions: merge a
' whole genre ("|SET") or move one title ("|ITEMS"). After writing, the handler refills the
' in-memory DataTables from their adapters, rebuilds the genre text from the refilled links, and
' then reloads the title table, the autocomplete lists and the tree. All handlers share the
' form-level connection, the transaction fields, the reused command object and selectedNodeId, and
' each handler sets the command up again before use.
Imports MySql.Data.MySqlClient

Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles a genre menu click for TV shows. Drawing is suspended on entry and resumed on each
    ''' path that leaves the method, so the tree and grid repaint once after all reloads.
    ''' </summary>
    Private Sub MenuClickhandler_TV(sender As Object, e As EventArgs)
        'the value for the original MenuItem clicked
        SuspendDrawing(Me)
        ' sender is typed Object, so Tag and Text are read late-bound at run time. A sender
        ' without them raises an exception there, before any database work.
        Dim targetGenreId As String = sender.tag.ToString

        'gerne movie?
        Dim targetGenreName As String = sender.text.ToString
        'find movie
        Dim intL As Integer
        ' With no selected node, nothing is read or written; only drawing is suspended and
        ' resumed.
        If Not TreeView1.SelectedNode Is Nothing Then
            Dim nodeTag As String = TreeView1.SelectedNode.Tag
            Dim nodeText As String = TreeView1.SelectedNode.Text
            Dim movedShowIds As New ArrayList
            ' A node tag is "<id>|SET" for a genre node and "<id>|ITEMS" for a title under a
            ' genre. The id is everything before the first "|". The two checks are separate Ifs,
            ' so a tag containing both markers runs both branches. A genre merged into itself
            ' keeps its links: there is nothing to move.
            If nodeTag.Contains("|SET") AndAlso nodeTag.Substring(0, nodeTag.IndexOf("|")) <> targetGenreId Then
                intL = nodeTag.IndexOf("|")
                ' selectedNodeId is a form-level field that every handler in this file overwrites.
                ' Here it holds the source genre id: for a tag "12|SET" it becomes "12".
                selectedNodeId = nodeTag.Substring(0, intL)
                ' The query is deferred and first runs in the For Each below, after the DELETE. It
                ' still sees the source links because it reads the in-memory table, and that table
                ' is not refilled until after the commit.
                Dim sourceLinks = From row As DataRow In MysqlDtGenreslinktvshow.Rows _
                          Where row.Item("idGenre") = selectedNodeId _
                          Select idGenre = row.Item("idGenre"), idShow = row.Item("idShow")
                ' The DELETE of every source link and the INSERTs of the target links share this
                ' transaction and are committed together. The source genre's own row in the genre
                ' table is left in place.
                trans = MysqlConn.BeginTransaction()
                'Delete databaseitem in table genrelinktvshow
                Dim cmd As New MySqlCommand("DELETE FROM genrelinktvshow WHERE idGenre = ?idGenre", MysqlConn, trans)
                cmd.Parameters.AddWithValue("?idGenre", selectedNodeId)
                cmd.ExecuteNonQuery()
                'Insert database on table genrelinktvshow
                ' The command object is shared by all handlers. Each use resets its Transaction,
                ' CommandText and Connection before executing.
                command.Transaction = trans
                'compare dtgenrelinkmovie
                command.CommandText = "INSERT INTO genrelinktvshow (idGenre,idShow) VALUES (?idGenre,?idShow)"
                command.Connection = MysqlConn
                ' Each former link of the source genre is checked against the target genre's links
                ' in the in-memory table, as that table stood before the merge.
                For Each sourceLink In sourceLinks
                    Dim showId As String = sourceLink.idShow
                    ' Shows already linked to the target genre get no second link.
                    Dim existingLinks = From row As DataRow In MysqlDtGenreslinktvshow.Rows _
                                                     Where row.Item("idGenre") = targetGenreId And row.Item("idShow") = showId _
                                                     Select idShow = row.Item("idShow"), idGenre = row.Item("idGenre")
                    ' Every source show is recorded, whether or not it gets a new link. Shows
                    ' already linked to the target genre still have their c08 rebuilt below.
                    movedShowIds.Add(sourceLink.idShow)
                    If (existingLinks.Count = 0) Then
                        command.Parameters.AddWithValue("?idGenre", targetGenreId)
                        command.Parameters.AddWithValue("?idShow", sourceLink.idShow)
                        command.ExecuteNonQuery()
                        ' AddWithValue appends to the collection, so clearing after each insert
                        ' keeps the next iteration from adding a second ?idGenre and ?idShow.
                        command.Parameters.Clear()
                    End If
                Next

                trans.Commit()
                trans.Dispose()

                ' Refilling both tables from the database makes the c08 rebuild read the links as
                ' they are after the merge, not the stale rows held in memory.
                MysqlDtGenres.Rows.Clear()
                MysqlDtGenreslinktvshow.Rows.Clear()
                MySqlDataAdapterGenre.Fill(MysqlDtGenres)
                MySqlDataAdapterGenreLinkTVShow.Fill(MysqlDtGenreslinktvshow)

                ' The c08 updates run in a second transaction, opened after the first one was
                ' committed. The shared command is pointed at it along with the new UPDATE text.
                trans = MysqlConn.BeginTransaction()
                command.Transaction = trans
                command.CommandText = "UPDATE tvshow SET c08 = ?c08 WHERE idShow = ?idShow"
                command.Connection = MysqlConn
                For Each movedShowId In movedShowIds

                    Dim showId = movedShowId.ToString

                    ' Reads this show's links from the refilled table. At this point the source
                    ' genre is gone and the target genre is present.
                    Dim showLinks = From row1 As DataRow In MysqlDtGenreslinktvshow.Rows _
                                  Where row1.Item("idShow") = showId _
                                  Select idShow = row1.Item("idShow"), idGenre = row1.Item("idGenre")

                    Dim allGenres = From row10 As DataRow In MysqlDtGenres.Rows _
                                       Select idGenre = row10.Item("idGenre"), strGenre = row10.Item("strGenre")

                    ' The join keeps the order of the show's link rows and swaps each genre id for
                    ' its name. Example: links to genres 3 and 7, named "Drama" and "Comedy", give
                    ' "Drama / Comedy".
                    Dim genreNames = From row1 In showLinks _
                                Join row10 In allGenres On row1.idGenre Equals row10.idGenre _
                                Select row10.strGenre

                    ' A show with no remaining links gets an empty string written to c08.
                    Dim genreText As String = String.Join(" / ", genreNames)

                    command.Parameters.AddWithValue("?c08", genreText)
                    command.Parameters.AddWithValue("?idShow", showId)
                    command.ExecuteNonQuery()
                    command.Parameters.Clear()
                Next
                trans.Commit()
                trans.Dispose()

            End If
            'end of SET

            If nodeTag.Contains("|ITEMS") Then
                ' The parent of a title node is its genre node. Its tag id is the genre the show
                ' is moved out of (parentGenreId below).
                Dim parentTag As String = TreeView1.SelectedNode.Parent.Tag
                ' The parent genre id is the text before "|" in the parent node's tag. For "5|SET"
                ' it is "5".
                Dim g As Integer = parentTag.IndexOf("|")
                Dim parentGenreId As String = parentTag.Substring(0, g)
                intL = nodeTag.IndexOf("|")
                selectedNodeId = nodeTag.Substring(0, intL)
                ' Checks whether this show already links to the target genre. That also covers a
                ' target that is the show's current parent genre.
                Dim existingLinks = From row As DataRow In MysqlDtGenreslinktvshow.Rows _
                            Where row.Item("idGenre") = targetGenreId And row.Item("idShow") = selectedNodeId _
                            Select idShow = row.Item("idShow"), idGenre = row.Item("idGenre")

                'add if unique
                If existingLinks.Count = 1 Then
                    ' Nothing is written in this case; drawing is resumed before the early exit.
                    MsgBox("This genre for TV Series  """ & nodeText & """ already exist")
                    ResumeDrawing(Me)
                    Exit Sub
                Else
                    ' The DELETE and INSERT here run with no transaction, so each is committed on
                    ' its own as it executes.
                    Dim cmd As New MySqlCommand("DELETE FROM genrelinktvshow WHERE idGenre = ?idGenre AND idShow = ?idShow", MysqlConn)
                    cmd.Parameters.AddWithValue("?idGenre", parentGenreId)
                    cmd.Parameters.AddWithValue("?idShow", selectedNodeId)
                    cmd.ExecuteNonQuery()

                    'insert on database
                    Dim cmd1 As New MySqlCommand("INSERT INTO genrelinktvshow (idGenre,idShow) VALUES (?idGenre,?idShow)", MysqlConn)
                    cmd1.Parameters.AddWithValue("?idGenre", targetGenreId)
                    cmd1.Parameters.AddWithValue("?idShow", selectedNodeId)
                    cmd1.ExecuteNonQuery()
                End If
                'end: add if unique


                'update database table database tvshow

                'add indien niet aanwezig

                MysqlDtGenres.Rows.Clear()
                MysqlDtGenreslinktvshow.Rows.Clear()
                MySqlDataAdapterGenre.Fill(MysqlDtGenres)
                MySqlDataAdapterGenreLinkTVShow.Fill(MysqlDtGenreslinktvshow)

                Dim showLinks = From row As DataRow In MysqlDtGenreslinktvshow.Rows _
                              Where row.Item("idShow") = selectedNodeId _
                              Select idShow = row.Item("idShow"), idGenre = row.Item("idGenre")

                Dim allGenres = From row1 As DataRow In MysqlDtGenres.Rows _
                                   Select idGenre = row1.Item("idGenre"), strGenre = row1.Item("strGenre")

                Dim genreNames = From row In showLinks _
                            Join row1 In allGenres On row.idGenre Equals row1.idGenre _
                            Select row1.strGenre
                Dim genreText As String = String.Join(" / ", genreNames)

                ' Only the moved show's c08 is rewritten. No other show's links changed.
                Dim cmd2 As New MySqlCommand("UPDATE tvshow SET c08 = ?c08 WHERE idShow = ?idShow", MysqlConn)
                cmd2.Parameters.AddWithValue("?c08", genreText)
                cmd2.Parameters.AddWithValue("?idShow", selectedNodeId)
                cmd2.ExecuteNonQuery()
            End If

            'retreive movie and repopulate datagridview------------------------------------
            MysqlDtTVShow.Rows.Clear()
            ' Runs after either branch, and also when the tag has neither marker. The TV show
            ' table, the autocomplete list and the tree are then rebuilt from the database.
            MySqlDataAdapterTVShow.Fill(MysqlDtTVShow)
            'update the combobox selection
            getAutocomplete_Genres_TV()

            '----------------------------------------------
            'retreive genres and repopulate datagridview------------------------------------
            TreeView1.Nodes.Clear()
            fillTreeView_Frodo_Genres_TV()
        End If
        ResumeDrawing(Me)

    End Sub

    ''' <summary>
    ''' Does the same work as the TV handler, but on genrelinkmovie and movie.c14. It does not
    ''' suspend drawing. After a merge it also refreshes the movie table, autocomplete and tree
    ''' inside the "|SET" branch, so that refresh runs twice.
    ''' </summary>
    Private Sub MenuClickhandlerMoveOrMergeGenre(sender As Object, e As EventArgs)
        'the value for the original MenuItem clicked
        Dim targetGenreId As String = sender.tag.ToString

        'gerne movie?
        Dim targetGenreName As String = sender.text.ToString
        'find movie
        Dim intL As Integer
        If Not TreeView1.SelectedNode Is Nothing Then
            Dim nodeTag As String = TreeView1.SelectedNode.Tag
            Dim nodeText As String = TreeView1.SelectedNode.Text
            Dim movedMovieIds As New ArrayList
            ' A genre merged into itself keeps its links: there is nothing to move.
            If nodeTag.Contains("|SET") AndAlso nodeTag.Substring(0, nodeTag.IndexOf("|")) <> targetGenreId Then
                intL = nodeTag.IndexOf("|")
                ' Holds the source genre id, the text before the first "|" in the node tag.
                selectedNodeId = nodeTag.Substring(0, intL)
                ' This is a deferred query over the in-memory link table. It is enumerated after
                ' the DELETE, yet it still sees the source genre's links because the table has not
                ' been refilled yet.
                Dim sourceLinks = From row As DataRow In MysqlDtGenreslinkmovie.Rows _
                          Where row.Item("idGenre") = selectedNodeId _
                          Select idGenre = row.Item("idGenre"), idMovie = row.Item("idMovie")
                ' The DELETE of the source links and the INSERT of the target links commit
                ' together at the end of this transaction.
                trans = MysqlConn.BeginTransaction()
                'Delete databaseitem in table genrelinkmovie
                Dim cmd As New MySqlCommand("DELETE FROM genrelinkmovie WHERE idGenre = ?idGenre", MysqlConn, trans)
                cmd.Parameters.AddWithValue("?idGenre", selectedNodeId)
                cmd.ExecuteNonQuery()
                'Insert database on table genrelinkmovie
                command.Transaction = trans
                'compare dtgenrelinkmovie
                command.CommandText = "INSERT INTO genrelinkmovie (idGenre,idMovie) VALUES (?idGenre,?idMovie)"
                command.Connection = MysqlConn
                For Each sourceLink In sourceLinks
                    Dim movieId As String = sourceLink.idMovie

                    ' Movies already linked to the target genre get no second link, but their c14
                    ' is rebuilt too.
                    Dim existingLinks = From row As DataRow In MysqlDtGenreslinkmovie.Rows _
                                                     Where row.Item("idGenre") = targetGenreId And row.Item("idMovie") = movieId _
                                                     Select idMovie = row.Item("idMovie"), idGenre = row.Item("idGenre")
                    ' Every source movie is listed for the c14 rebuild, including movies that get
                    ' no new link.
                    movedMovieIds.Add(sourceLink.idMovie)
                    If (existingLinks.Count = 0) Then
                        command.Parameters.AddWithValue("?idGenre", targetGenreId)
                        command.Parameters.AddWithValue("?idMovie", sourceLink.idMovie)
                        command.ExecuteNonQuery()
                        ' Clearing here stops the next insert from appending duplicate parameter
                        ' names to the shared command.
                        command.Parameters.Clear()
                    End If
                Next

                trans.Commit()
                trans.Dispose()

                ' Refilled so that the c14 rebuild below joins against the links as they stand
                ' after the merge.
                MysqlDtGenres.Rows.Clear()
                MysqlDtGenreslinkmovie.Rows.Clear()
                MySqlDataAdapterGenre.Fill(MysqlDtGenres)
                MySqlDataAdapterGenreLinkMovie.Fill(MysqlDtGenreslinkmovie)


                ' The c14 updates for all listed movies share one new transaction, committed after
                ' the loop.
                trans = MysqlConn.BeginTransaction()
                command.Transaction = trans
                command.CommandText = "UPDATE movie SET c14 = ?c14 WHERE idMovie = ?idMovie"
                command.Connection = MysqlConn
                For Each movedMovieId In movedMovieIds

                    Dim movieId = movedMovieId.ToString

                    Dim movieLinks = From row1 As DataRow In MysqlDtGenreslinkmovie.Rows _
                                  Where row1.Item("idMovie") = movieId _
                                  Select idMovie = row1.Item("idMovie"), idGenre = row1.Item("idGenre")

                    Dim allGenres = From row10 As DataRow In MysqlDtGenres.Rows _
                                       Select idGenre = row10.Item("idGenre"), strGenre = row10.Item("strGenre")

                    ' Produces genre names in link-row order. Example: links to genres "Action"
                    ' and "Thriller" give c14 = "Action / Thriller". With no links, c14 becomes
                    ' empty.
                    Dim genreNames = From row1 In movieLinks _
                                Join row10 In allGenres On row1.idGenre Equals row10.idGenre _
                                Select row10.strGenre

                    Dim genreText As String = String.Join(" / ", genreNames)

                    command.Parameters.AddWithValue("?c14", genreText)
                    command.Parameters.AddWithValue("?idMovie", movieId)
                    command.ExecuteNonQuery()
                    command.Parameters.Clear()
                Next
                trans.Commit()
                trans.Dispose()

                'retreive movie and repopulate datagridview------------------------------------
                MysqlDtMovies.Rows.Clear()
                ' This refresh inside the "|SET" branch repeats the common refresh that runs again
                ' after the "|ITEMS" check.
                MySqlDataAdapterMovie.Fill(MysqlDtMovies)
                'update the combobox selection
                getAutocomplete_Genres()

                '----------------------------------------------
                'retreive genres and repopulate datagridview------------------------------------
                TreeView1.Nodes.Clear()
                fillTreeView_Frodo_Genres()
                '----------------------------------------------

            End If
            'end of SET

            If nodeTag.Contains("|ITEMS") Then
                Dim parentTag As String = TreeView1.SelectedNode.Parent.Tag
                Dim g As Integer = parentTag.IndexOf("|")
                ' The id of the genre the movie is moved out of, taken from the parent node's tag
                ' before "|".
                Dim parentGenreId As String = parentTag.Substring(0, g)
                intL = nodeTag.IndexOf("|")
                selectedNodeId = nodeTag.Substring(0, intL)
                ' Looks in the in-memory links for an existing movie-to-target link. Only a count
                ' of exactly one stops the move; any other count takes the delete-and-insert path.
                Dim existingLinks = From row As DataRow In MysqlDtGenreslinkmovie.Rows _
                            Where row.Item("idGenre") = targetGenreId And row.Item("idMovie") = selectedNodeId _
                            Select idMovie = row.Item("idMovie"), idGenre = row.Item("idGenre")

                'add if unique
                If existingLinks.Count = 1 Then
                    ' The early exit skips the table and tree refresh. Nothing has been written at
                    ' this point.
                    MsgBox("This genre for movie  """ & nodeText & """ already exist")
                    Exit Sub
                Else
                    ' Moves the movie: the link to the parent genre (parentGenreId holds that
                    ' genre's id) is dropped, then the target link is added.
                    Dim cmd As New MySqlCommand("DELETE FROM genrelinkmovie WHERE idGenre = ?idGenre AND idMovie = ?idMovie", MysqlConn)
                    cmd.Parameters.AddWithValue("?idGenre", parentGenreId)
                    cmd.Parameters.AddWithValue("?idMovie", selectedNodeId)
                    cmd.ExecuteNonQuery()

                    'insert on database
                    Dim cmd1 As New MySqlCommand("INSERT INTO genrelinkmovie (idGenre,idMovie) VALUES (?idGenre,?idMovie)", MysqlConn)
                    cmd1.Parameters.AddWithValue("?idGenre", targetGenreId)
                    cmd1.Parameters.AddWithValue("?idMovie", selectedNodeId)
                    cmd1.ExecuteNonQuery()
                End If
                'end: add if unique


                'update database table database movie

                'add genre to database c14
                'add indien niet aanwezig

                MysqlDtGenres.Rows.Clear()
                ' Refilled so that the c14 text below is built from the links after the move.
                MysqlDtGenreslinkmovie.Rows.Clear()
                MySqlDataAdapterGenre.Fill(MysqlDtGenres)
                MySqlDataAdapterGenreLinkMovie.Fill(MysqlDtGenreslinkmovie)

                ' Collects every genre link of the moved movie, which now includes the target
                ' genre and no longer the parent genre.
                Dim movieLinks = From row As DataRow In MysqlDtGenreslinkmovie.Rows _
                              Where row.Item("idMovie") = selectedNodeId _
                              Select idMovie = row.Item("idMovie"), idGenre = row.Item("idGenre")

                Dim allGenres = From row1 As DataRow In MysqlDtGenres.Rows _
                                   Select idGenre = row1.Item("idGenre"), strGenre = row1.Item("strGenre")

                Dim genreNames = From row In movieLinks _
                            Join row1 In allGenres On row.idGenre Equals row1.idGenre _
                            Select row1.strGenre
                Dim genreText As String = String.Join(" / ", genreNames)

                ' Runs outside any transaction and rewrites only the moved movie's c14.
                Dim cmd2 As New MySqlCommand("UPDATE movie SET c14 = ?c14 WHERE idMovie = ?idMovie", MysqlConn)
                cmd2.Parameters.AddWithValue("?c14", genreText)
                cmd2.Parameters.AddWithValue("?idMovie", selectedNodeId)
                cmd2.ExecuteNonQuery()
            End If

            'retreive movie and repopulate datagridview------------------------------------
            MysqlDtMovies.Rows.Clear()
            ' Runs after either branch. The movie table, the genre autocomplete and the tree are
            ' reloaded from the database.
            MySqlDataAdapterMovie.Fill(MysqlDtMovies)
            'update the combobox selection
            getAutocomplete_Genres()

            '----------------------------------------------
            'retreive genres and repopulate datagridview------------------------------------
            TreeView1.Nodes.Clear()
            fillTreeView_Frodo_Genres()

        End If

    End Sub
    ''' <summary>
    ''' A third way to move a movie between genres. Instead of rebuilding c14 from the link table,
    ''' it edits the existing c14 text: it takes out the parent genre name, tidies the separators
    ''' and appends the clicked genre name. It then deletes the parent link and inserts the target
    ''' link if it is missing. Nodes without "|ITEMS" leave everything unchanged. MsgBox shows
    ''' intermediate values along the way.
    ''' </summary>
    Private Sub MenuClickhandlerMoveGenreEditC14(sender As Object, e As EventArgs)
        Dim targetGenreId As String = sender.tag.ToString
        Dim targetGenreName As String = sender.text.ToString
        MsgBox(targetGenreName)

        If Not TreeView1.SelectedNode Is Nothing Then
            Dim nodeTag As String = TreeView1.SelectedNode.Tag
            If nodeTag.Contains("|ITEMS") Then
                'get id and name of movie
                Dim parentGenreName As String = TreeView1.SelectedNode.Parent.Text
                MsgBox(parentGenreName)
                Dim intL As Integer = nodeTag.IndexOf("|")
                selectedNodeId = nodeTag.Substring(0, intL)
                ' Reads the current c14 for the selected movie from the in-memory movie table,
                ' matching on idMovie.
                Dim movieRows = From row2 As DataRow In MysqlDtMovies.Rows _
                                                                     Where row2.Item("idMovie") = selectedNodeId _
                                                                     Select idMovie = row2.Item("idMovie"), genremovie = (row2.Item("c14"))
                MsgBox(selectedNodeId)
                ' The UPDATE of c14 uses the shared command on a transaction opened here.
                trans = MysqlConn.BeginTransaction()
                command.Transaction = trans
                command.CommandText = "UPDATE movie SET c14 = ?c14 WHERE idMovie = ?idMovie"
                command.Connection = MysqlConn
                For Each row In movieRows
                    MsgBox(row.ToString)
                    ' row.ToString is the anonymous type's text, listing both fields in braces, so
                    ' it is non-empty for each movie row found.
                    If row.ToString.Length > 0 Then
                        ' Replace removes every occurrence of the parent name, including where it
                        ' appears inside a longer genre name.
                        Dim c14WithoutParent As String = row.genremovie.ToString.Replace(parentGenreName, Nothing)
                        ' When the removed genre was in the middle, two separators remain.
                        ' Example: "Action / Drama / Comedy" minus "Drama" gives "Action /  /
                        ' Comedy", which becomes "Action / Comedy".
                        Dim tidiedC14 As String = c14WithoutParent.Replace("/  /", "/").Trim
                        ' If the removed genre was first, the text now starts with "/". For
                        ' example, "Drama / Comedy" becomes "/ Comedy", and then "Comedy". An
                        ' empty result gives an empty firstChar.
                        Dim firstChar As String = Strings.Left(tidiedC14, 1)
                        Dim trimmedC14 As String
                        If firstChar.Contains("/") Then
                            ' Drops the leading "/" and trims the space after it.
                            trimmedC14 = tidiedC14.Substring(1, tidiedC14.Length - 1).Trim
                            MsgBox("text4 = " & trimmedC14)
                        Else
                            trimmedC14 = tidiedC14
                            MsgBox("text2 = " & tidiedC14)
                        End If
                        ' Looks at the last three characters to see whether the removed genre was
                        ' last. For example, "Action / Drama" leaves "Action /". Text shorter than
                        ' three characters is looked at whole.
                        Dim lastChars As String = Strings.Right(trimmedC14, 3)
                        Dim newC14 As String
                        If lastChars.Contains("/") Then
                            'remove " / " at the end
                            trimmedC14 = trimmedC14.Substring(0, trimmedC14.Length - 1).Trim
                            MsgBox("text4 = " & trimmedC14)
                        End If
                        ' Appends the clicked genre name unless the text already contains it.
                        ' Contains matches any substring, not only a whole genre name. For
                        ' example, "Action / Comedy" with "Horror" becomes "Action / Comedy /
                        ' Horror"; an empty text becomes "Horror".
                        newC14 = trimmedC14 & " / " & targetGenreName
                        If trimmedC14.Contains(targetGenreName) Then
                            newC14 = trimmedC14
                        ElseIf trimmedC14.Length = 0 Then
                            newC14 = targetGenreName
                        Else
                            newC14 = trimmedC14 & " / " & targetGenreName
                        End If
                        MsgBox("text6 = " & newC14)
                        ' The shared command already holds the UPDATE text and the transaction set
                        ' before the loop. Parameters are cleared after executing so the
                        ' collection is empty for the next use.
                        command.Parameters.AddWithValue("?c14", newC14)
                        command.Parameters.AddWithValue("?idMovie", selectedNodeId)
                        MsgBox(newC14 & "==" & selectedNodeId)
                        command.ExecuteNonQuery()
                        command.Parameters.Clear()
                        trans.Commit()
                        trans.Dispose()
                    End If
                Next

                ' The parent link is deleted in its own transaction, trans1, separate from the c14
                ' update.
                trans1 = MysqlConn.BeginTransaction()
                command.Transaction = trans1
                command.CommandText = "DELETE FROM genrelinkmovie WHERE idGenre = ?idGenre AND idMovie = ?idMovie"
                command.Connection = MysqlConn

                ' The parent node's tag is split at "|" to get the genre id. The parent's text was
                ' used above only to edit c14.
                Dim intM As Integer = TreeView1.SelectedNode.Parent.Tag.IndexOf("|")
                Dim parentGenreId As String = TreeView1.SelectedNode.Parent.Tag.Substring(0, intM)
                command.Parameters.AddWithValue("?idGenre", parentGenreId)
                command.Parameters.AddWithValue("?idMovie", selectedNodeId)
                command.ExecuteNonQuery()
                command.Parameters.Clear()

                trans1.Commit()
                trans1.Dispose()

                ' Adds the link to the clicked genre after the old link has been deleted, unless the
                ' movie already has it.
                Dim cmd As New MySqlCommand("INSERT INTO genrelinkmovie (idGenre,idMovie) SELECT ?idGenre, ?idMovie FROM DUAL WHERE NOT EXISTS (SELECT * FROM genrelinkmovie WHERE idGenre = ?idGenre AND idMovie = ?idMovie)", MysqlConn)
                ' ?idGenre and ?idMovie each appear twice in the SQL; one AddWithValue per name
                ' binds both places. This insert runs outside any transaction.
                cmd.Parameters.AddWithValue("?idGenre", targetGenreId)
                cmd.Parameters.AddWithValue("?idMovie", selectedNodeId)
                cmd.ExecuteNonQuery()

            End If
        End If

    End Sub

    Private Sub SsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs)

    End Sub
    ''' <summary>
    ''' Each click creates and shows a new, modeless settings form. Earlier instances stay open.
    ''' </summary>
    Private Sub ToolStripButton3_Click(sender As System.Object, e As System.EventArgs)
        Dim frmsettings1 As New frmSettings
        frmsettings1.Show()
    End Sub

    ''' <summary>
    ''' Appends to the existing combo items without clearing them, so each call adds the entries
    ''' again.
    ''' </summary>
    Private Sub fillCombo()
        ' Takes only path rows whose type is "movie", sorts them by strPath, and adds the path
        ' strings in one AddRange.
        cboMain.Items.AddRange(( _
        From row As DataRow In MysqlDtPath.Rows _
        Where CType(row.Item("type"), String) = "movie" _
        Order By row.Item("strPath") _
        Select CType(row.Item("strPath"), String)).ToArray() _
            )
        ' "Reset" is added after the sorted paths, so it is always the last item.
        cboMain.Items.Add("Reset")

    End Sub

End Class
