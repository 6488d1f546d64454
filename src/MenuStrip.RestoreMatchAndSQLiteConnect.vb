' Loads the movie, file and related tables of a local SQLite database into in-memory DataTables,
' and maps a backup database's file and movie ids onto the current database's ids. The connect
' routines and the button handler open SQLconnect, fill the Mysql* tables through data adapters,
' update the status label and close the connection again. restoreGetTables reads those same Mysql*
' tables, together with Dt* tables it fills from the backup file, and matches the two with LINQ
' joins. It writes the matches into idFileNew and idMovieNew columns of the backup database
' itself, using one transaction per table pass. SQLiteBackupCommand is reused for every pass; only
' its transaction, text, connection and parameters are replaced.
Option Strict Off
Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Data.SQLite
Imports System.Environment

Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adapters over SQLconnect, replaced by a new instance each time a connect routine runs; the
    ''' tvshowlinkpath, seasons and actorlinktvshow ones are set only by connectToSQLite_Frodo.
    ''' </summary>
    Private SQLiteAdapterFiles As SQLiteDataAdapter
    Private SQLiteAdapterPath As SQLiteDataAdapter
    Private SQLiteAdapterBookmark As SQLiteDataAdapter
    Private SQLiteAdapterEpisode As SQLiteDataAdapter
    Private SQLiteAdapterActors As SQLiteDataAdapter
    Private SQLiteAdapterActorLinkMovie As SQLiteDataAdapter
    Private SQLiteAdapterTVShowLinkPath As SQLiteDataAdapter
    Private SQLiteAdapterSeasons As SQLiteDataAdapter
    Private SQLiteAdapterActorLinkTVShow As SQLiteDataAdapter
    ''' <summary>
    ''' Shared by every update pass in restoreGetTables: each pass begins a new transaction on
    ''' SQLconnectBackup, points this command at it, and commits and disposes it before the next
    ''' pass begins.
    ''' </summary>
    Private SQLiteBackupCommand As SQLiteCommand
    Private SQLiteBackupTransaction As SQLiteTransaction

    ''' <summary>
    ''' Filled only by connectToSQLite_Frodo, from the tvshowlinkpath and seasons tables.
    ''' </summary>
    Private MysqlDtTVShowlinkpath As DataTable
    Private MysqlDtTVSeasons As DataTable

