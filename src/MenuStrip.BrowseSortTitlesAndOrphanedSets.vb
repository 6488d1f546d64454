' Rebuilds sort titles for movies and TV shows and unlinks movies from sets whose name contains
' "EMPTY", against either a MySQL or a SQLite database. Each sort-title routine first blanks the
' sort-title column for every row and reloads the in-memory table. Three passes then move a
' leading "The ", "A " or "An " to the end, each pass in its own committed transaction. The table
' is reloaded, and every row still without a sort title gets its plain title copied in. The set
' routines join the in-memory movie and set tables and clear idSet for matching movies.
Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form

#Region "FixSortTitle TV Sets"
    ''' <summary>
    ''' SQLite variant for TV shows: it writes c15 of tvshow through SQLconnect, reads rows back
    ''' through SQLiteAdapterTVShow into MysqlDtTVShow, and closes the connection at the end.
    ''' </summary>
    Private Sub fixSortTitle_SQLite_TV()
        ' Any open connection is closed and reopened, so the work always starts on a freshly
        ' opened connection.
        If SQLconnect.State <> ConnectionState.Closed Then SQLconnect.Close()
        SQLconnect.Open()

        ' Blanking c15 on every show makes every row a candidate below, so any existing sort
        ' titles are overwritten rather than kept.
        Dim clearCommand As New SQLite.SQLiteCommand("UPDATE tvshow SET c15 = Null", SQLconnect)
        clearCommand.ExecuteNonQuery()

        ' The table is cleared before Fill so the reload replaces rows instead of merging with
        ' stale ones, and every c15 now reads as DBNull.
        MysqlDtTVShow.Rows.Clear()
        SQLiteAdapterTVShow.Fill(MysqlDtTVShow)

        Dim updateCommand As New SQLite.SQLiteCommand
        Dim command2 As New SQLite.SQLiteCommand

        ' The query is deferred and runs again at each For Each over MysqlDtTVShow. The table is
        ' not refilled between the three prefix passes, so each pass walks every show. A title can
        ' match at most one of "THE ", "A " and "AN ", so no show is written twice.
        Dim showsWithoutSortTitle = (From showRow As DataRow In MysqlDtTVShow.Rows Where IsDBNull(showRow("c15")) Select idShow = showRow!idShow, movieTitle = showRow!c00)

#Region "Fix the Sort Title for The"
        Dim trans3 As SQLite.SQLiteTransaction

        ' Each prefix pass commits its own transaction, so a failure in a later pass leaves
        ' earlier passes' updates in place.
        trans3 = SQLconnect.BeginTransaction()
        updateCommand.Transaction = trans3
        updateCommand.CommandText = "UPDATE tvshow SET c15 = @c15 WHERE idShow = @idShow"
        updateCommand.Connection = SQLconnect

        For Each row In showsWithoutSortTitle
            Dim title As String = row.movieTitle
            Dim titleLength As Integer = title.Length

            ' The length check keeps Substring(0, 4) from throwing on titles shorter than four
            ' characters.
            If titleLength >= 4 Then
                Dim firstFour As String = title.Substring(0, 4)
                ' Comparing in upper case makes the match case-insensitive. For example, "The
                ' Wire" gives "Wire, The", and "Theatre" does not match because its fourth
                ' character is not a space.
                If 0 = firstFour.ToUpper.IndexOf("THE ") Then
                    Dim sortTitle As String = title.Substring(4, titleLength - 4).Trim + ", The"
                    updateCommand.Parameters.AddWithValue("@c15", sortTitle)
                    updateCommand.Parameters.AddWithValue("@idShow", row.idShow)
                    updateCommand.ExecuteNonQuery()
                    ' Parameters are cleared after each execution so the next row can add @c15 and
                    ' @idShow again without duplicates.
                    updateCommand.Parameters.Clear()
                End If
            End If
        Next
        trans3.Commit()
        trans3.Dispose()

#End Region

