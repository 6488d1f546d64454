' Copies the in-memory library tables into a new, timestamped SQLite backup file, and wires the
' form's backup, restore, folder-choice and duplicate-check buttons. The backup reads rows from
' the Mysql* DataTables through LINQ projections and writes them through the shared
' SQLconnectBackup connection and SQLiteBackupCommand, one transaction per table. Restore is
' driven from the buttons, which call restoreGetTables, restoreGetNewTables and a backend-specific
' import in a fixed order, then rebuild the combo, list and tree. The backup destination lives in
' My.Settings.BackupDestination; getOutputFolder writes it and createDB_xbmc2set_backup reads it.
Imports System.Data.SQLite
Imports System.IO

Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rows held here must carry media_type, media_id and url columns, because Button4_Click_2
    ''' reads all three by name and an absent column throws.
    ''' </summary>
    Private imgDtArt As DataTable

    ''' <summary>
    ''' Shows one message box per imgDtArt row, in table order, with that row's url; an empty table
    ''' shows no message at all.
    ''' </summary>
    Private Sub Button4_Click_2(sender As System.Object, e As System.EventArgs)

        For Each row In (From imgrow As DataRow In imgDtArt.Rows
                         Select New With {
                             .media_type = imgrow("media_type"),
                             .media_id = imgrow("media_id"),
                             .url = imgrow("url")})

            MsgBox(row.url)

        Next

    End Sub
    Private Sub Label15_Click(sender As System.Object, e As System.EventArgs) Handles Label15.Click

    End Sub

    Private Sub Label16_Click(sender As System.Object, e As System.EventArgs) Handles Label16.Click

    End Sub

    ''' <summary>
    ''' Creates eight tables in a fresh SQLite file, then copies genres, genre links, bookmarks,
    ''' sets, movies, paths, files and episodes into them in that order. It writes nothing when the
    ''' destination setting is empty or the folder does not exist. Exceptions are not caught here;
    ''' they reach the calling button handler.
    ''' </summary>
    Private Sub createDB_xbmc2set_backup()

        ' Now is read once, so every part of the file name comes from the moment the backup
        ' started.
        Dim DBTime As DateTime = DateTime.Now
        ' The day is written without a leading zero and the time only to the second, so two
        ' backups started within the same second target the same file, and the CREATE TABLE
        ' statements then throw because the tables already exist.
        Dim dateformattime = "yyyy.MM.d_HH.mm.ss"

        ' An empty destination skips everything without any message; the callers still report
        ' completion.
        If My.Settings.BackupDestination.Length > 0 Then

            Dim CmdCreateMovie As SQLiteCommand
            Dim CmdCreateSets As SQLiteCommand
            Dim CmdCreateGenre As SQLiteCommand
            Dim CmdCreateGenreLinkMovie As SQLiteCommand
            Dim CmdCreateFiles As SQLiteCommand
            Dim CmdCreatePath As SQLiteCommand
            Dim CmdCreateBookmark As SQLiteCommand
            Dim CmdCreateEpisode As SQLiteCommand

            If Directory.Exists(My.Settings.BackupDestination) Then

                ' The path is joined with a literal backslash, and the file name has no extension;
                ' SQLite creates the file on Open if it is absent.
                SQLconnectBackup.ConnectionString = "Data Source=" & My.Settings.BackupDestination & "\xbmc2set_backup_" & DBTime.ToString(dateformattime) & ";"
                SQLconnectBackup.Open()
                CmdCreateMovie = SQLconnectBackup.CreateCommand
                CmdCreateSets = SQLconnectBackup.CreateCommand
                CmdCreateGenre = SQLconnectBackup.CreateCommand
                CmdCreateGenreLinkMovie = SQLconnectBackup.CreateCommand
                CmdCreateFiles = SQLconnectBackup.CreateCommand
                CmdCreatePath = SQLconnectBackup.CreateCommand
                CmdCreateBookmark = SQLconnectBackup.CreateCommand
                CmdCreateEpisode = SQLconnectBackup.CreateCommand

                ' Every data column is TEXT, so values from the DataTables are stored with text
                ' affinity. The id column numbers rows in insertion order, and the *New columns
                ' are never filled by this method, which leaves them NULL.
                CmdCreateMovie.CommandText = "CREATE TABLE movie(id INTEGER PRIMARY KEY AUTOINCREMENT, idMovie TEXT, idFile TEXT, c00 TEXT, c07 TEXT, c14 TEXT, c18 TEXT, c21 TEXT, idSet TEXT, idMovieNew TEXT, idFileNew TEXT);"
                CmdCreateSets.CommandText = "CREATE TABLE sets(id INTEGER PRIMARY KEY AUTOINCREMENT, idSet TEXT, strSet TEXT);"
                CmdCreateGenre.CommandText = "CREATE TABLE genre(id INTEGER PRIMARY KEY AUTOINCREMENT, idGenre TEXT, strGenre TEXT);"
                CmdCreateGenreLinkMovie.CommandText = "CREATE TABLE genrelinkmovie(id INTEGER PRIMARY KEY AUTOINCREMENT, idGenre TEXT, idMovie TEXT, idMovieNew TEXT);"
                ' fileCount is not taken from the source rows; the files insert below fills it
                ' with a fixed marker.
                CmdCreateFiles.CommandText = "CREATE TABLE files(id INTEGER PRIMARY KEY AUTOINCREMENT, idFile TEXT, idPath TEXT, strFilename TEXT, playCount TEXT, lastPlayed TEXT, idFileNew TEXT, idPathNew TEXT, fileCount TEXT);"
                CmdCreatePath.CommandText = "CREATE TABLE path(id INTEGER PRIMARY KEY AUTOINCREMENT, idPath TEXT, strPath TEXT, idPathNew TEXT);"
                CmdCreateBookmark.CommandText = "CREATE TABLE bookmark(id INTEGER PRIMARY KEY AUTOINCREMENT, idBookmark TEXT, idFile TEXT, timeInSeconds TEXT, totalTimeInSeconds TEXT, player TEXT, playerState TEXT, type TEXT, idFileNew TEXT);"
                CmdCreateEpisode.CommandText = "CREATE TABLE episode(id INTEGER PRIMARY KEY AUTOINCREMENT, idEpisode TEXT, idFile TEXT, c00 TEXT, c17 TEXT, idFileNew TEXT, idEpisodeNew TEXT);"

                ' The tables declare no foreign keys, so the order in which they are created does
                ' not matter.
                CmdCreateMovie.ExecuteNonQuery()
                CmdCreateSets.ExecuteNonQuery()
                CmdCreateGenre.ExecuteNonQuery()
                CmdCreateGenreLinkMovie.ExecuteNonQuery()
                CmdCreateFiles.ExecuteNonQuery()
                CmdCreatePath.ExecuteNonQuery()
                CmdCreateBookmark.ExecuteNonQuery()
                CmdCreateEpisode.ExecuteNonQuery()

                ' These LINQ queries are deferred: each one reads its DataTable only when its For
                ' Each loop below runs, so rows changed before then are included. A missing column
                ' throws at that point, after the tables already exist in the file.
                Dim genresrowtobackup =
                    From genresbackuprow As DataRow In MysqlDtGenres.Rows
                    Select New With {
                        .idgenre = genresbackuprow("idgenre"),
                        .strGenre = genresbackuprow("strGenre")}

                Dim genrelinkmovierowtobackup =
                    From genrelinkmovierowbackuprow As DataRow In MysqlDtGenreslinkmovie.Rows
                    Select New With {
                        .idgenre = genrelinkmovierowbackuprow("idgenre"),
                        .idMovie = genrelinkmovierowbackuprow("idMovie")}

                Dim bookmarkrowtobackup =
                    From bookmarkrowbackuprow As DataRow In MysqlDtBookmark.Rows
                    Select New With {
                        .idBookmark = bookmarkrowbackuprow("idBookmark"),
                        .idFile = bookmarkrowbackuprow("idFile"),
                        .timeInSeconds = bookmarkrowbackuprow("timeInSeconds"),
                        .totalTimeInSeconds = bookmarkrowbackuprow("totalTimeInSeconds"),
                        .player = bookmarkrowbackuprow("player"),
                        .playerState = bookmarkrowbackuprow("playerState"),
                        .type = bookmarkrowbackuprow("type")}

                Dim setsrowtobackup =
                From setsrowbackuprow As DataRow In MysqlDtSets.Rows
                    Select New With {
                        .idset = setsrowbackuprow("idset"),
                        .strSet = setsrowbackuprow("strSet")}

                Dim moviesrowtobackup =
                From moviesrowbackuprow As DataRow In MysqlDtMovies.Rows
                    Select New With {
                        .idMovie = moviesrowbackuprow("idMovie"),
                        .idFile = moviesrowbackuprow("idFile"),
                        .c00 = moviesrowbackuprow("c00"),
                        .c07 = moviesrowbackuprow("c07"),
                        .c14 = moviesrowbackuprow("c14"),
                        .c18 = moviesrowbackuprow("c18"),
                        .c21 = moviesrowbackuprow("c21"),
                        .idSet = moviesrowbackuprow("idSet")}

                Dim pathrowtobackup =
                From pathrowbackuprow As DataRow In MysqlDtPath.Rows
                    Select New With {
                        .idPath = pathrowbackuprow("idPath"),
                        .strPath = pathrowbackuprow("strPath")}

                ' The rows are sorted by strFilename, so the backup's autoincrement id follows
                ' filename order, not idFile.
                Dim filesrowtobackup =
                From filesrowbackuprow As DataRow In MysqlDtFiles.Rows
                Order By filesrowbackuprow("strFilename")
                Select New With {
                    .idFile = filesrowbackuprow("idFile"),
                    .idPath = filesrowbackuprow("idPath"),
                    .strFilename = filesrowbackuprow("strFilename"),
                    .playCount = filesrowbackuprow("playCount"),
                    .lastPlayed = filesrowbackuprow("lastPlayed")}

                Dim episoderowtobackup =
               From episoderowbackuprow As DataRow In MysqlDtEpisode.Rows
                   Select New With {
                       .idEpisode = episoderowbackuprow("idEpisode"),
                       .idFile = episoderowbackuprow("idFile"),
                       .c00 = episoderowbackuprow("c00"),
                       .c17 = episoderowbackuprow("c17")}


                ' Each table gets its own transaction, committed before the next one begins. If an
                ' insert fails part-way, the tables already committed stay in the file and the
                ' exception leaves the method.
                SQLiteBackupTransaction = SQLconnectBackup.BeginTransaction
                ' SQLiteBackupCommand and SQLconnectBackup are class fields that this method only
                ' configures. Both must already be constructed before it runs.
                SQLiteBackupCommand.Transaction = SQLiteBackupTransaction
                SQLiteBackupCommand.CommandText = "INSERT INTO genre (idGenre,strGenre) VALUES (@idGenre,@strGenre)"
                ' The command is bound to the backup connection on every block, so it uses the
                ' same connection that the transaction was opened on.
                SQLiteBackupCommand.Connection = SQLconnectBackup
                For Each rowtobackup In genresrowtobackup
                    SQLiteBackupCommand.Parameters.AddWithValue("@idGenre", rowtobackup.idgenre)
                    SQLiteBackupCommand.Parameters.AddWithValue("@strGenre", rowtobackup.strGenre)
                    SQLiteBackupCommand.ExecuteNonQuery()
                    ' AddWithValue appends to the collection, so without this Clear the next row
                    ' would carry a second @idGenre and a second @strGenre.
                    SQLiteBackupCommand.Parameters.Clear()
                Next
                SQLiteBackupTransaction.Commit()
                SQLiteBackupTransaction.Dispose()

                SQLiteBackupTransaction = SQLconnectBackup.BeginTransaction
                SQLiteBackupCommand.Transaction = SQLiteBackupTransaction
                ' Only idGenre and idMovie are copied; idMovieNew stays NULL.
                SQLiteBackupCommand.CommandText = "INSERT INTO genrelinkmovie (idGenre,idMovie) VALUES (@idGenre,@idMovie)"
                SQLiteBackupCommand.Connection = SQLconnectBackup
                For Each rowtobackup In genrelinkmovierowtobackup
                    SQLiteBackupCommand.Parameters.AddWithValue("@idGenre", rowtobackup.idgenre)
                    SQLiteBackupCommand.Parameters.AddWithValue("@idMovie", rowtobackup.idMovie)
                    SQLiteBackupCommand.ExecuteNonQuery()
                    SQLiteBackupCommand.Parameters.Clear()
                Next
                SQLiteBackupTransaction.Commit()
                SQLiteBackupTransaction.Dispose()

                SQLiteBackupTransaction = SQLconnectBackup.BeginTransaction
                SQLiteBackupCommand.Transaction = SQLiteBackupTransaction
                ' All seven bookmark fields are copied as they are; idFileNew stays NULL.
                SQLiteBackupCommand.CommandText = "INSERT INTO bookmark (idBookmark,idFile,timeInSeconds,totalTimeInSeconds,player,playerState,type) VALUES (@idBookmark,@idFile,@timeInSeconds,@totalTimeInSeconds,@player,@playerState,@type)"
                SQLiteBackupCommand.Connection = SQLconnectBackup
                For Each rowtobackup In bookmarkrowtobackup
                    SQLiteBackupCommand.Parameters.AddWithValue("@idBookmark", rowtobackup.idBookmark)
                    SQLiteBackupCommand.Parameters.AddWithValue("@idFile", rowtobackup.idFile)
                    SQLiteBackupCommand.Parameters.AddWithValue("@timeInSeconds", rowtobackup.timeInSeconds)
                    SQLiteBackupCommand.Parameters.AddWithValue("@totalTimeInSeconds", rowtobackup.totalTimeInSeconds)
                    SQLiteBackupCommand.Parameters.AddWithValue("@player", rowtobackup.player)
                    SQLiteBackupCommand.Parameters.AddWithValue("@playerState", rowtobackup.playerState)
                    SQLiteBackupCommand.Parameters.AddWithValue("@type", rowtobackup.type)
                    SQLiteBackupCommand.ExecuteNonQuery()
                    SQLiteBackupCommand.Parameters.Clear()
                Next
                SQLiteBackupTransaction.Commit()
                SQLiteBackupTransaction.Dispose()


                SQLiteBackupTransaction = SQLconnectBackup.BeginTransaction
                SQLiteBackupCommand.Transaction = SQLiteBackupTransaction
                ' Sets are written before movies, but nothing in the backup schema enforces that
                ' order.
                SQLiteBackupCommand.CommandText = "INSERT INTO sets (idSet,strSet) VALUES (@idSet,@strSet)"
                SQLiteBackupCommand.Connection = SQLconnectBackup
                For Each rowtobackup In setsrowtobackup
                    SQLiteBackupCommand.Parameters.AddWithValue("@idSet", rowtobackup.idset)
                    SQLiteBackupCommand.Parameters.AddWithValue("@strSet", rowtobackup.strSet)
                    SQLiteBackupCommand.ExecuteNonQuery()
                    SQLiteBackupCommand.Parameters.Clear()
                Next
                SQLiteBackupTransaction.Commit()
                SQLiteBackupTransaction.Dispose()


                SQLiteBackupTransaction = SQLconnectBackup.BeginTransaction
                SQLiteBackupCommand.Transaction = SQLiteBackupTransaction
                ' Eight movie fields are copied; idMovieNew and idFileNew stay NULL.
                SQLiteBackupCommand.CommandText = "INSERT INTO movie (idMovie,idFile,c00,c07,c14,c18,c21,idSet) VALUES (@idMovie,@idFile,@c00,@c07,@c14,@c18,@c21,@idSet)"
                SQLiteBackupCommand.Connection = SQLconnectBackup
                For Each rowtobackup In moviesrowtobackup
                    SQLiteBackupCommand.Parameters.AddWithValue("@idMovie", rowtobackup.idMovie)
                    SQLiteBackupCommand.Parameters.AddWithValue("@idFile", rowtobackup.idFile)
                    SQLiteBackupCommand.Parameters.AddWithValue("@c00", rowtobackup.c00)
                    SQLiteBackupCommand.Parameters.AddWithValue("@c07", rowtobackup.c07)
                    SQLiteBackupCommand.Parameters.AddWithValue("@c14", rowtobackup.c14)
                    SQLiteBackupCommand.Parameters.AddWithValue("@c18", rowtobackup.c18)
                    SQLiteBackupCommand.Parameters.AddWithValue("@c21", rowtobackup.c21)
                    SQLiteBackupCommand.Parameters.AddWithValue("@idSet", rowtobackup.idSet)
                    SQLiteBackupCommand.ExecuteNonQuery()
                    SQLiteBackupCommand.Parameters.Clear()
                Next
                SQLiteBackupTransaction.Commit()
                SQLiteBackupTransaction.Dispose()


                SQLiteBackupTransaction = SQLconnectBackup.BeginTransaction
                SQLiteBackupCommand.Transaction = SQLiteBackupTransaction
                ' Paths keep their source idPath; idPathNew stays NULL.
                SQLiteBackupCommand.CommandText = "INSERT INTO path (idPath,strPath) VALUES (@idPath,@strPath)"
                SQLiteBackupCommand.Connection = SQLconnectBackup
                For Each rowtobackup In pathrowtobackup
                    SQLiteBackupCommand.Parameters.AddWithValue("@idPath", rowtobackup.idPath)
                    SQLiteBackupCommand.Parameters.AddWithValue("@strPath", rowtobackup.strPath)
                    SQLiteBackupCommand.ExecuteNonQuery()
                    SQLiteBackupCommand.Parameters.Clear()
                Next
                SQLiteBackupTransaction.Commit()
                SQLiteBackupTransaction.Dispose()


                SQLiteBackupTransaction = SQLconnectBackup.BeginTransaction
                SQLiteBackupCommand.Transaction = SQLiteBackupTransaction
                SQLiteBackupCommand.CommandText = "INSERT INTO files (idFile,idPath,strFilename,playCount,lastPlayed,fileCount) VALUES (@idFile,@idPath,@strFilename,@playCount,@lastPlayed,@fileCount)"
                SQLiteBackupCommand.Connection = SQLconnectBackup
                ' Because this query is sorted, the rows go in by strFilename. For example, files
                ' named b.avi and a.avi receive backup ids 1 for a.avi and 2 for b.avi, whatever
                ' their idFile values are.
                For Each rowtobackup In filesrowtobackup
                    SQLiteBackupCommand.Parameters.AddWithValue("@idFile", rowtobackup.idFile)
                    SQLiteBackupCommand.Parameters.AddWithValue("@idPath", rowtobackup.idPath)
                    SQLiteBackupCommand.Parameters.AddWithValue("@strFilename", rowtobackup.strFilename)
                    SQLiteBackupCommand.Parameters.AddWithValue("@playCount", rowtobackup.playCount)
                    SQLiteBackupCommand.Parameters.AddWithValue("@lastPlayed", rowtobackup.lastPlayed)
                    ' Every backed-up file row gets the same literal "#" in fileCount.
                    SQLiteBackupCommand.Parameters.AddWithValue("@fileCount", "#")
                    SQLiteBackupCommand.ExecuteNonQuery()
                    SQLiteBackupCommand.Parameters.Clear()
                Next
                SQLiteBackupTransaction.Commit()
                SQLiteBackupTransaction.Dispose()

                SQLiteBackupTransaction = SQLconnectBackup.BeginTransaction
                SQLiteBackupCommand.Transaction = SQLiteBackupTransaction
                ' Episodes keep only idEpisode, idFile, c00 and c17; idFileNew and idEpisodeNew
                ' stay NULL.
                SQLiteBackupCommand.CommandText = "INSERT INTO episode (idEpisode,idFile,c00,c17) VALUES (@idEpisode,@idFile,@c00,@c17)"
                SQLiteBackupCommand.Connection = SQLconnectBackup
                For Each rowtobackup In episoderowtobackup
                    SQLiteBackupCommand.Parameters.AddWithValue("@idEpisode", rowtobackup.idEpisode)
                    SQLiteBackupCommand.Parameters.AddWithValue("@idFile", rowtobackup.idFile)
                    SQLiteBackupCommand.Parameters.AddWithValue("@c00", rowtobackup.c00)
                    SQLiteBackupCommand.Parameters.AddWithValue("@c17", rowtobackup.c17)
                    SQLiteBackupCommand.ExecuteNonQuery()
                    SQLiteBackupCommand.Parameters.Clear()
                Next
                SQLiteBackupTransaction.Commit()
                SQLiteBackupTransaction.Dispose()


                ' The connection is closed, not disposed: the next backup and the restore reuse it.
                SQLconnectBackup.Close()
                ' The create commands are disposed only after the connection is closed; they have
                ' not been used since the tables were created.
                CmdCreateMovie.Dispose()
                CmdCreateSets.Dispose()
                CmdCreateGenre.Dispose()
                CmdCreateGenreLinkMovie.Dispose()
                CmdCreateFiles.Dispose()
                CmdCreatePath.Dispose()
                CmdCreateBookmark.Dispose()
                CmdCreateEpisode.Dispose()

            Else
                ' A destination folder that no longer exists also ends the method silently, and
                ' the file is never opened.
                Exit Sub
            End If
        End If

    End Sub
    ''' <summary>
    ''' Errors are shown as the message followed by the full exception text. "done" appears
    ''' afterwards in every case, including after a failure or when nothing was written.
    ''' </summary>
    Private Sub Button4_Click_3(sender As System.Object, e As System.EventArgs) Handles Button4.Click

        Try
            createDB_xbmc2set_backup()
        Catch ex As Exception
            MsgBox(ex.Message & ex.ToString)
        End Try
        MsgBox("done")

    End Sub
    Private Sub Button14_Click_2(sender As System.Object, e As System.EventArgs) Handles Button14.Click

        ' The bar is reset before restoreGetTables runs, so its progress starts from zero.
        ProgressBar1.Value = 0
        restoreGetTables()

    End Sub
    Private Sub Button15_Click(sender As System.Object, e As System.EventArgs) Handles Button15.Click

        ProgressBar1.Value = 0
        ' Reads the backup again with the ids Button14 matched.
        restoreGetNewTables()
        restoreImport_sqlite()

    End Sub
    Private Sub Button16_Click_1(sender As System.Object, e As System.EventArgs) Handles Button16.Click

        ' Hides the main panel and tree and raises the backup and restore panels, replacing
        ' Button1 and Button3 with the destination box and its browse button.
        Panel1.SendToBack()
        TreeView1.SendToBack()
        Panel4.BringToFront()
        Panel5.BringToFront()
        Panel5.Visible = True
        Panel6.BringToFront()
        Panel6.Visible = True
        Button3.Visible = False
        Button1.Visible = False
        txtDestination.Visible = True
        Button18.Visible = True
    End Sub
    Private Sub Label18_Click(sender As System.Object, e As System.EventArgs) Handles Label18.Click

    End Sub
    Private Sub Button25_Click(sender As System.Object, e As System.EventArgs) Handles Button25.Click

        ProgressBar1.Value = 0
        ' The order matters: fixUTF8 (MySQL only) runs first, then restoreGetTables, then
        ' restoreGetNewTables, and only after that the import for the chosen backend.
        If My.Settings.Connection = "MySQL" Then fixUTF8()
        restoreGetTables()
        restoreGetNewTables()

        ' Only the exact values "SQLite" and "MySQL" trigger an import. With any other value, the
        ' tables are still read and the list view is still filled, but no import runs and
        ' clearDataTables is not called.
        If My.Settings.Connection = "SQLite" Then

            restoreImport_sqlite()
            clearDataTables()
            ' Drawing is suspended while the library reconnects and the combo is refilled, and
            ' resumed once both are done.
            SuspendDrawing(Me)
            connectToSQLite_Frodo()
            ' The items are cleared first, so fillCombo starts from an empty list.
            cboMain.Items.Clear()
            fillCombo()
            ResumeDrawing(Me)
        End If


        If My.Settings.Connection = "MySQL" Then

            restoreImport_mysql()
            clearDataTables()
            SuspendDrawing(Me)
            ConnectToMySQL_Frodo()
            cboMain.Items.Clear()
            fillCombo()
            ResumeDrawing(Me)
        End If

        ' clearDataTables emptied the list and tree: they show the restored library again.
        fillListView_Frodo()
        ' The tree is rebuilt only in sets mode; other tree types keep what clearDataTables left.
        If My.Settings.TreeType = "SETS" Then fillTreeView_Frodo_Sets()

        MsgBox("Job Completed")

    End Sub
    Private Sub Button18_Click_2(sender As System.Object, e As System.EventArgs) Handles Button18.Click

        getOutputFolder()

    End Sub
    ''' <summary>
    ''' Lets the user choose the backup folder, shows it in txtDestination and saves it as the
    ''' setting that createDB_xbmc2set_backup reads.
    ''' </summary>
    Private Sub getOutputFolder()

        Dim FolderBrowserDialog2 As New FolderBrowserDialog

        ' The box is cleared before the dialog opens, so cancelling leaves it empty while the
        ' saved setting keeps the previous folder.
        txtDestination.Clear()
        FolderBrowserDialog2.Description = "Please select destination folder."
        ' Without a new-folder button, the user can only pick a folder that already exists, which
        ' is what the backup's Directory.Exists check requires.
        FolderBrowserDialog2.ShowNewFolderButton = False
        FolderBrowserDialog2.RootFolder = System.Environment.SpecialFolder.Desktop
        FolderBrowserDialog2.SelectedPath = My.Computer.FileSystem.SpecialDirectories.Desktop

        If FolderBrowserDialog2.ShowDialog = DialogResult.OK Then
            txtDestination.Text = FolderBrowserDialog2.SelectedPath
            My.Settings.BackupDestination = FolderBrowserDialog2.SelectedPath
            ' Saving persists the folder across sessions, not just for this run.
            My.Settings.Save()
        End If

    End Sub
    Private Sub Button19_Click_1(sender As System.Object, e As System.EventArgs) Handles Button19.Click

        chooseBackupFile()

    End Sub
    ''' <summary>
    ''' Behaves like Button4_Click_3, including showing its message after an error, but ends with
    ''' "Job Completed".
    ''' </summary>
    Private Sub Button23_Click_1(sender As System.Object, e As System.EventArgs) Handles Button23.Click

        Try
            createDB_xbmc2set_backup()
        Catch ex As Exception
            MsgBox(ex.Message & ex.ToString)
        End Try
        MsgBox("Job Completed")

    End Sub
    Private Sub Button26_Click(sender As System.Object, e As System.EventArgs) Handles Button26.Click

        ' Drawing is suspended and immediately resumed, with nothing done in between.
        SuspendDrawing(Me)
        ResumeDrawing(Me)
    End Sub

    ''' <summary>
    ''' Reports, one message box each, played file names that occur exactly twice in MysqlDtFiles,
    ''' compared without regard to case.
    ''' </summary>
    Private Sub dupes()

        ' Only rows with a non-zero playCount are kept; a null playCount reads as 0.
        Dim dupeslist =
                From row As DataRow In MysqlDtFiles.Rows
                Where Val(row("playCount").ToString) <> 0
                Select New With {
                    .strName = row("strFilename")}

        ' Each played row is checked against every row in the table, unplayed ones included.
        For Each row In dupeslist

            Dim filename = row.strName.ToString.ToUpper

            ' Both sides are upper-cased, so A.mkv and a.MKV count as the same name.
            Dim dupesCount = (From rows As DataRow In MysqlDtFiles.Rows
            Where rows.Field(Of String)("strFilename").ToUpper = filename).Count

            ' Only a count of exactly 2 is reported; three copies show nothing. For example, if
            ' A.mkv has playCount 1 and a.MKV has 0, only the first is kept by the filter, its
            ' count is 2, and one message appears. If both were played, the same name would be
            ' reported twice.
            If dupesCount = 2 Then

                MsgBox(filename & " Count: " & dupesCount)

            End If

        Next

    End Sub


End Class
