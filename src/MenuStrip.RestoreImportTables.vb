' Writes restored backup DataTables into the live media library. One method handles a SQLite
' database file and a parallel method handles a MySQL server. Both build deferred LINQ projections
' over the same form-level tables, empty the bookmark, sets and genre tables, and rebuild
' genrelinkmovie. They then insert or update one table at a time, each in its own transaction, and
' close the connection at the end. Movies, episodes and files are not inserted here: only rows
' already present under the matched ids are updated. Label19 and ProgressBar1 report progress, and
' fixUTF8 alters three movie columns on the MySQL connection.
Imports MySql.Data.MySqlClient.MySqlConnection
Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports System.Data.SQLite
Imports System.IO.Compression

Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form

#Region "Import"
    ''' <summary>
    ''' Imports into the SQLite file named in the settings. The connection is reopened first, then
    ''' the queries are built, then the tables are cleared and refilled. ProgressBar1.Value goes up
    ''' by one nine times before it is forced to Maximum. On entry Value must therefore be at most
    ''' Maximum minus 9, or the setter throws ArgumentOutOfRangeException partway through the
    ''' import.
    ''' </summary>
    Private Sub restoreImport_sqlite()
        ' A single command object is reused for every statement below. Only its text, transaction
        ' and parameters change between tables.
        Dim Command As New SQLiteCommand

        ' An ADO.NET connection string can only be replaced while the connection is closed. An
        ' open SQLconnect is therefore closed first, whatever database it pointed to.
        If Not SQLconnect.State = ConnectionState.Closed Then
            SQLconnect.Close()
        End If

        ' The local file of the settings, also when the library in use is MySQL (Button15).
        SQLconnect.ConnectionString = "Data Source=" & My.Settings.LocalDatabase & ";"
        SQLconnect.Open()

        Label19.Text = "Status: Importing changes"
        ' The import runs on the UI thread without yielding. Update repaints the label immediately
        ' so the new status shows before the next block of work starts.
        Label19.Update()
        ProgressBar1.Value += 1

        ' These queries are deferred, so the DataTables are read only when each For Each runs.
        ' Rows marked Deleted are skipped because reading Item on them throws. File and movie ids
        ' are the current ones restoreGetTables matched (idFileNew, idMovieNew).
        Dim bookmark = From row As DataRow In DtBookmark.Rows
                       Where Not row.RowState = DataRowState.Deleted
                       Select New With {.bidBookmark = row.Item("idBookmark"), .bidFile = row.Item("idFileNew"), .btimeInSeconds = row.Item("timeInSeconds"), .btotalTimeInSeconds = row.Item("totalTimeInSeconds"),
                                        .bplayer = row.Item("player"), .bplayerState = row.Item("playerState"), .btype = row.Item("type")}
        ' Only c17 and the file id are taken from episodes. The update below matches episodes by
        ' file, not by episode id.
        Dim episode = From row As DataRow In DtEpisode.Rows
                      Where Not row.RowState = DataRowState.Deleted
                      Select New With {.bc17 = row.Item("c17"), .bidFile = row.Item("idFileNew")}
        ' Only play statistics are carried over for files. Paths and other file columns in the
        ' target stay as they are.
        Dim files = From row As DataRow In DtFiles.Rows
                    Where Not row.RowState = DataRowState.Deleted
                    Select New With {.bplayCount = row.Item("playCount"), .blastPlayed = row.Item("lastPlayed"), .bidFile = row.Item("idFileNew")}
        Dim genres = From row As DataRow In DtGenres.Rows
                    Where Not row.RowState = DataRowState.Deleted
                    Select New With {.bidgenre = row.Item("idGenre"), .bstrGenre = row.Item("strGenre")}

        Dim genreLinkMovie = From row As DataRow In DtGenreLinkMovie.Rows
                             Where Not row.RowState = DataRowState.Deleted
                             Select New With {.bidgenre = row.Item("idGenre"), .bidMovie = row.Item("idMovieNew")}
        ' This is a plain projection with the same two fields. Enumerating it runs the query over
        ' DtGenreLinkMovie again.
        Dim genreLinkMovie1 = From g In genreLinkMovie
                              Select New With {.bidgenre = g.bidgenre, .bidMovie = g.bidMovie}
        ' The join yields one row per link, so Distinct is needed. It compares only the Key
        ' fields. Example: genre 3 linked to movies 10 and 11 gives two joined rows and one
        ' insert. Genres with no link are not in it, so the genre insert below takes every genre
        ' of the backup: those of TV shows only are kept.
        Dim genreLinkMovie2 = From g In genres
                              Join gl In genreLinkMovie1
                              On g.bidgenre Equals gl.bidgenre
                              Select New With {Key .bidgenre = g.bidgenre, Key .bstrGenre = g.bstrGenre}
                              Distinct

        ' c14, c18 and c21 are the movie columns copied back, together with the set link. Every
        ' other movie column keeps its current value.
        Dim moviecurated = From row As DataRow In DtMovies.Rows
                           Where Not row.RowState = DataRowState.Deleted
                           Select New With {.bc14 = row.Item("c14"), .bc18 = row.Item("c18"), .bc21 = row.Item("c21"), .bidSet = row.Item("idSet"), .bidMovie = row.Item("idMovieNew")}
        ' Sets keep their backup ids, so the idSet values copied onto movies further down still
        ' point at the right set.
        Dim setcurated = From row As DataRow In DtSets.Rows
                         Where Not row.RowState = DataRowState.Deleted
                         Select New With {.bidSet = row.Item("idSet"), .bstrSet = row.Item("strSet")}

        Label19.Text = "Status: Importing changes"
        Label19.Update()
        ProgressBar1.Value += 1

        ' The deletes run before any insert, so re-inserting the same ids adds no duplicate rows.
        ' They are outside any transaction, so they stay in effect even if a later step fails.
        CreateSQLiteCommand("DELETE FROM bookmark", SQLconnect)
        CreateSQLiteCommand("DELETE FROM sets", SQLconnect)
        CreateSQLiteCommand("DELETE FROM genre", SQLconnect)
        ' The link table is dropped and recreated rather than emptied. Afterwards it has exactly
        ' the two integer columns shown and nothing else.
        CreateSQLiteCommand("DROP TABLE genrelinkmovie", SQLconnect)
        CreateSQLiteCommand("CREATE TABLE genrelinkmovie(idGenre integer, idMovie integer)", SQLconnect)

        Dim transaction As SQLiteTransaction
        ' Each table gets its own transaction, so a failure in one block leaves the tables
        ' committed before it with their new contents. SQLite also writes a batch of statements in
        ' one transaction much faster than one commit per statement.
        transaction = SQLconnect.BeginTransaction
        Command.Transaction = transaction
        Command.CommandText = "INSERT INTO genre (idGenre,strGenre) VALUES (@idGenre,@strGenre)"
        Command.Connection = SQLconnect
        ' Enumerating the deferred genres query reads DtGenres at this point. Genres are inserted
        ' with their backup ids so the link rows inserted next still match them.
        For Each item In genres
            Command.Parameters.AddWithValue("@idGenre", item.bidgenre)
            Command.Parameters.AddWithValue("@strGenre", item.bstrGenre)

            Command.ExecuteNonQuery()
            ' AddWithValue appends to the collection. Without this Clear, the second row would add
            ' a second @idGenre and @strGenre next to the first.
            Command.Parameters.Clear()
        Next
        transaction.Commit()
        transaction.Dispose()

        Label19.Text = "Status: Importing changes"
        Label19.Update()
        ProgressBar1.Value += 1

        transaction = SQLconnect.BeginTransaction
        Command.Transaction = transaction
        Command.CommandText = "INSERT INTO genrelinkmovie (idGenre,idMovie) VALUES (@idGenre,@idMovie)"
        Command.Connection = SQLconnect
        ' Each link is inserted as read, with no Distinct. If a genre and movie pair occurs twice
        ' in DtGenreLinkMovie, it is stored twice.
        For Each item In genreLinkMovie1
            Command.Parameters.AddWithValue("@idGenre", item.bidgenre)
            Command.Parameters.AddWithValue("@idMovie", item.bidMovie)

            Command.ExecuteNonQuery()
            Command.Parameters.Clear()
        Next
        transaction.Commit()
        transaction.Dispose()

        Label19.Text = "Status: Importing changes"
        Label19.Update()
        ProgressBar1.Value += 1

        transaction = SQLconnect.BeginTransaction
        Command.Transaction = transaction
        Command.CommandText = "INSERT INTO bookmark (idBookmark,idFile,timeInSeconds,totalTimeInSeconds,player,playerState,type) VALUES (@idBookmark,@idFile,@timeInSeconds,@totalTimeInSeconds,@player,@playerState,@type)"
        Command.Connection = SQLconnect
        ' Bookmark ids come from the backup, while the file id is the matched new one. A bookmark
        ' therefore lands on the file that now exists in the library.
        For Each item In bookmark
            Command.Parameters.AddWithValue("@idBookmark", item.bidBookmark)
            Command.Parameters.AddWithValue("@idFile", item.bidFile)
            Command.Parameters.AddWithValue("@timeInSeconds", item.btimeInSeconds)
            Command.Parameters.AddWithValue("@totalTimeInSeconds", item.btotalTimeInSeconds)
            Command.Parameters.AddWithValue("@player", item.bplayer)
            Command.Parameters.AddWithValue("@playerState", item.bplayerState)
            Command.Parameters.AddWithValue("@type", item.btype)

            Command.ExecuteNonQuery()
            Command.Parameters.Clear()
        Next
        transaction.Commit()
        transaction.Dispose()

        Label19.Text = "Status: Importing changes"
        Label19.Update()
        ProgressBar1.Value += 1

        transaction = SQLconnect.BeginTransaction
        Command.Transaction = transaction
        Command.CommandText = "INSERT INTO sets (idSet,strSet) VALUES (@idSet,@strSet)"
        Command.Connection = SQLconnect
        For Each item In setcurated
            Command.Parameters.AddWithValue("@idSet", item.bidSet)
            Command.Parameters.AddWithValue("@strSet", item.bstrSet)

            Command.ExecuteNonQuery()
            Command.Parameters.Clear()
        Next
        transaction.Commit()
        transaction.Dispose()

        Label19.Text = "Status: Importing changes"
        Label19.Update()
        ProgressBar1.Value += 1

        ' This is an UPDATE, so a movie id with no row in the target matches nothing and is
        ' skipped without error. For example, a backup row whose idMovieNew is 42 changes nothing
        ' if movie 42 is absent.
        transaction = SQLconnect.BeginTransaction
        Command.Transaction = transaction
        Command.CommandText = "UPDATE movie SET c14 = @c14, c18 = @c18, c21 = @c21, idSet = @idSet WHERE idMovie = @idMovie"
        Command.Connection = SQLconnect
        For Each item In moviecurated
            Command.Parameters.AddWithValue("@c14", item.bc14)
            Command.Parameters.AddWithValue("@c18", item.bc18)
            Command.Parameters.AddWithValue("@c21", item.bc21)
            Command.Parameters.AddWithValue("@idSet", item.bidSet)
            Command.Parameters.AddWithValue("@idMovie", item.bidMovie)

            Command.ExecuteNonQuery()
            Command.Parameters.Clear()
        Next
        transaction.Commit()
        transaction.Dispose()

        Label19.Text = "Status: Importing changes"
        Label19.Update()
        ProgressBar1.Value += 1

        transaction = SQLconnect.BeginTransaction
        Command.Transaction = transaction
        ' Every episode row sharing this idFile receives the same c17. If a backup file has
        ' several episodes, the last one enumerated wins.
        Command.CommandText = "UPDATE episode SET c17 = @c17 WHERE idFile = @idFile"
        Command.Connection = SQLconnect
        For Each item In episode
            Command.Parameters.AddWithValue("@c17", item.bc17)
            Command.Parameters.AddWithValue("@idFile", item.bidFile)

            Command.ExecuteNonQuery()
            Command.Parameters.Clear()
        Next
        transaction.Commit()
        transaction.Dispose()

        Label19.Text = "Status: Importing changes"
        Label19.Update()
        ProgressBar1.Value += 1

        transaction = SQLconnect.BeginTransaction
        Command.Transaction = transaction
        ' Play count and last played are overwritten rather than added. A file played 3 times in
        ' the backup ends with playCount 3 whatever the target held.
        Command.CommandText = "UPDATE files SET playCount = @playCount, lastPlayed = @lastPlayed WHERE idFile = @idFile"
        Command.Connection = SQLconnect
        For Each item In files
            Command.Parameters.AddWithValue("@playCount", item.bplayCount)
            Command.Parameters.AddWithValue("@lastPlayed", item.blastPlayed)
            Command.Parameters.AddWithValue("@idFile", item.bidFile)

            Command.ExecuteNonQuery()
            Command.Parameters.Clear()
        Next
        transaction.Commit()
        transaction.Dispose()

        ' The connection is closed before the final status update, so later code must reopen
        ' SQLconnect before using it.
        SQLconnect.Close()

        Label19.Text = "Status: Importing changes"
        Label19.Update()
        ProgressBar1.Value += 1
        ' Value is forced to Maximum so the bar ends full even if fewer increments were left than
        ' its range.
        ProgressBar1.Value = ProgressBar1.Maximum

        Label19.Text = "Status: Ready"
        Label19.Update()

    End Sub

    ''' <summary>
    ''' Converts movie columns c14, c18 and c21 to TEXT with the utf8 character set on MysqlConn,
    ''' which must already be open. The column names are fixed literals joined into the SQL because
    ''' identifiers cannot be passed as parameters. An exception on one ALTER stops the remaining
    ''' columns.
    ''' </summary>
    Private Sub fixUTF8()
        Dim fixcolumns(2) As String
        fixcolumns(0) = "c14"
        fixcolumns(1) = "c18"
        fixcolumns(2) = "c21"
        Dim Query As MySqlCommand
        For Each cols In fixcolumns
            Query = New MySqlCommand("ALTER TABLE movie MODIFY " & cols & " TEXT CHARACTER SET utf8", MysqlConn)
            Query.ExecuteNonQuery()

        Next
    End Sub
#End Region

    ''' <summary>
    ''' Runs the same import against the MySQL server. Unlike the SQLite version, it never opens
    ''' MysqlConn, so the caller must pass an open connection, and the connection is closed at the
    ''' end. Parameters use the ?name form accepted by the MySQL connector. The same nine progress
    ''' increments apply.
    ''' </summary>
    Private Sub restoreImport_mysql()
        Dim Command As New MySqlCommand

        Label19.Text = "Status: Importing changes"
        Label19.Update()
        ProgressBar1.Value += 1

        ' These queries match the SQLite version field for field, so both back ends receive the
        ' same rows from the same DataTables.
        Dim bookmark = From row As DataRow In DtBookmark.Rows
                   Where Not row.RowState = DataRowState.Deleted
                   Select New With {.bidBookmark = row.Item("idBookmark"), .bidFile = row.Item("idFileNew"), .btimeInSeconds = row.Item("timeInSeconds"), .btotalTimeInSeconds = row.Item("totalTimeInSeconds"),
                                    .bplayer = row.Item("player"), .bplayerState = row.Item("playerState"), .btype = row.Item("type")}
        Dim episode = From row As DataRow In DtEpisode.Rows
                      Where Not row.RowState = DataRowState.Deleted
                      Select New With {.bc17 = row.Item("c17"), .bidFile = row.Item("idFileNew")}
        Dim files = From row As DataRow In DtFiles.Rows
                    Where Not row.RowState = DataRowState.Deleted
                    Select New With {.bplayCount = row.Item("playCount"), .blastPlayed = row.Item("lastPlayed"), .bidFile = row.Item("idFileNew")}
        Dim genres = From row As DataRow In DtGenres.Rows
                    Where Not row.RowState = DataRowState.Deleted
                    Select New With {.bidgenre = row.Item("idGenre"), .bstrGenre = row.Item("strGenre")}

        Dim genreLinkMovie = From row As DataRow In DtGenreLinkMovie.Rows
                             Where Not row.RowState = DataRowState.Deleted
                             Select New With {.bidgenre = row.Item("idGenre"), .bidMovie = row.Item("idMovieNew")}
        Dim genreLinkMovie1 = From g In genreLinkMovie
                              Select New With {.bidgenre = g.bidgenre, .bidMovie = g.bidMovie}
        Dim genreLinkMovie2 = From g In genres
                              Join gl In genreLinkMovie1
                              On g.bidgenre Equals gl.bidgenre
                              Select New With {Key .bidgenre = g.bidgenre, Key .bstrGenre = g.bstrGenre}
                              Distinct

        Dim moviecurated = From row As DataRow In DtMovies.Rows
                           Where Not row.RowState = DataRowState.Deleted
                           Select New With {.bc14 = row.Item("c14"), .bc18 = row.Item("c18"), .bc21 = row.Item("c21"), .bidSet = row.Item("idSet"), .bidMovie = row.Item("idMovieNew")}
        Dim setcurated = From row As DataRow In DtSets.Rows
                         Where Not row.RowState = DataRowState.Deleted
                         Select New With {.bidSet = row.Item("idSet"), .bstrSet = row.Item("strSet")}

        Label19.Text = "Status: Importing changes"
        Label19.Update()
        ProgressBar1.Value += 1

        ' The deletes and the rebuild of the link table run before the transactions and are not
        ' rolled back by them. DROP and CREATE also end any open transaction on MySQL.
        CreateMySqlCommand("DELETE FROM bookmark", MysqlConn)
        CreateMySqlCommand("DELETE FROM sets", MysqlConn)
        CreateMySqlCommand("DELETE FROM genre", MysqlConn)
        CreateMySqlCommand("DROP TABLE genrelinkmovie", MysqlConn)
        CreateMySqlCommand("CREATE TABLE genrelinkmovie(idGenre integer, idMovie integer)", MysqlConn)

        Dim transaction As MySqlTransaction
        ' On MySQL, Commit only groups the inserts into one unit when the table uses a
        ' transactional storage engine.
        transaction = MysqlConn.BeginTransaction
        Command.Transaction = transaction
        Command.CommandText = "INSERT INTO genre (idGenre,strGenre) VALUES (?idGenre,?strGenre)"
        Command.Connection = MysqlConn
        For Each item In genres
            Command.Parameters.AddWithValue("?idGenre", item.bidgenre)
            Command.Parameters.AddWithValue("?strGenre", item.bstrGenre)

            Command.ExecuteNonQuery()
            ' The parameter list is cleared after each row for the same reason as in the SQLite
            ' import: AddWithValue would otherwise stack duplicate names.
            Command.Parameters.Clear()
        Next
        transaction.Commit()
        transaction.Dispose()

        Label19.Text = "Status: Importing changes"
        Label19.Update()
        ProgressBar1.Value += 1

        transaction = MysqlConn.BeginTransaction
        Command.Transaction = transaction
        Command.CommandText = "INSERT INTO genrelinkmovie (idGenre,idMovie) VALUES (?idGenre,?idMovie)"
        Command.Connection = MysqlConn
        For Each item In genreLinkMovie1
            Command.Parameters.AddWithValue("?idGenre", item.bidgenre)
            Command.Parameters.AddWithValue("?idMovie", item.bidMovie)

            Command.ExecuteNonQuery()
            Command.Parameters.Clear()
        Next
        transaction.Commit()
        transaction.Dispose()

        Label19.Text = "Status: Importing changes"
        Label19.Update()
        ProgressBar1.Value += 1

        transaction = MysqlConn.BeginTransaction
        Command.Transaction = transaction
        ' The column order in this statement must match the parameter names added below. Each
        ' ?name here is bound by name from item.
        Command.CommandText = "INSERT INTO bookmark (idBookmark,idFile,timeInSeconds,totalTimeInSeconds,player,playerState,type) VALUES (?idBookmark,?idFile,?timeInSeconds,?totalTimeInSeconds,?player,?playerState,?type)"
        Command.Connection = MysqlConn
        For Each item In bookmark
            Command.Parameters.AddWithValue("?idBookmark", item.bidBookmark)
            Command.Parameters.AddWithValue("?idFile", item.bidFile)
            Command.Parameters.AddWithValue("?timeInSeconds", item.btimeInSeconds)
            Command.Parameters.AddWithValue("?totalTimeInSeconds", item.btotalTimeInSeconds)
            Command.Parameters.AddWithValue("?player", item.bplayer)
            Command.Parameters.AddWithValue("?playerState", item.bplayerState)
            Command.Parameters.AddWithValue("?type", item.btype)

            Command.ExecuteNonQuery()
            Command.Parameters.Clear()
        Next
        transaction.Commit()
        transaction.Dispose()

        Label19.Text = "Status: Importing changes"
        Label19.Update()
        ProgressBar1.Value += 1

        transaction = MysqlConn.BeginTransaction
        Command.Transaction = transaction
        Command.CommandText = "INSERT INTO sets (idSet,strSet) VALUES (?idSet,?strSet)"
        Command.Connection = MysqlConn
        For Each item In setcurated
            Command.Parameters.AddWithValue("?idSet", item.bidSet)
            Command.Parameters.AddWithValue("?strSet", item.bstrSet)

            Command.ExecuteNonQuery()
            Command.Parameters.Clear()
        Next
        transaction.Commit()
        transaction.Dispose()

        Label19.Text = "Status: Importing changes"
        Label19.Update()
        ProgressBar1.Value += 1

        transaction = MysqlConn.BeginTransaction
        Command.Transaction = transaction
        ' Rows are matched on the new movie id, so movies missing from the server are skipped.
        ' idSet here must refer to a set inserted in the block above.
        Command.CommandText = "UPDATE movie SET c14 = ?c14, c18 = ?c18, c21 = ?c21, idSet = ?idSet WHERE idMovie = ?idMovie"
        Command.Connection = MysqlConn
        For Each item In moviecurated
            Command.Parameters.AddWithValue("?c14", item.bc14)
            Command.Parameters.AddWithValue("?c18", item.bc18)
            Command.Parameters.AddWithValue("?c21", item.bc21)
            Command.Parameters.AddWithValue("?idSet", item.bidSet)
            Command.Parameters.AddWithValue("?idMovie", item.bidMovie)

            Command.ExecuteNonQuery()
            Command.Parameters.Clear()
        Next
        transaction.Commit()
        transaction.Dispose()

        Label19.Text = "Status: Importing changes"
        Label19.Update()
        ProgressBar1.Value += 1

        transaction = MysqlConn.BeginTransaction
        Command.Transaction = transaction
        ' c17 is written to every episode with this file id. With several episodes per file, the
        ' last one enumerated decides the value.
        Command.CommandText = "UPDATE episode SET c17 = ?c17 WHERE idFile = ?idFile"
        Command.Connection = MysqlConn
        For Each item In episode
            Command.Parameters.AddWithValue("?c17", item.bc17)
            Command.Parameters.AddWithValue("?idFile", item.bidFile)

            Command.ExecuteNonQuery()
            Command.Parameters.Clear()
        Next
        transaction.Commit()
        transaction.Dispose()

        Label19.Text = "Status: Importing changes"
        Label19.Update()
        ProgressBar1.Value += 1

        transaction = MysqlConn.BeginTransaction
        Command.Transaction = transaction
        ' Play statistics replace the server's values rather than being added to them.
        Command.CommandText = "UPDATE files SET playCount = ?playCount, lastPlayed = ?lastPlayed WHERE idFile = ?idFile"
        Command.Connection = MysqlConn
        For Each item In files
            Command.Parameters.AddWithValue("?playCount", item.bplayCount)
            Command.Parameters.AddWithValue("?lastPlayed", item.blastPlayed)
            Command.Parameters.AddWithValue("?idFile", item.bidFile)

            Command.ExecuteNonQuery()
            Command.Parameters.Clear()
        Next
        transaction.Commit()
        transaction.Dispose()

        ' MysqlConn is left closed, so any later MySQL call must open it again.
        MysqlConn.Close()

        Label19.Text = "Status: Importing changes"
        Label19.Update()
        ProgressBar1.Value += 1
        ' The bar ends full regardless of how many increments were taken, then the status returns
        ' to Ready.
        ProgressBar1.Value = ProgressBar1.Maximum

        Label19.Text = "Status: Ready"
        Label19.Update()
    End Sub

End Class