#Region "Fix the Sort Title for A"
        Dim trans2 As SQLite.SQLiteTransaction

        trans2 = SQLconnect.BeginTransaction()
        updateCommand.Transaction = trans2
        updateCommand.CommandText = "UPDATE tvshow SET c15 = @c15 WHERE idShow = @idShow"
        updateCommand.Connection = SQLconnect

        For Each row In showsWithoutSortTitle
            Dim title As String = row.movieTitle
            Dim titleLength As Integer = title.Length

            If titleLength >= 2 Then
                Dim firstTwo As String = title.Substring(0, 2)
                ' "A Team" gives "Team, A", while "Alf" and a one-character "A" are skipped, the
                ' latter by the length check.
                If 0 = firstTwo.ToUpper.IndexOf("A ") Then
                    Dim sortTitle As String = title.Substring(2, titleLength - 2).Trim + ", A"
                    updateCommand.Parameters.AddWithValue("@c15", sortTitle)
                    updateCommand.Parameters.AddWithValue("@idShow", row.idShow)
                    updateCommand.ExecuteNonQuery()
                    updateCommand.Parameters.Clear()
                End If
            End If
        Next
        trans2.Commit()
        trans2.Dispose()
#End Region

#Region "Fix the Sort Title for An"
        Dim trans As SQLite.SQLiteTransaction

        trans = SQLconnect.BeginTransaction()
        updateCommand.Transaction = trans
        updateCommand.CommandText = "UPDATE tvshow SET c15 = @c15 WHERE idShow = @idShow"
        updateCommand.Connection = SQLconnect

        For Each row In showsWithoutSortTitle
            Dim title As String = row.movieTitle
            Dim titleLength As Integer = title.Length

            If titleLength >= 3 Then
                Dim firstThree As String = title.Substring(0, 3)
                ' "An Idiot Abroad" gives "Idiot Abroad, An", while "Angel" is skipped because its
                ' third character is not a space.
                If 0 = firstThree.ToUpper.IndexOf("AN ") Then
                    Dim sortTitle As String = title.Substring(3, titleLength - 3).Trim + ", An"
                    updateCommand.Parameters.AddWithValue("@c15", sortTitle)
                    updateCommand.Parameters.AddWithValue("@idShow", row.idShow)
                    updateCommand.ExecuteNonQuery()
                    updateCommand.Parameters.Clear()
                End If
            End If
        Next
        trans.Commit()
        trans.Dispose()

        ' The refill picks up the sort titles written above, so the next query sees only shows
        ' that matched no article.
        MysqlDtTVShow.Rows.Clear()
        SQLiteAdapterTVShow.Fill(MysqlDtTVShow)
#End Region

#Region "Copy Title to Sort Title"
        ' Shows with no leading article get their title unchanged as the sort title, so c15 ends
        ' up non-null for every show.
        Dim showsLeftWithoutSortTitle = (From showRow As DataRow In MysqlDtTVShow.Rows Where IsDBNull(showRow("c15")) Select idShow = showRow!idShow, movieTitle = showRow!c00)

        trans = SQLconnect.BeginTransaction()
        updateCommand.Transaction = trans
        updateCommand.CommandText = "UPDATE tvshow SET c15 = @c15 WHERE idShow = @idShow"
        updateCommand.Connection = SQLconnect

        For Each row In showsLeftWithoutSortTitle
            updateCommand.Parameters.AddWithValue("@c15", row.movieTitle)
            updateCommand.Parameters.AddWithValue("@idShow", row.idShow)
            updateCommand.ExecuteNonQuery()
            updateCommand.Parameters.Clear()
        Next
        trans.Commit()
        trans.Dispose()
#End Region

        ' The final refill leaves MysqlDtTVShow matching the database before the connection is
        ' closed.
        MysqlDtTVShow.Rows.Clear()
        SQLiteAdapterTVShow.Fill(MysqlDtTVShow)
        SQLconnect.Close()

    End Sub

#End Region