#Region "Restore from Backup Database"

    ''' <summary>
    ''' Rebuilds the Dt* tables from the backup database and records, inside that backup, which
    ''' current-database file and movie each backup row corresponds to. Matching depends on
    ''' MysqlDtFiles and MysqlDtMovies already holding the current rows, for example as filled by
    ''' connectToSQLite; if they are empty, no file matches and the idFileNew column of files ends
    ''' up null for every row.
    ''' </summary>
    Private Sub restoreGetTables()

        ' clear datatables from Local
        DtBookmark.Rows.Clear()
        DtEpisode.Rows.Clear()
        DtFiles.Rows.Clear()
        DtGenreLinkMovie.Rows.Clear()
        DtGenres.Rows.Clear()
        DtMovies.Rows.Clear()
        DtPath.Rows.Clear()
        DtSets.Rows.Clear()


        Dim setbackup = My.Settings.BackupRestore

        ' Update forces an immediate repaint, so the status shows while this long method is still
        ' running.
        Label19.Text = "Status: Matching files"
        Label19.Update()
        ' The method advances ProgressBar1 ten times in all, once per stage, starting from
        ' whatever value the bar already has.
        ProgressBar1.Value += 1

        ' Backslashes are doubled before the path goes into the connection string, as
        ' connectToSQLite_Frodo also does for the local database.
        Dim replace = setbackup.Replace("\", "\\")
        SQLconnectBackup.ConnectionString = "Data Source=" & replace & ";"
        SQLconnectBackup.Open()
        adptBookmark = New SQLiteDataAdapter("SELECT * FROM bookmark", SQLconnectBackup)
        adptEpisode = New SQLiteDataAdapter("SELECT * FROM episode", SQLconnectBackup)
        adptFiles = New SQLiteDataAdapter("SELECT * FROM files", SQLconnectBackup)
        adptGenreLinkMovie = New SQLiteDataAdapter("SELECT * FROM genrelinkmovie", SQLconnectBackup)
        adptGenres = New SQLiteDataAdapter("SELECT * FROM genre", SQLconnectBackup)
        adptMovies = New SQLiteDataAdapter("SELECT * FROM movie", SQLconnectBackup)
        adptPath = New SQLiteDataAdapter("SELECT * FROM path", SQLconnectBackup)
        adptSets = New SQLiteDataAdapter("SELECT * FROM sets", SQLconnectBackup)

        ' Each table was cleared above, so every Fill yields exactly one in-memory copy of that
        ' backup table for the joins below.
        adptBookmark.Fill(DtBookmark)
        adptEpisode.Fill(DtEpisode)
        adptFiles.Fill(DtFiles)
        adptGenreLinkMovie.Fill(DtGenreLinkMovie)
        adptGenres.Fill(DtGenres)
        adptMovies.Fill(DtMovies)
        adptPath.Fill(DtPath)
        adptSets.Fill(DtSets)

        Label19.Text = "Status: Matching files"
        Label19.Update()
        ProgressBar1.Value += 1


        ' Backup files whose idPath is below 1000 are the ones matched by id; idFile is selected
        ' twice so the old id stays available under its own name.
        Dim JoinEntireFiles = From catalog As DataRow In DtFiles.Rows Where catalog("idPath") < 1000 Select idFileOld = catalog("idFile"), idFile = catalog("idFile"), idPath = catalog("idPath")
        Dim JoinMysqlFiles = From catalog As DataRow In MysqlDtFiles.Rows Where catalog("idPath") < 1000 Select idFileNew = catalog("idFile"), idPath = catalog("idPath"), strFilename = catalog("strFilename")

        ' Files with idPath below 1000 keep their id: a backup file maps to the current file whose
        ' idFile is equal, and path and filename are not compared. The backup's ids are TEXT, so
        ' both sides are compared as strings.
        Dim InnerJoinFiles = From catalog In JoinEntireFiles Join catalogMysql In JoinMysqlFiles On catalog.idFile.ToString Equals catalogMysql.idFileNew.ToString _
                             Select idFile = catalogMysql.idFileNew, bidFile = catalog.idFileOld, catalog.idPath

        ' Backup files whose idPath is 1000 or more are matched through their movie instead. The
        ' two groups are disjoint, so no file receives both kinds of match and neither pass
        ' overwrites the other.
        Dim JoinEntirePath = From catalog As DataRow In DtFiles.Rows Where catalog("idPath") >= 1000 Select idFileOld = catalog("idFile"), idFile = catalog("idFile"), idPath = catalog("idPath")
        ' Reads the backup movies from DtMovies; the next query reads the current movies from
        ' MysqlDtMovies.
        Dim JoinMysqlMovie = From catalog As DataRow In DtMovies.Rows Select idMovieOld = catalog("idMovie"), idMovie = catalog("idMovie"), idFile = catalog("idFile"), c00 = catalog("c00"), c01 = catalog("c01"), c07 = catalog("c07"), c09 = catalog("c09"), c14 = catalog("c14")
        Dim JoinMysqlMovieNew = From catalog As DataRow In MysqlDtMovies.Rows Select idMovie = catalog("idMovie"), idFile = catalog("idFile"), c00 = catalog("c00"), c01 = catalog("c01"), c05 = catalog("c05"), c07 = catalog("c07"), c09 = catalog("c09"), c14 = catalog("c14")

        ' Example: backup file 40 with idPath 1001, whose backup movie has idFile 40, yields 40
        ' with that movie's c00 and c07. If a current movie has equal c00 and c07 and idFile 77,
        ' the next join pairs 77 with 40, and files row 40 in the backup later gets idFileNew 77.
        Dim InnerJoinMovie = From catalog In JoinEntirePath Join catalogMovie In JoinMysqlMovie On catalog.idFile Equals catalogMovie.idFile _
                             Select bidFile = catalog.idFile, catalogMovie.c00, catalogMovie.c07
        ' Both c00 and c07 must be equal. A backup movie that matches several current movies
        ' yields several pairs, and the last pair written in the update loop wins.
        Dim InnerJoinMovieNew = From catalog In InnerJoinMovie Join catalogMovie In JoinMysqlMovieNew On catalog.c00 Equals catalogMovie.c00 And catalog.c07 Equals catalogMovie.c07 _
                                Select catalogMovie.idFile, catalog.bidFile

        Label19.Text = "Status: Matching files"
        Label19.Update()
        ProgressBar1.Value += 1

        ' Earlier mappings are wiped first, outside any transaction, so a file that no longer
        ' matches ends up null rather than keeping a stale id.
        Dim CommandSQL = New SQLiteCommand("UPDATE files SET idFileNew = Null, idPathNew = Null", SQLconnectBackup)
        CommandSQL.ExecuteNonQuery()
        ' Each pass wraps its row-by-row updates in one transaction, so the pass is committed as a
        ' whole rather than one statement at a time.
        SQLiteBackupTransaction = SQLconnectBackup.BeginTransaction()
        SQLiteBackupCommand.Transaction = SQLiteBackupTransaction
        SQLiteBackupCommand.CommandText = "UPDATE files SET idFileNew = @idFileNew WHERE idFile = @idFile"
        SQLiteBackupCommand.Connection = SQLconnectBackup
        ' Parameters are cleared after each execution because AddWithValue appends; without this,
        ' the next iteration would add a second pair of parameters with the same names.
        For Each row2 In InnerJoinFiles
            SQLiteBackupCommand.Parameters.AddWithValue("@idFileNew", row2.idFile)
            SQLiteBackupCommand.Parameters.AddWithValue("@idFile", row2.bidFile)
            SQLiteBackupCommand.ExecuteNonQuery()
            SQLiteBackupCommand.Parameters.Clear()
        Next
        SQLiteBackupTransaction.Commit()
        SQLiteBackupTransaction.Dispose()

        ProgressBar1.Value += 1

        SQLiteBackupTransaction = SQLconnectBackup.BeginTransaction()
        SQLiteBackupCommand.Transaction = SQLiteBackupTransaction
        SQLiteBackupCommand.CommandText = "UPDATE files SET idFileNew = @idFileNew WHERE idFile = @idFile"
        SQLiteBackupCommand.Connection = SQLconnectBackup
        For Each row2 In InnerJoinMovieNew
            SQLiteBackupCommand.Parameters.AddWithValue("@idFileNew", row2.idFile)
            SQLiteBackupCommand.Parameters.AddWithValue("@idFile", row2.bidFile)
            SQLiteBackupCommand.ExecuteNonQuery()
            SQLiteBackupCommand.Parameters.Clear()
        Next
        SQLiteBackupTransaction.Commit()
        SQLiteBackupTransaction.Dispose()

        ProgressBar1.Value += 1

        ' The files table is re-read so that DtFiles carries the idFileNew values just written;
        ' the movie, bookmark and episode passes below depend on them.
        DtFiles.Rows.Clear()
        adptFiles.Fill(DtFiles)

        ' Gives one entry per backup file, including unmatched ones whose idFileNew is DBNull; for
        ' those, the passes below write a null idFileNew into the dependent rows. The query is
        ' deferred and is enumerated anew by each of the three passes over the unchanged DtFiles.
        Dim JoinFiles = From catalog As DataRow In DtFiles.Rows _
                                   Select bidFileNew = catalog("idFileNew"), idFileOld = catalog("idFile"), bidFile = catalog("idFile"), idPath = catalog("idPath")

        SQLiteBackupTransaction = SQLconnectBackup.BeginTransaction()
        SQLiteBackupCommand.Transaction = SQLiteBackupTransaction
        ' Copies each file's mapping onto the movie rows that point at it; for example, files row
        ' 40 with idFileNew 77 sets idFileNew 77 on every backup movie whose idFile is 40.
        SQLiteBackupCommand.CommandText = "UPDATE movie SET idFileNew = @idFileNew WHERE idFile = @idFile"
        SQLiteBackupCommand.Connection = SQLconnectBackup
        For Each row2 In JoinFiles
            SQLiteBackupCommand.Parameters.AddWithValue("@idFileNew", row2.bidFileNew)
            SQLiteBackupCommand.Parameters.AddWithValue("@idFile", row2.bidFile)
            SQLiteBackupCommand.ExecuteNonQuery()
            SQLiteBackupCommand.Parameters.Clear()
        Next
        SQLiteBackupTransaction.Commit()
        SQLiteBackupTransaction.Dispose()

        ProgressBar1.Value += 1

        SQLiteBackupTransaction = SQLconnectBackup.BeginTransaction()
        SQLiteBackupCommand.Transaction = SQLiteBackupTransaction
        ' The same file mapping, applied to bookmark rows here and to episode rows in the next
        ' pass.
        SQLiteBackupCommand.CommandText = "UPDATE bookmark SET idFileNew = @idFileNew WHERE idFile = @idFile"
        SQLiteBackupCommand.Connection = SQLconnectBackup
        For Each row2 In JoinFiles
            SQLiteBackupCommand.Parameters.AddWithValue("@idFileNew", row2.bidFileNew)
            SQLiteBackupCommand.Parameters.AddWithValue("@idFile", row2.bidFile)
            SQLiteBackupCommand.ExecuteNonQuery()
            SQLiteBackupCommand.Parameters.Clear()
        Next
        SQLiteBackupTransaction.Commit()
        SQLiteBackupTransaction.Dispose()

        ProgressBar1.Value += 1

        SQLiteBackupTransaction = SQLconnectBackup.BeginTransaction()
        SQLiteBackupCommand.Transaction = SQLiteBackupTransaction
        SQLiteBackupCommand.CommandText = "UPDATE episode SET idFileNew = @idFileNew WHERE idFile = @idFile"
        SQLiteBackupCommand.Connection = SQLconnectBackup
        For Each row2 In JoinFiles
            SQLiteBackupCommand.Parameters.AddWithValue("@idFileNew", row2.bidFileNew)
            SQLiteBackupCommand.Parameters.AddWithValue("@idFile", row2.bidFile)
            SQLiteBackupCommand.ExecuteNonQuery()
            SQLiteBackupCommand.Parameters.Clear()
        Next
        SQLiteBackupTransaction.Commit()
        SQLiteBackupTransaction.Dispose()

        ProgressBar1.Value += 1


        SQLiteBackupTransaction = SQLconnectBackup.BeginTransaction()
        SQLiteBackupCommand.Transaction = SQLiteBackupTransaction
        ' Needs the movie pass above to have run first. Each current movie sets idMovieNew on the
        ' backup movies whose idFileNew equals its idFile. Backup movies with no mapped file keep
        ' whatever idMovieNew they already had, because this column is never reset.
        SQLiteBackupCommand.CommandText = "UPDATE movie SET idMovieNew = @idMovieNew WHERE idFileNew = @idFileNew"
        SQLiteBackupCommand.Connection = SQLconnectBackup
        For Each row2 In JoinMysqlMovieNew
            SQLiteBackupCommand.Parameters.AddWithValue("@idMovieNew", row2.idMovie)
            SQLiteBackupCommand.Parameters.AddWithValue("@idFileNew", row2.idFile)
            SQLiteBackupCommand.ExecuteNonQuery()
            SQLiteBackupCommand.Parameters.Clear()
        Next
        SQLiteBackupTransaction.Commit()
        SQLiteBackupTransaction.Dispose()

        ProgressBar1.Value += 1

        ' Re-read so that DtMovies has the idMovieNew values; genrelinkmovie is then updated for
        ' every backup movie, and a movie whose idMovieNew is null passes that null on.
        DtMovies.Rows.Clear()
        adptMovies.Fill(DtMovies)

        Dim JoinMovie = From catalog As DataRow In DtMovies.Rows _
                                   Select idMovieNew = catalog("idMovieNew"), idMovie = catalog("idMovie")

        SQLiteBackupTransaction = SQLconnectBackup.BeginTransaction()
        SQLiteBackupCommand.Transaction = SQLiteBackupTransaction
        SQLiteBackupCommand.CommandText = "UPDATE genrelinkmovie SET idMovieNew = @idMovieNew WHERE idMovie = @idMovie"
        SQLiteBackupCommand.Connection = SQLconnectBackup
        For Each row2 In JoinMovie
            SQLiteBackupCommand.Parameters.AddWithValue("@idMovieNew", row2.idMovieNew)
            SQLiteBackupCommand.Parameters.AddWithValue("@idMovie", row2.idMovie)
            SQLiteBackupCommand.ExecuteNonQuery()
            SQLiteBackupCommand.Parameters.Clear()
        Next
        SQLiteBackupTransaction.Commit()
        SQLiteBackupTransaction.Dispose()

        ProgressBar1.Value += 1

        ' Only the backup connection is closed; the Dt* tables keep the backup rows, and the new
        ' mapping columns remain stored in the backup file.
        SQLconnectBackup.Close()

    End Sub

#End Region

    ''' <summary>
    ''' Opens the database named by My.Settings.LocalDatabase and loads the movie-side tables plus
    ''' the tvshow, tvshowlinkpath, seasons and TV show genre and actor link tables into the Mysql*
    ''' tables. It then sets the window title and status and closes the connection. If SQLconnect is
    ''' not closed, it only shows a message; only SQLiteException is caught, and any other exception
    ''' reaches the caller.
    ''' </summary>
    Private Sub connectToSQLite_Frodo()

        If (SQLconnect.State = ConnectionState.Closed) Then
            Try
                Dim setLocalDB = My.Settings.LocalDatabase
                Dim replace = setLocalDB.Replace("\", "\\")
                SQLconnect.ConnectionString = "Data Source=" & replace & ";"
                SQLconnect.Open()
                SQLiteAdapterMovie = New SQLiteDataAdapter("SELECT * FROM movie", SQLconnect)
                SQLiteAdapterSets = New SQLiteDataAdapter("SELECT * FROM sets", SQLconnect)
                SQLiteAdapterFiles = New SQLiteDataAdapter("SELECT * FROM files", SQLconnect)
                SQLiteAdapterPath = New SQLiteDataAdapter("SELECT * FROM path", SQLconnect)
                SQLiteAdapterBookmark = New SQLiteDataAdapter("SELECT * FROM bookmark", SQLconnect)
                SQLiteAdapterEpisode = New SQLiteDataAdapter("SELECT * FROM episode", SQLconnect)
                SQLiteAdapterActors = New SQLiteDataAdapter("SELECT * FROM actors", SQLconnect)
                SQLiteAdapterActorLinkMovie = New SQLiteDataAdapter("SELECT * FROM actorlinkmovie", SQLconnect)
                SQLiteAdapterGenre = New SQLiteDataAdapter("SELECT * FROM genre", SQLconnect)
                SQLiteAdapterGenreLinkMovie = New SQLiteDataAdapter("SELECT * FROM genrelinkmovie", SQLconnect)

                SQLiteAdapterTVShow = New SQLiteDataAdapter("SELECT * FROM tvshow", SQLconnect)
                SQLiteAdapterTVShowLinkPath = New SQLiteDataAdapter("SELECT * FROM tvshowlinkpath", SQLconnect)
                SQLiteAdapterSeasons = New SQLiteDataAdapter("SELECT * FROM seasons", SQLconnect)
                SQLiteAdapterGenreLinkTVShow = New SQLiteDataAdapter("SELECT * FROM genrelinktvshow", SQLconnect)
                SQLiteAdapterActorLinkTVShow = New SQLiteDataAdapter("SELECT * FROM actorlinktvshow", SQLconnect)

                ' Every table is loaded before any status change, so a SQLiteException in any Fill
                ' leaves the label and title as they were.
                SQLiteAdapterMovie.Fill(MysqlDtMovies)
                SQLiteAdapterSets.Fill(MysqlDtSets)
                SQLiteAdapterFiles.Fill(MysqlDtFiles)
                SQLiteAdapterPath.Fill(MysqlDtPath)
                SQLiteAdapterBookmark.Fill(MysqlDtBookmark)
                SQLiteAdapterEpisode.Fill(MysqlDtEpisode)
                SQLiteAdapterActors.Fill(MysqlDtActors)
                SQLiteAdapterActorLinkMovie.Fill(MysqlDtActorLinkMovie)
                SQLiteAdapterGenre.Fill(MysqlDtGenres)
                SQLiteAdapterGenreLinkMovie.Fill(MysqlDtGenreslinkmovie)

                SQLiteAdapterTVShow.Fill(MysqlDtTVShow)
                SQLiteAdapterTVShowLinkPath.Fill(MysqlDtTVShowlinkpath)
                SQLiteAdapterSeasons.Fill(MysqlDtTVSeasons)
                SQLiteAdapterGenreLinkTVShow.Fill(MysqlDtGenreslinktvshow)
                SQLiteAdapterActorLinkTVShow.Fill(MysqlDtActorLinkTVShow)


                Label1.Text = "Status: Connected"
                Label1.BackColor = Color.LightGreen

                ' The connection is still open at this point, so the title is set; Close runs only
                ' after both checks.
                If (Not SQLconnect.State = ConnectionState.Closed) Then
                    Me.Text = "XBMC2Set --> Local XBMC Database"
                    Label1.Text = "Status: Connected"
                    Label1.BackColor = Color.LightGreen
                End If

                If (SQLconnect.State = ConnectionState.Closed) Then
                    Label1.Text = "Status: Not Connected"
                    Label1.BackColor = Color.LightPink
                End If

                SQLconnect.Close()


            Catch ex As SQLite.SQLiteException
                MsgBox(ex.Message)
            End Try
        Else
            MsgBox("Connection to local database is already open")
        End If

    End Sub

    ''' <summary>
    ''' Loads the movie-side tables, including setlinkmovie but no TV show tables, from
    ''' My.Settings.LocalDatabase. It then fills the list view and, when TreeType is SETS, the
    ''' autocomplete data and the set tree, all while the connection is still open.
    ''' </summary>
    Private Sub connectToSQLite()

        Dim localDatabasePath As String = My.Settings.LocalDatabase

        If (SQLconnect.State = ConnectionState.Closed) Then
            Try

                ' Unlike connectToSQLite_Frodo, this routine puts the path into the connection
                ' string without doubling its backslashes.
                SQLconnect.ConnectionString = "Data Source=" & localDatabasePath & ";"
                SQLconnect.Open()
                SQLiteAdapterMovie = New SQLiteDataAdapter("SELECT * FROM movie", SQLconnect)
                SQLiteAdapterSets = New SQLiteDataAdapter("SELECT * FROM sets", SQLconnect)
                SQLiteAdapterSetLinkMovie = New SQLiteDataAdapter("SELECT * FROM setlinkmovie", SQLconnect)
                SQLiteAdapterFiles = New SQLiteDataAdapter("SELECT * FROM files", SQLconnect)
                SQLiteAdapterPath = New SQLiteDataAdapter("SELECT * FROM path", SQLconnect)
                SQLiteAdapterBookmark = New SQLiteDataAdapter("SELECT * FROM bookmark", SQLconnect)
                SQLiteAdapterEpisode = New SQLiteDataAdapter("SELECT * FROM episode", SQLconnect)
                SQLiteAdapterActors = New SQLiteDataAdapter("SELECT * FROM actors", SQLconnect)
                SQLiteAdapterActorLinkMovie = New SQLiteDataAdapter("SELECT * FROM actorlinkmovie", SQLconnect)
                SQLiteAdapterGenre = New SQLiteDataAdapter("SELECT * FROM genre", SQLconnect)
                SQLiteAdapterGenreLinkMovie = New SQLiteDataAdapter("SELECT * FROM genrelinkmovie", SQLconnect)

                SQLiteAdapterMovie.Fill(MysqlDtMovies)
                SQLiteAdapterSets.Fill(MysqlDtSets)
                SQLiteAdapterSetLinkMovie.Fill(MysqlDtSetlinkmovie)
                SQLiteAdapterFiles.Fill(MysqlDtFiles)
                SQLiteAdapterPath.Fill(MysqlDtPath)
                SQLiteAdapterBookmark.Fill(MysqlDtBookmark)
                SQLiteAdapterEpisode.Fill(MysqlDtEpisode)
                SQLiteAdapterActors.Fill(MysqlDtActors)
                SQLiteAdapterActorLinkMovie.Fill(MysqlDtActorLinkMovie)
                SQLiteAdapterGenre.Fill(MysqlDtGenres)
                SQLiteAdapterGenreLinkMovie.Fill(MysqlDtGenreslinkmovie)

                Label1.Text = "Status: Connected"
                Label1.BackColor = Color.LightGreen
                ' Runs only after every Fill has succeeded; a SQLiteException in any Fill jumps
                ' straight to the message box in the Catch.
                fillListView_Frodo()

                If My.Settings.TreeType = "SETS" Then

                    getAutocomplete_Sets()

                    fillTreeView_Frodo_Sets()

                End If

                ' The message box is modal, so the connection stays open until the user dismisses
                ' it and Close runs.
                MsgBox("Connection to Database has been opened.")

                SQLconnect.Close()


            Catch ex As SQLite.SQLiteException
                MsgBox(ex.Message)
            End Try
        Else
            MsgBox("Connection to local database is already open")
        End If

    End Sub

    ''' <summary>
    ''' Loads movies, sets, set links, files, paths, bookmarks and episodes from a database file at
    ''' a literal path, ignoring My.Settings.LocalDatabase. It then refreshes the list view and, for
    ''' the SETS tree type, the set tree; getAutocomplete_Sets is not called here.
    ''' </summary>
    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click

        Try
            Dim fixedDatabasePath As String = "C:\Users\BELREZO\AppData\Roaming\XBMC\userdata\Database\MyVideos60.db"
            SQLconnect.ConnectionString = "Data Source=" & fixedDatabasePath & ";"
            SQLconnect.Open()
            SQLiteAdapterMovie = New SQLiteDataAdapter("SELECT * FROM movie", SQLconnect)
            SQLiteAdapterSets = New SQLiteDataAdapter("SELECT * FROM sets", SQLconnect)
            SQLiteAdapterSetLinkMovie = New SQLiteDataAdapter("SELECT * FROM setlinkmovie", SQLconnect)
            SQLiteAdapterFiles = New SQLiteDataAdapter("SELECT * FROM files", SQLconnect)
            SQLiteAdapterPath = New SQLiteDataAdapter("SELECT * FROM path", SQLconnect)
            SQLiteAdapterBookmark = New SQLiteDataAdapter("SELECT * FROM bookmark", SQLconnect)
            SQLiteAdapterEpisode = New SQLiteDataAdapter("SELECT * FROM episode", SQLconnect)

            ' Fill appends, so the tables are emptied first and a second click does not list every
            ' movie twice.
            MysqlDtMovies.Rows.Clear()
            MysqlDtSets.Rows.Clear()
            MysqlDtSetlinkmovie.Rows.Clear()
            MysqlDtFiles.Rows.Clear()
            MysqlDtPath.Rows.Clear()
            MysqlDtBookmark.Rows.Clear()
            MysqlDtEpisode.Rows.Clear()
            SQLiteAdapterMovie.Fill(MysqlDtMovies)
            SQLiteAdapterSets.Fill(MysqlDtSets)
            SQLiteAdapterSetLinkMovie.Fill(MysqlDtSetlinkmovie)
            SQLiteAdapterFiles.Fill(MysqlDtFiles)
            SQLiteAdapterPath.Fill(MysqlDtPath)
            SQLiteAdapterBookmark.Fill(MysqlDtBookmark)
            SQLiteAdapterEpisode.Fill(MysqlDtEpisode)

            Label1.Text = "Status: Connected"
            Label1.BackColor = Color.LightGreen
            fillListView_Frodo()

            If My.Settings.TreeType = "SETS" Then

                fillTreeView_Frodo_Sets()

            End If


            MsgBox("Connection to Database has been opened.")


        Catch ex As SQLite.SQLiteException
            MsgBox(ex.Message)
        Finally
            ' Closes the connection both after success and after a SQLiteException, and no state
            ' check precedes the Open above.
            SQLconnect.Close()
        End Try

    End Sub
End Class
