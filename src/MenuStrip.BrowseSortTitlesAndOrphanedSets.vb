Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form

#Region "FixSortTitle TV Sets"
    ''' <summary>
    ''' Rebuilds every TV show sort title (c15) in the SQLite library. All sort titles are wiped
    ''' first, then "The", "A" and "An" titles are rewritten, and every other show gets its plain
    ''' title copied.
    ''' </summary>
    Private Sub fixSortTitle_SQLite_TV()
        ' The connection is always closed and reopened, so the method starts from a fresh open
        ' whatever state it was left in, and it closes the connection again at the end.
        If SQLconnect.State <> ConnectionState.Closed Then SQLconnect.Close()
        SQLconnect.Open()

        ' Clearing every sort title first means no stale value survives, and every row is rebuilt
        ' only from its current title.
        Dim command1 As New SQLite.SQLiteCommand("UPDATE tvshow SET c15 = Null", SQLconnect)
        command1.ExecuteNonQuery()

        MysqlDtTVShow.Rows.Clear()
        ' The table is reloaded so the query below runs against the rows as they are after the
        ' reset.
        myAdapter12.Fill(MysqlDtTVShow)

        Dim command As New SQLite.SQLiteCommand
        Dim command2 As New SQLite.SQLiteCommand

        ' This query is deferred, so each For Each below runs it again over the in-memory table.
        ' That table is not reloaded between the three article passes.
        Dim resultTV = (From myRows2 As DataRow In MysqlDtTVShow.Rows Where IsDBNull(myRows2("c15")) Select idShow = myRows2!idShow, movieTitle = myRows2!c00)

#Region "Fix the Sort Title for The"
        Dim trans3 As SQLite.SQLiteTransaction

        ' Each pass runs in its own transaction, so the updates of one pass are committed
        ' together.
        trans3 = SQLconnect.BeginTransaction()
        command.Transaction = trans3
        command.CommandText = "UPDATE tvshow SET c15 = @c15 WHERE idShow = @idShow"
        command.Connection = SQLconnect

        For Each row In resultTV
            Dim str As String = row.movieTitle
            Dim theLength As Integer = str.Length

            ' The guard keeps Substring(0, 4) from throwing on titles shorter than the prefix.
            If theLength >= 4 Then
                Dim firstFour As String = str.Substring(0, 4)
                ' The comparison is case-insensitive, and the trailing space means a word like
                ' "Theory" does not match.
                If 0 = firstFour.ToUpper.IndexOf("THE ") Then
                    ' For example, "The Wire" has length 8, so Substring(4, 4) gives "Wire" and
                    ' the result is "Wire, The". Trim removes extra spaces after the article.
                    Dim newTitle As String = str.Substring(4, theLength - 4).Trim + ", The"
                    command.Parameters.AddWithValue("@c15", newTitle)
                    command.Parameters.AddWithValue("@idShow", row.idShow)
                    command.ExecuteNonQuery()
                    ' AddWithValue appends to the collection, so the parameters must be cleared
                    ' after each row or the names would repeat on the next row.
                    command.Parameters.Clear()
                End If
            End If
        Next
        trans3.Commit()
        trans3.Dispose()

#End Region

#Region "Fix the Sort Title for A"
        Dim trans2 As SQLite.SQLiteTransaction

        trans2 = SQLconnect.BeginTransaction()
        command.Transaction = trans2
        command.CommandText = "UPDATE tvshow SET c15 = @c15 WHERE idShow = @idShow"
        command.Connection = SQLconnect

        For Each row In resultTV
            Dim str As String = row.movieTitle
            Dim theLength As Integer = str.Length

            If theLength >= 2 Then
                Dim firstTwo As String = str.Substring(0, 2)
                ' Only "A" followed by a space matches. "An ..." has "N" as its second character,
                ' so it is left to the "An" pass and no title is rewritten twice.
                If 0 = firstTwo.ToUpper.IndexOf("A ") Then
                    ' For example, "A Team" becomes "Team, A".
                    Dim newTitle As String = str.Substring(2, theLength - 2).Trim + ", A"
                    command.Parameters.AddWithValue("@c15", newTitle)
                    command.Parameters.AddWithValue("@idShow", row.idShow)
                    command.ExecuteNonQuery()
                    command.Parameters.Clear()
                End If
            End If
        Next
        trans2.Commit()
        trans2.Dispose()
#End Region

#Region "Fix the Sort Title for An"
        Dim trans As SQLite.SQLiteTransaction

        trans = SQLconnect.BeginTransaction()
        command.Transaction = trans
        command.CommandText = "UPDATE tvshow SET c15 = @c15 WHERE idShow = @idShow"
        command.Connection = SQLconnect

        For Each row In resultTV
            Dim str As String = row.movieTitle
            Dim theLength As Integer = str.Length

            If theLength >= 3 Then
                Dim firstThree As String = str.Substring(0, 3)
                If 0 = firstThree.ToUpper.IndexOf("AN ") Then
                    ' For example, "An Island" has length 9, so Substring(3, 6) gives "Island" and
                    ' the result is "Island, An".
                    Dim newTitle As String = str.Substring(3, theLength - 3).Trim + ", An"
                    command.Parameters.AddWithValue("@c15", newTitle)
                    command.Parameters.AddWithValue("@idShow", row.idShow)
                    command.ExecuteNonQuery()
                    command.Parameters.Clear()
                End If
            End If
        Next
        trans.Commit()
        trans.Dispose()

        ' This reload lets the copy query below see the sort titles the article passes just wrote.
        MysqlDtTVShow.Rows.Clear()
        myAdapter12.Fill(MysqlDtTVShow)
#End Region

#Region "Copy Title to Sort Title"
        ' This pass is meant to fill each remaining show without an article sort title with its
        ' unchanged title.
        Dim resultCopyTitle = (From myRows2 As DataRow In MysqlDtTVShow.Rows Where IsDBNull(myRows2("c15")) Select idShow = myRows2!idShow, movieTitle = myRows2!c00)

        trans = SQLconnect.BeginTransaction()
        command.Transaction = trans
        command.CommandText = "UPDATE tvshow SET c15 = @c15 WHERE idShow = @idShow"
        command.Connection = SQLconnect

        For Each row In resultCopyTitle
            command.Parameters.AddWithValue("@c15", row.movieTitle)
            command.Parameters.AddWithValue("@idShow", row.idShow)
            command.ExecuteNonQuery()
            command.Parameters.Clear()
        Next
        trans.Commit()
        trans.Dispose()
#End Region

        ' The final reload leaves the in-memory table matching what was just committed.
        MysqlDtTVShow.Rows.Clear()
        myAdapter12.Fill(MysqlDtTVShow)
        SQLconnect.Close()

    End Sub

#End Region

#Region "FixSortTitle Movies"
    ''' <summary>
    ''' This is the MySQL version of the same rebuild, for movie sort titles (c10). It uses the same
    ''' reset, the three article passes, and the copy pass.
    ''' </summary>
    Private Sub fixSortTitle()
        ' The connection is opened only if it is closed, and it is left open when the method
        ' returns.
        If MysqlConn.State = ConnectionState.Closed Then MysqlConn.Open()

        Dim command1 As New MySql.Data.MySqlClient.MySqlCommand("UPDATE movie SET c10 = Null", MysqlConn)
        command1.ExecuteNonQuery()

        MysqlDtMovies.Rows.Clear()
        MySqlDataAdapter1.Fill(MysqlDtMovies)

        Dim resultMovies = (From myRows2 As DataRow In MysqlDtMovies.Rows Where IsDBNull(myRows2("c10")) _
                            Select idMovie = myRows2!idMovie, movieTitle = myRows2!c00)

#Region "Fix the Sort Title for The"
        ' The class-level transaction fields are reused here and in the other MySQL methods, so
        ' only one of these methods may run at a time.
        trans = MysqlConn.BeginTransaction()
        command1.Transaction = trans
        ' The same command first ran the reset statement, and its text and parameters are replaced
        ' here for the per-row update.
        command1.CommandText = "UPDATE movie SET c10 = ?c10 WHERE idMovie = ?idMovie"
        command1.Connection = MysqlConn
        For Each row In resultMovies
            Dim str As String = row.movieTitle
            Dim theLength As Integer = str.Length

            ' This uses the same prefix rule as the SQLite pass. A title shorter than four
            ' characters is skipped instead of throwing.
            If theLength >= 4 Then
                Dim firstFour As String = str.Substring(0, 4)
                If 0 = firstFour.ToUpper.IndexOf("THE ") Then
                    Dim newTitle As String = str.Substring(4, theLength - 4).Trim + ", The"
                    command1.Parameters.AddWithValue("?c10", newTitle)
                    command1.Parameters.AddWithValue("?idMovie", row.idMovie)
                    command1.ExecuteNonQuery()
                    command1.Parameters.Clear()
                End If
            End If
        Next
        trans.Commit()
        trans.Dispose()
#End Region

#Region "Fix the Sort Title for A"
        trans1 = MysqlConn.BeginTransaction()
        command1.Transaction = trans1
        command1.CommandText = "UPDATE movie SET c10 = ?c10 WHERE idMovie = ?idMovie"
        command1.Connection = MysqlConn
        For Each row In resultMovies
            Dim str As String = row.movieTitle
            Dim theLength As Integer = str.Length

            If theLength >= 2 Then
                Dim firstTwo As String = str.Substring(0, 2)
                If 0 = firstTwo.ToUpper.IndexOf("A ") Then
                    Dim newTitle As String = str.Substring(2, theLength - 2).Trim + ", A"
                    command1.Parameters.AddWithValue("?c10", newTitle)
                    command1.Parameters.AddWithValue("?idMovie", row.idMovie)
                    command1.ExecuteNonQuery()
                    command1.Parameters.Clear()
                End If
            End If
        Next
        trans1.Commit()
        trans1.Dispose()
#End Region

#Region "Fix the Sort Title for An"
        trans = MysqlConn.BeginTransaction()
        command1.Transaction = trans
        command1.CommandText = "UPDATE movie SET c10 = ?c10 WHERE idMovie = ?idMovie"
        command1.Connection = MysqlConn
        For Each row In resultMovies
            Dim str As String = row.movieTitle
            Dim theLength As Integer = str.Length

            If theLength >= 3 Then
                Dim firstThree As String = str.Substring(0, 3)
                If 0 = firstThree.ToUpper.IndexOf("AN ") Then
                    Dim newTitle As String = str.Substring(3, theLength - 3).Trim + ", An"
                    command1.Parameters.AddWithValue("?c10", newTitle)
                    command1.Parameters.AddWithValue("?idMovie", row.idMovie)
                    command1.ExecuteNonQuery()
                    command1.Parameters.Clear()
                End If
            End If
        Next
        trans.Commit()
        trans.Dispose()

        MysqlDtMovies.Rows.Clear()
        MySqlDataAdapter1.Fill(MysqlDtMovies)
#End Region

#Region "Copy Title to Sort Title"
        Dim resultCopyTitle = (From myRows2 As DataRow In MysqlDtMovies.Rows Where IsDBNull(myRows2("c10")) Select idMovie = myRows2!idMovie, movieTitle = myRows2!c00)

        trans = MysqlConn.BeginTransaction()
        command1.Transaction = trans
        command1.CommandText = "UPDATE movie SET c10 = ?c10 WHERE idMovie = ?idMovie"
        command1.Connection = MysqlConn

        For Each row In resultCopyTitle
            command1.Parameters.AddWithValue("?c10", row.movieTitle)
            command1.Parameters.AddWithValue("?idMovie", row.idMovie)
            command1.ExecuteNonQuery()
            command1.Parameters.Clear()
        Next
        trans.Commit()
        trans.Dispose()
#End Region

        MysqlDtMovies.Rows.Clear()
        MySqlDataAdapter1.Fill(MysqlDtMovies)

    End Sub

#End Region

#Region "FixSortTitle TV Sets"
    ''' <summary>
    ''' This is the MySQL version of the TV show sort-title rebuild on tvshow.c15, and it follows
    ''' the same order of steps as the movie version.
    ''' </summary>
    Private Sub fixSortTitle_TV()

        If MysqlConn.State = ConnectionState.Closed Then MysqlConn.Open()

        Dim command1 As New MySql.Data.MySqlClient.MySqlCommand("UPDATE tvshow SET c15 = Null", MysqlConn)
        command1.ExecuteNonQuery()

        MysqlDtTVShow.Rows.Clear()
        ' This uses MySqlDataAdapter12, the MySQL adapter for the TV table. The SQLite method uses
        ' myAdapter12 instead.
        MySqlDataAdapter12.Fill(MysqlDtTVShow)

        Dim resultTV = (From myRows2 As DataRow In MysqlDtTVShow.Rows Where IsDBNull(myRows2("c15")) Select idShow = myRows2!idShow, movieTitle = myRows2!c00)

#Region "Fix the Sort Title for The"
        trans = MysqlConn.BeginTransaction()
        command1.Transaction = trans
        command1.CommandText = "UPDATE tvshow SET c15 = ?c15 WHERE idShow = ?idShow"
        command1.Connection = MysqlConn
        For Each row In resultTV
            Dim str As String = row.movieTitle
            Dim theLength As Integer = str.Length

            If theLength >= 4 Then
                Dim firstFour As String = str.Substring(0, 4)
                If 0 = firstFour.ToUpper.IndexOf("THE ") Then
                    Dim newTitle As String = str.Substring(4, theLength - 4).Trim + ", The"
                    command1.Parameters.AddWithValue("?c15", newTitle)
                    command1.Parameters.AddWithValue("?idShow", row.idShow)
                    command1.ExecuteNonQuery()
                    command1.Parameters.Clear()
                End If
            End If
        Next
        trans.Commit()
        trans.Dispose()
#End Region

#Region "Fix the Sort Title for A"
        trans1 = MysqlConn.BeginTransaction()
        command1.Transaction = trans1
        command1.CommandText = "UPDATE tvshow SET c15 = ?c15 WHERE idShow = ?idShow"
        command1.Connection = MysqlConn
        For Each row In resultTV
            Dim str As String = row.movieTitle
            Dim theLength As Integer = str.Length

            If theLength >= 2 Then
                Dim firstTwo As String = str.Substring(0, 2)
                If 0 = firstTwo.ToUpper.IndexOf("A ") Then
                    Dim newTitle As String = str.Substring(2, theLength - 2).Trim + ", A"
                    command1.Parameters.AddWithValue("?c15", newTitle)
                    command1.Parameters.AddWithValue("?idShow", row.idShow)
                    command1.ExecuteNonQuery()
                    command1.Parameters.Clear()
                End If
            End If
        Next
        trans1.Commit()
        trans1.Dispose()
#End Region

#Region "Fix the Sort Title for An"
        trans = MysqlConn.BeginTransaction()
        command1.Transaction = trans
        command1.CommandText = "UPDATE tvshow SET c15 = ?c15 WHERE idShow = ?idShow"
        command1.Connection = MysqlConn
        For Each row In resultTV
            Dim str As String = row.movieTitle
            Dim theLength As Integer = str.Length

            If theLength >= 3 Then
                Dim firstThree As String = str.Substring(0, 3)
                If 0 = firstThree.ToUpper.IndexOf("AN ") Then
                    Dim newTitle As String = str.Substring(3, theLength - 3).Trim + ", An"
                    command1.Parameters.AddWithValue("?c15", newTitle)
                    command1.Parameters.AddWithValue("?idShow", row.idShow)
                    command1.ExecuteNonQuery()
                    command1.Parameters.Clear()
                End If
            End If
        Next
        trans.Commit()
        trans.Dispose()

        MysqlDtTVShow.Rows.Clear()
        MySqlDataAdapter12.Fill(MysqlDtTVShow)
#End Region

#Region "Copy Title to Sort Title"
        Dim resultCopyTitle = (From myRows2 As DataRow In MysqlDtTVShow.Rows Where IsDBNull(myRows2("c15")) Select idShow = myRows2!idShow, movieTitle = myRows2!c00)

        trans = MysqlConn.BeginTransaction()
        command1.Transaction = trans
        command1.CommandText = "UPDATE tvshow SET c15 = ?c15 WHERE idShow = ?idShow"
        command1.Connection = MysqlConn

        For Each row In resultCopyTitle
            command1.Parameters.AddWithValue("?c15", row.movieTitle)
            command1.Parameters.AddWithValue("?idShow", row.idShow)
            command1.ExecuteNonQuery()
            command1.Parameters.Clear()
        Next
        trans.Commit()
        trans.Dispose()
#End Region

        MysqlDtTVShow.Rows.Clear()
        MySqlDataAdapter12.Fill(MysqlDtTVShow)

    End Sub

#End Region

#Region "Fix Orphaned Sets MySQL"
    ''' <summary>
    ''' Unlinks movies from sets whose name contains "EMPTY" in any letter case. It uses the movie
    ''' and set tables as last filled and does not reload them first.
    ''' </summary>
    Private Sub fixOrphanedSets()

        If MysqlConn.State = ConnectionState.Closed Then MysqlConn.Open()

        ' The Group Join followed by From over the group works as an inner join, so a movie whose
        ' idSet matches no set produces no row.
        Dim resultEmptySet = From myRows2 As DataRow In MysqlDtMovies.Rows _
                             Group Join myRows3 As DataRow In MysqlDtSets.Rows On myRows2("idSet") Equals myRows3("idSet") Into SetRows = Group _
                             From setRow In SetRows _
                             Select movieTitle = myRows2!c00, idMovie = myRows2!idMovie, Mos = setRow!strSet

        trans = MysqlConn.BeginTransaction()
        command.Transaction = trans
        command.CommandText = "UPDATE movie SET idSet = Null WHERE idMovie = ?idMovie"
        command.Connection = MysqlConn
        For Each row In resultEmptySet
            Dim str As String = row.Mos
            ' Contains after ToUpper matches "empty" anywhere in the set name, not only the whole
            ' name.
            If str.ToUpper.Contains("EMPTY") Then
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
    ''' This is the SQLite version of the orphaned-set fix. It uses the same join and the same name
    ''' test on the in-memory tables.
    ''' </summary>
    Private Sub fixOrphanedSets_SQLite()
        If SQLconnect.State <> ConnectionState.Closed Then SQLconnect.Close()
        SQLconnect.Open()
        Dim command2 As New SQLite.SQLiteCommand

        Dim resultEmptySet = From myRows2 As DataRow In MysqlDtMovies.Rows _
                             Group Join myRows3 As DataRow In MysqlDtSets.Rows On myRows2("idSet") Equals myRows3("idSet") Into SetRows = Group _
                             From setRow In SetRows _
                             Select idMovie = myRows2!idMovie, movieTitle = myRows2!c00, Mos = setRow!strSet

        Dim trans As SQLite.SQLiteTransaction

        trans = SQLconnect.BeginTransaction()
        command2.Transaction = trans
        command2.CommandText = "UPDATE movie SET idSet = Null WHERE idMovie = @idMovie"
        command2.Connection = SQLconnect
        For Each row In resultEmptySet
            Dim str As String = row.Mos
            If str.ToUpper.Contains("EMPTY") Then
                command2.Parameters.AddWithValue("@idMovie", row.idMovie)
                command2.ExecuteNonQuery()
                command2.Parameters.Clear()
            End If
        Next
        trans.Commit()
        trans.Dispose()
    End Sub

#End Region

End Class