#Region "FixSortTitle Movies"
    ''' <summary>
    ''' Same steps for movies on MySQL: c10 of movie is rebuilt through MysqlConn and
    ''' MySqlDataAdapterMovie. Unlike the SQLite variant, this routine opens the connection only if
    ''' it is closed and leaves it open.
    ''' </summary>
    Private Sub fixSortTitle()
        If MysqlConn.State = ConnectionState.Closed Then MysqlConn.Open()

        ' One command object serves both the initial blanking and every later update, which
        ' replaces its CommandText.
        Dim sortTitleCommand As New MySql.Data.MySqlClient.MySqlCommand("UPDATE movie SET c10 = Null", MysqlConn)
        sortTitleCommand.ExecuteNonQuery()

        MysqlDtMovies.Rows.Clear()
        MySqlDataAdapterMovie.Fill(MysqlDtMovies)

        Dim moviesWithoutSortTitle = (From movieRow As DataRow In MysqlDtMovies.Rows Where IsDBNull(movieRow("c10")) _
                            Select idMovie = movieRow!idMovie, movieTitle = movieRow!c00)

#Region "Fix the Sort Title for The"
        ' trans and trans1 are shared with the other MySQL routines; each is committed and
        ' disposed before it is reused.
        trans = MysqlConn.BeginTransaction()
        sortTitleCommand.Transaction = trans
        sortTitleCommand.CommandText = "UPDATE movie SET c10 = ?c10 WHERE idMovie = ?idMovie"
        sortTitleCommand.Connection = MysqlConn
        For Each row In moviesWithoutSortTitle
            Dim title As String = row.movieTitle
            Dim titleLength As Integer = title.Length

            ' Title "The Matrix" (length 10) yields Substring(4, 6) = "Matrix", stored as "Matrix,
            ' The".
            If titleLength >= 4 Then
                Dim firstFour As String = title.Substring(0, 4)
                If 0 = firstFour.ToUpper.IndexOf("THE ") Then
                    Dim sortTitle As String = title.Substring(4, titleLength - 4).Trim + ", The"
                    sortTitleCommand.Parameters.AddWithValue("?c10", sortTitle)
                    sortTitleCommand.Parameters.AddWithValue("?idMovie", row.idMovie)
                    sortTitleCommand.ExecuteNonQuery()
                    sortTitleCommand.Parameters.Clear()
                End If
            End If
        Next
        trans.Commit()
        trans.Dispose()
#End Region

#Region "Fix the Sort Title for A"
        trans1 = MysqlConn.BeginTransaction()
        sortTitleCommand.Transaction = trans1
        sortTitleCommand.CommandText = "UPDATE movie SET c10 = ?c10 WHERE idMovie = ?idMovie"
        sortTitleCommand.Connection = MysqlConn
        For Each row In moviesWithoutSortTitle
            Dim title As String = row.movieTitle
            Dim titleLength As Integer = title.Length

            If titleLength >= 2 Then
                Dim firstTwo As String = title.Substring(0, 2)
                ' Only an "A" followed by a space matches, so "Alien" keeps its title until the
                ' copy pass.
                If 0 = firstTwo.ToUpper.IndexOf("A ") Then
                    Dim sortTitle As String = title.Substring(2, titleLength - 2).Trim + ", A"
                    sortTitleCommand.Parameters.AddWithValue("?c10", sortTitle)
                    sortTitleCommand.Parameters.AddWithValue("?idMovie", row.idMovie)
                    sortTitleCommand.ExecuteNonQuery()
                    sortTitleCommand.Parameters.Clear()
                End If
            End If
        Next
        trans1.Commit()
        trans1.Dispose()
#End Region

#Region "Fix the Sort Title for An"
        trans = MysqlConn.BeginTransaction()
        sortTitleCommand.Transaction = trans
        sortTitleCommand.CommandText = "UPDATE movie SET c10 = ?c10 WHERE idMovie = ?idMovie"
        sortTitleCommand.Connection = MysqlConn
        For Each row In moviesWithoutSortTitle
            Dim title As String = row.movieTitle
            Dim titleLength As Integer = title.Length

            If titleLength >= 3 Then
                Dim firstThree As String = title.Substring(0, 3)
                If 0 = firstThree.ToUpper.IndexOf("AN ") Then
                    Dim sortTitle As String = title.Substring(3, titleLength - 3).Trim + ", An"
                    sortTitleCommand.Parameters.AddWithValue("?c10", sortTitle)
                    sortTitleCommand.Parameters.AddWithValue("?idMovie", row.idMovie)
                    sortTitleCommand.ExecuteNonQuery()
                    sortTitleCommand.Parameters.Clear()
                End If
            End If
        Next
        trans.Commit()
        trans.Dispose()

        ' Refilling here lets the next query exclude movies that already received an article-based
        ' sort title.
        MysqlDtMovies.Rows.Clear()
        MySqlDataAdapterMovie.Fill(MysqlDtMovies)
#End Region

#Region "Copy Title to Sort Title"
        ' Every remaining movie gets c10 equal to its c00 title, so c10 ends up non-null for every
        ' movie.
        Dim moviesLeftWithoutSortTitle = (From movieRow As DataRow In MysqlDtMovies.Rows Where IsDBNull(movieRow("c10")) Select idMovie = movieRow!idMovie, movieTitle = movieRow!c00)

        trans = MysqlConn.BeginTransaction()
        sortTitleCommand.Transaction = trans
        sortTitleCommand.CommandText = "UPDATE movie SET c10 = ?c10 WHERE idMovie = ?idMovie"
        sortTitleCommand.Connection = MysqlConn

        For Each row In moviesLeftWithoutSortTitle
            sortTitleCommand.Parameters.AddWithValue("?c10", row.movieTitle)
            sortTitleCommand.Parameters.AddWithValue("?idMovie", row.idMovie)
            sortTitleCommand.ExecuteNonQuery()
            sortTitleCommand.Parameters.Clear()
        Next
        trans.Commit()
        trans.Dispose()
#End Region

        MysqlDtMovies.Rows.Clear()
        MySqlDataAdapterMovie.Fill(MysqlDtMovies)

    End Sub

#End Region

#Region "FixSortTitle TV Sets"
    ''' <summary>
    ''' MySQL variant of the TV-show rebuild: same passes as the SQLite one, but it uses ?-prefixed
    ''' parameters on MysqlConn and leaves the connection open.
    ''' </summary>
    Private Sub fixSortTitle_TV()

        If MysqlConn.State = ConnectionState.Closed Then MysqlConn.Open()

        ' Blanking c15 first forces every show through the article passes and the final copy.
        Dim sortTitleCommand As New MySql.Data.MySqlClient.MySqlCommand("UPDATE tvshow SET c15 = Null", MysqlConn)
        sortTitleCommand.ExecuteNonQuery()

        MysqlDtTVShow.Rows.Clear()
        ' This uses MySqlDataAdapterTVShow, the MySQL adapter for the TV table. The SQLite method uses
        ' SQLiteAdapterTVShow instead.
        MySqlDataAdapterTVShow.Fill(MysqlDtTVShow)

        ' Deferred like the other queries; each pass re-reads the same unrefreshed table, so each
        ' pass sees all shows.
        Dim showsWithoutSortTitle = (From showRow As DataRow In MysqlDtTVShow.Rows Where IsDBNull(showRow("c15")) Select idShow = showRow!idShow, movieTitle = showRow!c00)

#Region "Fix the Sort Title for The"
        trans = MysqlConn.BeginTransaction()
        sortTitleCommand.Transaction = trans
        sortTitleCommand.CommandText = "UPDATE tvshow SET c15 = ?c15 WHERE idShow = ?idShow"
        sortTitleCommand.Connection = MysqlConn
        For Each row In showsWithoutSortTitle
            Dim title As String = row.movieTitle
            Dim titleLength As Integer = title.Length

            ' Titles under four characters cannot start with "THE " and are skipped before
            ' Substring could throw.
            If titleLength >= 4 Then
                Dim firstFour As String = title.Substring(0, 4)
                If 0 = firstFour.ToUpper.IndexOf("THE ") Then
                    Dim sortTitle As String = title.Substring(4, titleLength - 4).Trim + ", The"
                    sortTitleCommand.Parameters.AddWithValue("?c15", sortTitle)
                    sortTitleCommand.Parameters.AddWithValue("?idShow", row.idShow)
                    sortTitleCommand.ExecuteNonQuery()
                    sortTitleCommand.Parameters.Clear()
                End If
            End If
        Next
        trans.Commit()
        trans.Dispose()
#End Region

#Region "Fix the Sort Title for A"
        trans1 = MysqlConn.BeginTransaction()
        sortTitleCommand.Transaction = trans1
        sortTitleCommand.CommandText = "UPDATE tvshow SET c15 = ?c15 WHERE idShow = ?idShow"
        sortTitleCommand.Connection = MysqlConn
        For Each row In showsWithoutSortTitle
            Dim title As String = row.movieTitle
            Dim titleLength As Integer = title.Length

            If titleLength >= 2 Then
                Dim firstTwo As String = title.Substring(0, 2)
                If 0 = firstTwo.ToUpper.IndexOf("A ") Then
                    Dim sortTitle As String = title.Substring(2, titleLength - 2).Trim + ", A"
                    sortTitleCommand.Parameters.AddWithValue("?c15", sortTitle)
                    sortTitleCommand.Parameters.AddWithValue("?idShow", row.idShow)
                    sortTitleCommand.ExecuteNonQuery()
                    sortTitleCommand.Parameters.Clear()
                End If
            End If
        Next
        trans1.Commit()
        trans1.Dispose()
#End Region

#Region "Fix the Sort Title for An"
        trans = MysqlConn.BeginTransaction()
        sortTitleCommand.Transaction = trans
        sortTitleCommand.CommandText = "UPDATE tvshow SET c15 = ?c15 WHERE idShow = ?idShow"
        sortTitleCommand.Connection = MysqlConn
        For Each row In showsWithoutSortTitle
            Dim title As String = row.movieTitle
            Dim titleLength As Integer = title.Length

            ' An exact title "An " has length 3 and yields an empty remainder, so it is stored as
            ' ", An".
            If titleLength >= 3 Then
                Dim firstThree As String = title.Substring(0, 3)
                If 0 = firstThree.ToUpper.IndexOf("AN ") Then
                    Dim sortTitle As String = title.Substring(3, titleLength - 3).Trim + ", An"
                    sortTitleCommand.Parameters.AddWithValue("?c15", sortTitle)
                    sortTitleCommand.Parameters.AddWithValue("?idShow", row.idShow)
                    sortTitleCommand.ExecuteNonQuery()
                    sortTitleCommand.Parameters.Clear()
                End If
            End If
        Next
        trans.Commit()
        trans.Dispose()

        ' The refill separates shows that were given an article-based sort title from those that
        ' still need one.
        MysqlDtTVShow.Rows.Clear()
        MySqlDataAdapterTVShow.Fill(MysqlDtTVShow)
#End Region

#Region "Copy Title to Sort Title"
        ' This query runs on the refilled table, so only shows without a leading article reach the
        ' copy loop.
        Dim showsLeftWithoutSortTitle = (From showRow As DataRow In MysqlDtTVShow.Rows Where IsDBNull(showRow("c15")) Select idShow = showRow!idShow, movieTitle = showRow!c00)

        trans = MysqlConn.BeginTransaction()
        sortTitleCommand.Transaction = trans
        sortTitleCommand.CommandText = "UPDATE tvshow SET c15 = ?c15 WHERE idShow = ?idShow"
        sortTitleCommand.Connection = MysqlConn

        For Each row In showsLeftWithoutSortTitle
            sortTitleCommand.Parameters.AddWithValue("?c15", row.movieTitle)
            sortTitleCommand.Parameters.AddWithValue("?idShow", row.idShow)
            sortTitleCommand.ExecuteNonQuery()
            sortTitleCommand.Parameters.Clear()
        Next
        trans.Commit()
        trans.Dispose()
#End Region

        MysqlDtTVShow.Rows.Clear()
        MySqlDataAdapterTVShow.Fill(MysqlDtTVShow)

    End Sub

#End Region

#Region "Fix Orphaned Sets MySQL"
    ''' <summary>
    ''' Clears the set link for each movie whose joined set name contains "EMPTY" in any case. It
    ''' works from MysqlDtMovies and MysqlDtSets as last filled, since this routine does not refill
    ''' them.
    ''' </summary>
    Private Sub fixOrphanedSets()

        If MysqlConn.State = ConnectionState.Closed Then MysqlConn.Open()

        ' The Group Join followed by From over the group works as an inner join, so a movie whose
        ' idSet matches no set produces no row.
        Dim moviesInSets = From movieRow As DataRow In MysqlDtMovies.Rows _
                             Group Join joinedSetRow As DataRow In MysqlDtSets.Rows On movieRow("idSet") Equals joinedSetRow("idSet") Into SetRows = Group _
                             From setRow In SetRows _
                             Select movieTitle = movieRow!c00, idMovie = movieRow!idMovie, strSet = setRow!strSet

        ' All unlinking runs in one transaction, so the updates are committed together.
        trans = MysqlConn.BeginTransaction()
        command.Transaction = trans
        command.CommandText = "UPDATE movie SET idSet = Null WHERE idMovie = ?idMovie"
        command.Connection = MysqlConn
        For Each row In moviesInSets
            Dim setName As String = row.strSet
            ' The check is a case-insensitive substring test, so "Empty Set" matches, and so does
            ' "Nonempty" because "NONEMPTY" contains "EMPTY".
            If setName.ToUpper.Contains("EMPTY") Then
                command.Parameters.AddWithValue("?idMovie", row.idMovie)
                command.ExecuteNonQuery()
                command.Parameters.Clear()
            End If
        Next
        trans.Commit()
        trans.Dispose()

    End Sub

