' Removes a genre, or one show's place in a genre, from the MySQL TV library shown in TreeView1,
' and prunes orphaned genre rows in a SQLite library. The MySQL delete rewrites each affected
' show's " / "-separated c08 genre text, deletes the matching genrelinktvshow rows, then reloads
' the in-memory tables and rebuilds the genre tree. The SQLite cleanups read the loaded
' DataTables. They delete genres linked to neither movies nor shows, then delete link rows whose
' genre id has no genre row, each pass in its own transaction. The sets routine only reports sets
' without movies in message boxes and changes nothing.
Imports MySql.Data.MySqlClient
Imports System.Data.SQLite
Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works from the selected node's Tag, whose text before the first "|" is an id. A "|SETS" tag
    ''' marks a genre node, so the id is a genre id. An "|ITEMS" tag marks a show under a genre
    ''' node, so the id is a show id. With no selection nothing happens. It uses the form's shared
    ''' command, command1, trans and trans1 with MysqlConn.
    ''' </summary>
    Private Sub DeleteMySQL_Frodo_Genres_TV()
        Try
            Dim genre As String
            Dim genre_id As String
            Dim Index As Integer
            If Not TreeView1.SelectedNode Is Nothing Then
                Dim tag As String
                tag = TreeView1.SelectedNode.Tag

                genre = TreeView1.SelectedNode.Text
                ' Lazy projection of each loaded show's id and c08 text. It is queried again for
                ' every link below, always against MysqlDtTVShow as loaded, not as updated.
                Dim tvShowList = From DataRow As DataRow In MysqlDtTVShow.Rows Select idShow = DataRow("idShow"), c08 = DataRow("c08")

                If tag.Contains("|SETS") Then
                    ' For tag "12|SETS", Index is 2 and genre_id is "12".
                    Index = tag.IndexOf("|")
                    genre_id = tag.Substring(0, Index)
                    ' One entry per show linked to this genre in the loaded link table.
                    Dim genreLinks = From DbRow As DataRow In MysqlDtGenreslinktvshow.Rows Where DbRow("idgenre") = genre_id Select idShow = DbRow("idshow"), gen_id = DbRow("idgenre")
                    ' All c08 rewrites for this genre share one transaction. Parameters are
                    ' cleared after each execute so the next show can add them again.
                    trans = MysqlConn.BeginTransaction()
                    command.Transaction = trans
                    command.CommandText = "UPDATE tvshow SET c08 = ?c08 WHERE idShow = ?idShow"
                    command.Connection = MysqlConn
                    For Each i In genreLinks
                        Dim idshow As String = i.idShow
                        Dim showGenres = From row In tvShowList Where row.idShow = idshow Select row.c08

                        For Each genreitem In showGenres
                            ' Worked example: c08 "Drama / Comedy / Horror" minus "Comedy" gives
                            ' "Drama /  / Horror", which the "/  /" replace turns into "Drama /
                            ' Horror". If the genre comes first, " / Drama" trims to "/ Drama" and
                            ' the leading slash is cut. If it comes last, "Drama / " trims to
                            ' "Drama /" and the trailing slash is cut. Only the whole name is
                            ' removed ("Dark Comedy" stays), without the tree's " (1 item)" suffix.
                            If genreitem.ToString.Length > 0 And genreitem.ToString.Contains("/") Then

                                Dim genreRemoved As String
                                ' Splits on the exact " / " separator and blanks the piece equal
                                ' to the node text, keeping the separators. The emptied slot is
                                ' what the "/  /" replace below collapses.
                                genreRemoved = String.Join(" / ", genreitem.ToString.Split(New String() {" / "}, StringSplitOptions.None).Select(Function(g) If(g = genre OrElse g & " (1 item)" = genre, "", g)))
                                Dim genreCollapsed As String
                                genreCollapsed = genreRemoved.Replace("/  /", "/").Trim

                                Dim firstChar As String
                                Dim withoutLeadingSlash As String
                                firstChar = genreCollapsed.Substring(0, 1)
                                If firstChar.Contains("/") Then
                                    withoutLeadingSlash = genreCollapsed.Substring(1, genreCollapsed.Length - 1).Trim
                                Else : withoutLeadingSlash = genreCollapsed
                                End If
                                Dim lastThreeChars, withoutTrailingSlash As String
                                lastThreeChars = withoutLeadingSlash.Substring(withoutLeadingSlash.Length - 3, 3)
                                If lastThreeChars.Contains("/") Then
                                    withoutTrailingSlash = withoutLeadingSlash.Substring(0, withoutLeadingSlash.Length - 1).Trim
                                Else : withoutTrailingSlash = withoutLeadingSlash
                                End If
                                command.Parameters.AddWithValue("?c08", withoutTrailingSlash)
                                command.Parameters.AddWithValue("?idShow", (i.idShow))
                                command.ExecuteNonQuery()
                                command.Parameters.Clear()
                            Else
                                command.Parameters.AddWithValue("?c08", Nothing)
                                command.Parameters.AddWithValue("?idShow", (i.idShow))
                                command.ExecuteNonQuery()
                                command.Parameters.Clear()
                            End If
                        Next
                    Next
                    trans.Commit()
                    trans.Dispose()

                    ' Link rows go in a second transaction, after the c08 rewrites are committed.
                    trans = MysqlConn.BeginTransaction
                    command.Transaction = trans
                    command.CommandText = "DELETE FROM genrelinktvshow WHERE idGenre = ?idGenre"
                    command.Connection = MysqlConn
                    command.Parameters.AddWithValue("?idGenre", genre_id)
                    command.ExecuteNonQuery()
                    command.Parameters.Clear()
                    trans.Commit()
                    trans.Dispose()
                    ' The genre row itself is deleted last, through CreateMySqlCommand, with the
                    ' id concatenated into the SQL text.
                    CreateMySqlCommand("DELETE FROM genre WHERE idGenre =" & genre_id, MysqlConn)
                End If
                If tag.Contains("|ITEMS") Then
                    Dim genre_name As String
                    ' For a show node the genre name comes from the parent genre node. genre_id
                    ' here holds the show id taken from this node's tag.
                    genre_name = TreeView1.SelectedNode.Parent.Text
                    Index = tag.IndexOf("|")
                    genre_id = tag.Substring(0, Index)


                    ' Selects the show whose idshow equals that id, together with its c08 text.
                    Dim showRows = From item As DataRow In MysqlDtTVShow.Rows Where item("idshow") = genre_id Select idShow = item("idshow"), genreshow = item("c08")

                    trans = MysqlConn.BeginTransaction()
                    command.Transaction = trans
                    command.CommandText = "UPDATE tvshow SET c08 = ?c08 WHERE idShow = ?idShow"
                    command.Connection = MysqlConn

                    For Each item In showRows
                        If item.ToString.Length > 0 And item.ToString.Contains("/") Then
                            Dim genreRemoved As String
                            ' Same removal as in the genre branch, applied to this show's c08 with
                            ' the parent genre's name.
                            genreRemoved = String.Join(" / ", item.genreshow.ToString.Split(New String() {" / "}, StringSplitOptions.None).Select(Function(g) If(g = genre_name OrElse g & " (1 item)" = genre_name, "", g)))
                            Dim genreCollapsed As String
                            genreCollapsed = genreRemoved.Replace("/  /", "/").Trim
                            Dim firstChar, withoutLeadingSlash As String
                            firstChar = genreCollapsed.Substring(0, 1)
                            If firstChar.Contains("/") Then
                                withoutLeadingSlash = genreCollapsed.Substring(1, genreCollapsed.Length - 1).Trim
                            Else : withoutLeadingSlash = genreCollapsed
                            End If
                            Dim lastThreeChars, withoutTrailingSlash As String
                            lastThreeChars = withoutLeadingSlash.Substring(withoutLeadingSlash.Length - 3, 3)
                            If lastThreeChars.Contains("/") Then
                                withoutTrailingSlash = withoutLeadingSlash.Substring(0, withoutLeadingSlash.Length - 1).Trim
                            Else : withoutTrailingSlash = withoutLeadingSlash
                            End If
                            command.Parameters.AddWithValue("?c08", withoutTrailingSlash)
                            ' genre_id is the show id in this branch, so only that show is
                            ' updated.
                            command.Parameters.AddWithValue("?idShow", (genre_id))
                            command.ExecuteNonQuery()
                            command.Parameters.Clear()
                        Else
                            command.Parameters.AddWithValue("?c08", Nothing)
                            command.Parameters.AddWithValue("?idShow", (genre_id))
                            command.ExecuteNonQuery()
                            command.Parameters.Clear()
                        End If
                    Next
                    trans.Commit()
                    trans.Dispose()

                    trans1 = MysqlConn.BeginTransaction()
                    command1.Transaction = trans1
                    command1.CommandText = "DELETE FROM genrelinktvshow WHERE idGenre = ?idGenre AND idShow = ?idShow"
                    command1.Connection = MysqlConn
                    Dim parentIndex As Integer
                    ' The parent genre node's tag yields the genre id the same way. Only the link
                    ' between that genre and this show is deleted, and other shows keep the genre.
                    parentIndex = TreeView1.SelectedNode.Parent.Tag.IndexOf("|")
                    Dim parentGenreId As String
                    parentGenreId = TreeView1.SelectedNode.Parent.Tag.Substring(0, parentIndex)
                    command1.Parameters.AddWithValue("?idGenre", parentGenreId)
                    command1.Parameters.AddWithValue("?idShow", genre_id)
                    command1.ExecuteNonQuery()
                    command1.Parameters.Clear()
                    trans1.Commit()
                    trans1.Dispose()
                End If

                ' Both branches end here. The tables are reloaded, then
                ' clearAndRefillDataTables_TV and cleanOrphans_genres_Frodo_TV run before
                ' TreeView1 is cleared. The tree is refilled only when the saved TreeType is
                ' "GENRES", otherwise it stays empty.
                clearAndRefillDataTables_TV()
                cleanOrphans_genres_Frodo_TV()
                TreeView1.Nodes.Clear()
                If My.Settings.TreeType = "GENRES" Then
                    getAutocomplete_Genres_TV()
                    fillTreeView_Frodo_Genres_TV()
                End If

                tag = Nothing
                Index = Nothing
                genre_id = Nothing
            End If

        Catch ex As Exception
            ' Transactions committed before the failure stay committed. Only the step that threw
            ' is lost: disposing its open transaction rolls it back.
            MsgBox(ex.Message & "   " & ex.ToString)
            If trans IsNot Nothing Then trans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Inner-joins sets to movies by matching idSet with each movie's c18, then left-joins every
    ''' set to that result. It shows the counts and each empty set's id in message boxes and deletes
    ''' nothing.
    ''' </summary>
    Private Sub cleanOrphans_Sets_Frodo()
        Dim movieRowList = From movieRow As DataRow In MysqlDtMovies.Rows Select c18 = movieRow("c18"), c01 = movieRow("c01"), c08 = movieRow("c08")
        Dim setList = From DBRow As DataRow In MysqlDtSets.Rows Select idSet = DBRow("idset"), setName = DBRow("strSet")

        Dim setmoviejoin = From m In setList Join movieList In movieRowList On m.idSet Equals movieList.c18 Select m.idSet, m.setName, movieList.c18
        MsgBox("setmoviejoin = " & setmoviejoin.Count)
        Dim leftjoin = From sets In setList Group Join movies In setmoviejoin On movies.idSet Equals sets.idSet Into g = Group From joined In g.DefaultIfEmpty
        MsgBox("leftjoin = " & leftjoin.Count)
        ' joined is Nothing for a set with no movie, so the null-conditional yields Nothing and
        ' the set is selected.
        Dim emptyset = From l In leftjoin Where String.IsNullOrWhiteSpace(l.joined?.c18) Select l.sets
        MsgBox("emptyset = " & emptyset.Count)
        For Each e In emptyset
            MsgBox(e.idSet)
        Next

    End Sub

    ''' <summary>
    ''' Decides what to delete from the loaded DataTables, not by querying SQLite. A failure shows a
    ''' message box, and a pass already committed stays committed.
    ''' </summary>
    Private Sub cleanOrphans_genres_Frodo_SQLite()
        Try
            Dim command As SQLiteCommand = New SQLiteCommand
            Dim genreList0 = From DBRow As DataRow In MysqlDtGenres.Rows Order By DBRow("idgenre") Select idgenre = DBRow("idgenre"), value = DBRow("strGenre")
            Dim genreMovieList0 = From DbRow As DataRow In MysqlDtGenreslinkmovie.Rows Select idgenre = DbRow("idgenre"), idmovie = DbRow("idmovie")
            ' One row per genre with g2 Nothing when no movie links it, otherwise one row per
            ' movie link.
            Dim genremovieleftjoin = From g In genreList0 Group Join gm In genreMovieList0 On gm.idgenre Equals g.idgenre Into g1 = Group From g2 In g1.DefaultIfEmpty
            ' g2 is Nothing for a genre with no link, so the null-conditional yields Nothing and
            ' the genre is selected unless a TV show uses it.
            Dim emptygenreList = From l In genremovieleftjoin Where String.IsNullOrWhiteSpace(l?.g2?.idgenre) AndAlso MysqlDtGenreslinktvshow.Select("idGenre = " & l.g.idgenre).Length = 0 Select l.g

            ' The reverse join: one row per movie link, with g2 Nothing when its idgenre has no
            ' row in the genre table.
            Dim moviegenreleftjoin = From h In genreMovieList0 Group Join gn In genreList0 On h.idgenre Equals gn.idgenre Into h1 = Group From g2 In h1.DefaultIfEmpty
            Dim emptygenremovieList = From l In moviegenreleftjoin Where String.IsNullOrWhiteSpace(l?.g2?.idgenre) Select l.h

            Dim trans As SQLiteTransaction
            trans = SQLconnect.BeginTransaction()
            command.Transaction = trans
            ' First pass: delete every genre that neither movies nor shows link to.
            command.CommandText = "DELETE FROM genre WHERE idGenre = @idGenre"
            command.Connection = SQLconnect
            For Each i In emptygenreList
                command.Parameters.AddWithValue("@idGenre", i.idgenre)
                command.ExecuteNonQuery()
                command.Parameters.Clear()
            Next
            trans.Commit()
            trans.Dispose()

            trans = SQLconnect.BeginTransaction()
            command.Transaction = trans
            ' Second pass: delete all genrelinkmovie rows for each missing genre id. A repeated id
            ' just runs a delete that matches no rows.
            command.CommandText = "DELETE FROM genrelinkmovie WHERE idGenre = @idGenre"
            command.Connection = SQLconnect
            For Each i In emptygenremovieList
                command.Parameters.AddWithValue("@idGenre", i.idgenre)
                command.ExecuteNonQuery()
                command.Parameters.Clear()
            Next
            trans.Commit()
            trans.Dispose()

        Catch ex As Exception
            MsgBox(ex.Message & "   " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' This works the same way as the movie version, but against genrelinktvshow. The field named
    ''' idmovie is filled from idshow. Genres that movies use are kept.
    ''' </summary>
    Private Sub cleanOrphans_genres_Frodo_SQLite_TV()
        Try
            Dim command As SQLiteCommand = New SQLiteCommand
            Dim genreList0 = From DBRow As DataRow In MysqlDtGenres.Rows Order By DBRow("idgenre") Select idgenre = DBRow("idgenre"), value = DBRow("strGenre")
            ' The field named idmovie holds the show id here.
            Dim genreShowList0 = From DbRow As DataRow In MysqlDtGenreslinktvshow.Rows Select idgenre = DbRow("idgenre"), idmovie = DbRow("idshow")
            Dim genreshowleftjoin = From g In genreList0 Group Join gm In genreShowList0 On gm.idgenre Equals g.idgenre Into g1 = Group From g2 In g1.DefaultIfEmpty
            ' A genre counts as unused only when it has no show link and DataTable.Select finds no
            ' movie link for its id.
            Dim emptygenreList = From l In genreshowleftjoin Where String.IsNullOrWhiteSpace(l?.g2?.idgenre) AndAlso MysqlDtGenreslinkmovie.Select("idGenre = " & l.g.idgenre).Length = 0 Select l.g

            ' One row per show link, with g2 Nothing when the link's genre id is absent from the
            ' genre table.
            Dim showgenreleftjoin = From h In genreShowList0 Group Join gn In genreList0 On h.idgenre Equals gn.idgenre Into h1 = Group From g2 In h1.DefaultIfEmpty
            Dim emptygenreshowList = From l In showgenreleftjoin Where String.IsNullOrWhiteSpace(l?.g2?.idgenre) Select l.h

            Dim trans As SQLiteTransaction
            trans = SQLconnect.BeginTransaction()
            command.Transaction = trans
            ' First pass: remove genres unused by both shows and movies, committed before the link
            ' cleanup starts.
            command.CommandText = "DELETE FROM genre WHERE idGenre = @idGenre"
            command.Connection = SQLconnect
            For Each i In emptygenreList
                command.Parameters.AddWithValue("@idGenre", i.idgenre)
                command.ExecuteNonQuery()
                command.Parameters.Clear()
            Next
            trans.Commit()
            trans.Dispose()

            trans = SQLconnect.BeginTransaction()
            command.Transaction = trans
            ' Second pass: delete all genrelinktvshow rows carrying a genre id that has no genre
            ' row.
            command.CommandText = "DELETE FROM genrelinktvshow WHERE idGenre = @idGenre"
            command.Connection = SQLconnect
            For Each i In emptygenreshowList
                command.Parameters.AddWithValue("@idGenre", i.idgenre)
                command.ExecuteNonQuery()
                command.Parameters.Clear()
            Next
            trans.Commit()
            trans.Dispose()

        Catch ex As Exception
            MsgBox(ex.Message & "   " & ex.ToString)
        End Try
    End Sub
End Class
