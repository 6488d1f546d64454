Imports System.Data.SQLite

''' <summary>Backup panel: back up into a SQLite file, match it, import and restore it (J32-J34).</summary>
Public Class BackupTests

    ''' <summary>Connects, opens the backup panel and sets a new folder as Button18's dialog would.</summary>
    Private Function OpenPanel(ByVal backend As String) As MainWindow
        Dim f = Connect(backend)
        f.Button16.PerformClick()
        ' The folder is chosen after the panel opens, so the new empty folder replaces whatever
        ' the panel put in txtDestination. Messages is cleared last, so tests see only the
        ' messages from their own clicks.
        ChooseFolder(f)
        Messages.Clear()
        Return f
    End Function

    Private Sub ChooseFolder(ByVal f As MainWindow)
        ' A GUID in the name gives each call an empty folder of its own. That lets tests expect
        ' exactly one file after a backup with Directory.GetFiles(...).Single().
        f.txtDestination.Text = Path.Combine(Path.GetTempPath(), "backup-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(f.txtDestination.Text)
        ' The setting is written as well as the text box, because later steps and tests read
        ' Settings.BackupDestination rather than the control.
        Settings.BackupDestination = f.txtDestination.Text
    End Sub

    ''' <summary>Runs sql on a SQLite file (the backup or the local file) and returns the first value.</summary>
    Private Function FileScalar(ByVal file As String, ByVal sql As String) As String
        ' Opens its own connection, apart from the main window's, so the check reads what is on
        ' disk. Convert.ToString turns a null or DBNull result into an empty string.
        Using conn As New SQLiteConnection("Data Source=" & file & ";")
            conn.Open()
            Return Convert.ToString(New SQLiteCommand(sql, conn).ExecuteScalar())
        End Using
    End Function

    <Fact>
    Public Sub J32_PanelOpensAndGoesBack()
        Dim f = Connect("SQLite")
        f.Button16.PerformClick()
        ' The backup panel needs all four controls shown at once. The child-index check needs
        ' Panel4 ahead of TreeView1 in z-order, where a lower index is nearer the front.
        Assert.True(f.Panel5.Visible And f.Panel6.Visible And f.txtDestination.Visible And f.Button18.Visible)
        Assert.True(f.Controls.GetChildIndex(f.Panel4) < f.Controls.GetChildIndex(f.TreeView1))
        Assert.False(f.Button1.Visible)
        ' Button24 goes back: it hides the four controls again and shows Button1.
        f.Button24.PerformClick()
        Assert.False(f.Panel5.Visible Or f.Panel6.Visible Or f.txtDestination.Visible Or f.Button18.Visible)
        Assert.True(f.Button1.Visible)
        Close(f)
    End Sub

    <Fact>
    Public Sub J34_CancelledChoiceKeepsBackup()
        Dim f = Connect("SQLite")
        f.Button16.PerformClick()
        ' The saved restore path is set before the click so that the test can see it survive.
        Settings.BackupRestore = "/tmp/chosen.db"
        Settings.Save()
        f.mySourceFile.Text = Settings.BackupRestore
        ' The Driver's timer closes Button19's file dialog, which cancels it. The text box and the
        ' saved setting must then both still hold the earlier choice.
        f.Button19.PerformClick()
        Assert.Equal("/tmp/chosen.db", f.mySourceFile.Text)
        ' Reload rereads the stored settings, which shows that the cancelled choice did not
        ' overwrite the saved value.
        Settings.Reload()
        Assert.Equal("/tmp/chosen.db", Settings.BackupRestore)
        Close(f)
    End Sub

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J33_BackUpWritesBackupFile(ByVal backend As String)
        Dim f = OpenPanel(backend)
        f.Button4.PerformClick()
        Dim file = Directory.GetFiles(f.txtDestination.Text).Single()
        ' The expected string is the row counts of movie, sets, genre, genrelinkmovie, files,
        ' path, bookmark and episode, joined by commas. The same counts hold for both backends,
        ' and the backup is read as a SQLite file in both cases.
        Assert.Equal("8,2,3,10,14,14,3,6", FileScalar(file, "SELECT (SELECT count(*) FROM movie) || ',' || (SELECT count(*) FROM sets) || ',' || (SELECT count(*) FROM genre) || ',' || " &
            "(SELECT count(*) FROM genrelinkmovie) || ',' || (SELECT count(*) FROM files) || ',' || (SELECT count(*) FROM path) || ',' || (SELECT count(*) FROM bookmark) || ',' || (SELECT count(*) FROM episode)"))
        ' A second fresh folder is chosen before Button23, so a single file in it shows that
        ' Button23 wrote its own backup.
        ChooseFolder(f)
        f.Button23.PerformClick()
        Assert.Single(Directory.GetFiles(f.txtDestination.Text))
        ' 'done' comes from the Button4 backup and 'Job Completed' from Button23, in that order.
        Assert.Equal(New String() {"done", "Job Completed"}, Messages.ToArray())
        Close(f)
    End Sub

    <Fact>
    Public Sub J33_MissingFolderWritesNothing()
        Dim f = OpenPanel("SQLite")
        ' The destination is deleted after it was set. Button4 must then not recreate it and must
        ' only report done.
        Directory.Delete(Settings.BackupDestination)
        f.Button4.PerformClick()
        Assert.False(Directory.Exists(Settings.BackupDestination))
        ' A single 'done' shows that no completion message followed for the missing folder.
        Assert.Equal(New String() {"done"}, Messages.ToArray())
        Close(f)
    End Sub

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J34_MatchAndImportIntoLocalFile(ByVal backend As String)
        Dim f = OpenPanel(backend)
        f.Button4.PerformClick()
        ' The backup just written becomes the source for matching and import; the text box and the
        ' setting both point at it.
        f.mySourceFile.Text = Directory.GetFiles(Settings.BackupDestination).Single()
        Settings.BackupRestore = f.mySourceFile.Text
        ' Open makes no local SQLite file for MySQL, so one is made here. The import writes into
        ' Settings.LocalDatabase for either backend.
        If backend = "MySQL" Then Settings.LocalDatabase = NewSqliteFile()
        ' Renaming set 1 and emptying bookmark make the local file differ from the backup, so the
        ' asserts after Button15 show values that came back from it.
        FileScalar(Settings.LocalDatabase, "UPDATE sets SET strSet = 'Renamed' WHERE idSet = 1; DELETE FROM bookmark")
        f.Button14.PerformClick()
        ' After Button14 matches files, all 14 rows of the backup's files table have a non-null
        ' idFileNew, since count(column) skips nulls.
        Assert.Equal("14", FileScalar(f.mySourceFile.Text, "SELECT count(idFileNew) FROM files"))
        f.Button15.PerformClick()
        ' After Button15, the set name is back from the backup and bookmark 2 exists again,
        ' pointing at file 1.
        Assert.Equal("Harbor Collection", FileScalar(Settings.LocalDatabase, "SELECT strSet FROM sets WHERE idSet = 1"))
        Assert.Equal("1", FileScalar(Settings.LocalDatabase, "SELECT idFile FROM bookmark WHERE idBookmark = 2"))
        ' Again after a full bar.
        f.Button15.PerformClick()
        ' After a second import, Button14 must still run and set Label19 to the matching status.
        f.Button14.PerformClick()
        Assert.Equal("Status: Matching files", f.Label19.Text)
        Close(f)
    End Sub

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J34_FullRestoreBringsBackupBack(ByVal backend As String)
        Dim f = OpenPanel(backend)
        ' A genre of TV shows only, in the library when it is backed up.
        Query("INSERT INTO genre (idGenre, strGenre) VALUES (4, 'Mystery')")
        ' Genre 4 is linked only to show 3 and to no movie, so the restore must keep a genre that
        ' no movie uses.
        Query("INSERT INTO genrelinktvshow (idGenre, idShow) VALUES (4, 3)")
        ' Connecting again reloads the window from the edited library before the backup is taken.
        f.ConnectToolStripMenuItem.PerformClick()
        f.Button4.PerformClick()
        ' Then the media center refreshes movie 4: a new id, no set, no genres.
        For Each change In {"UPDATE sets SET strSet = 'Renamed' WHERE idSet = 1", "UPDATE genre SET strGenre = 'Renamed' WHERE idGenre = 1", "UPDATE movie SET idMovie = 9, idSet = NULL WHERE idMovie = 4",
                            "DELETE FROM genrelinkmovie WHERE idMovie = 4", "UPDATE bookmark SET timeInSeconds = 5 WHERE idBookmark = 2", "UPDATE files SET playCount = NULL WHERE idFile = 1"}
            ' Each edit changes a value that a later assert expects the restore to bring back.
            ' Because movie 4 becomes id 9, the asserts on movie 9 show that the restore finds it
            ' without its old idMovie.
            Query(change)
        Next
        f.ConnectToolStripMenuItem.PerformClick()
        f.mySourceFile.Text = Directory.GetFiles(Settings.BackupDestination).Single()
        Settings.BackupRestore = f.mySourceFile.Text
        ' Button25 runs the full restore from mySourceFile into the connected backend.
        f.Button25.PerformClick()
        Assert.Equal("Harbor Collection", Scalar("SELECT strSet FROM sets WHERE idSet = 1"))
        Assert.Equal("Action", Scalar("SELECT strGenre FROM genre WHERE idGenre = 1"))
        Assert.Equal("Mystery", Scalar("SELECT strGenre FROM genre WHERE idGenre = 4"))
        ' Movie 9 gets set 1 and genre 1 back, although the backup stored them under idMovie 4.
        Assert.Equal("1", Scalar("SELECT idSet FROM movie WHERE idMovie = 9"))
        Assert.Equal("1", Scalar("SELECT idGenre FROM genrelinkmovie WHERE idMovie = 9"))
        Assert.Equal("600", Scalar("SELECT timeInSeconds FROM bookmark WHERE idBookmark = 2"))
        Assert.Equal("2", Scalar("SELECT playCount FROM files WHERE idFile = 1"))
        ' TreeTexts reads only top-level nodes, so this checks that the window was refreshed with
        ' both sets after the restore.
        Assert.Equal(New String() {"Harbor Collection", "Orchard Saga (1 item)"}, TreeTexts(f).ToArray())
        ' Three combo items remain: the two media folders and Reset.
        Assert.Equal(3, f.cboMain.Items.Count)
        Assert.Equal("Job Completed", Messages.Last())
        Close(f)
    End Sub

End Class