#End Region

#Region "Fix Orphaned Sets SQLite"
    ''' <summary>
    ''' SQLite variant of the set unlinking: the movie ids come from the same in-memory tables as
    ''' the MySQL routine, and the update runs on SQLconnect, which is reopened first and left open.
    ''' </summary>
    Private Sub fixOrphanedSets_SQLite()
        If SQLconnect.State <> ConnectionState.Closed Then SQLconnect.Close()
        SQLconnect.Open()
        Dim updateCommand As New SQLite.SQLiteCommand

        ' Movies whose idSet matches no row in MysqlDtSets drop out of the join and are never
        ' updated.
        Dim moviesInSets = From movieRow As DataRow In MysqlDtMovies.Rows _
                             Group Join joinedSetRow As DataRow In MysqlDtSets.Rows On movieRow("idSet") Equals joinedSetRow("idSet") Into SetRows = Group _
                             From setRow In SetRows _
                             Select idMovie = movieRow!idMovie, movieTitle = movieRow!c00, strSet = setRow!strSet

        Dim trans As SQLite.SQLiteTransaction

        trans = SQLconnect.BeginTransaction()
        updateCommand.Transaction = trans
        updateCommand.CommandText = "UPDATE movie SET idSet = Null WHERE idMovie = @idMovie"
        updateCommand.Connection = SQLconnect
        ' Each movie row produces at most one joined row per set with that idSet, and the update
        ' only sets idSet to Null, so a repeated match changes nothing more.
        For Each row In moviesInSets
            Dim setName As String = row.strSet
            If setName.ToUpper.Contains("EMPTY") Then
                updateCommand.Parameters.AddWithValue("@idMovie", row.idMovie)
                updateCommand.ExecuteNonQuery()
                updateCommand.Parameters.Clear()
            End If
        Next
        trans.Commit()
        trans.Dispose()
    End Sub

#End Region

End Class
