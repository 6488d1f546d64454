''' <summary>
''' Maintenance buttons of Panel2 on the MariaDB database. The program's fixed C:\ paths land, under
''' Mono, in the folder ./C:/ (XML files) or in a file named as written (SQLite).
''' </summary>
Public Class MaintenanceTests

    ''' <summary>
    ''' Name of the XML file Button8 imports from the C: folder; the J28 tests copy or write it
    ''' there before clicking.
    ''' </summary>
    Private Const ImportFile As String = "bookmarks_2013.07.10_10.08.06.xml"
    ''' <summary>
    ''' Button9's fixed file; tests create and change its contents through OnFixedSqlite before they
    ''' click.
    ''' </summary>
    Private Const FixedSqlite As String = "C:\Users\BELREZO\AppData\Roaming\XBMC\userdata\Database\MyVideos60.db"

    ''' <summary>
    ''' Joins every column of the first result row with "|", so a check on several columns is one
    ''' string; for example, playCount 1 and lastPlayed give "1|2024-04-01 20:00:00". Rows(0) throws
    ''' when the query returns no row.
    ''' </summary>
    Private Function Row(ByVal sql As String) As String
        Return String.Join("|", Query(sql).Rows(0).ItemArray)
    End Function

    ''' <summary>Runs SQL on Button9's fixed file (SQLite keeps the \ in its name, Mono's File would not).</summary>
    Private Sub OnFixedSqlite(ByVal sql As String)
        ' System.Data.SQLite creates the file when it is missing, so the first test to touch it
        ' starts from an empty database.
        Using conn As New Data.SQLite.SQLiteConnection("Data Source=" & FixedSqlite & ";")
            conn.Open()
            ' Call New ... is how VB runs a method on a newly built object as a statement; the
            ' Using closes the connection afterwards.
            Call New Data.SQLite.SQLiteCommand(sql, conn).ExecuteNonQuery()
        End Using
    End Sub

    <Fact>
    Public Sub J25_ConvertToUtf8()
        ' The checks read information_schema for table collations and column types, then confirm
        ' that an accented title still reads back the same.
        Dim f = Connect("MySQL")
        f.Button6.PerformClick()
        Assert.Equal("done", Messages.Last())
        Assert.Equal("Converting: path", f.Label1.Text)
        ' Counts the tables of the connected schema whose collation is utf8mb3 after the
        ' conversion; 37 are expected.
        Assert.Equal("37", Scalar("SELECT COUNT(*) FROM information_schema.TABLES WHERE TABLE_SCHEMA = DATABASE() AND TABLE_COLLATION LIKE 'utf8mb3%'"))
        Assert.Equal("varchar(255)|utf8mb3", Row("SELECT COLUMN_TYPE, CHARACTER_SET_NAME FROM information_schema.COLUMNS WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = 'files' AND COLUMN_NAME = 'strFilename'"))
        ' This only holds if the conversion kept the accented characters rather than altering the
        ' stored bytes.
        Assert.Equal("Le Port Éloigné", Scalar("SELECT c16 FROM movie WHERE idMovie = 1"))
        Close(f)
    End Sub

    <Fact>
    Public Sub J26_TvColumnsToUtf8()
        Dim f = Connect("MySQL")
        f.Button2.PerformClick()
        ' This button reports "Done" with a capital D, unlike the other buttons' "done".
        Assert.Equal("Done", Messages.Last())
        Assert.Equal("23", Scalar("SELECT COUNT(*) FROM information_schema.COLUMNS WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = 'tvshow' AND CHARACTER_SET_NAME = 'utf8mb3'"))
        Close(f)
    End Sub

    <Fact>
    Public Sub J27_ExportWritesBookmarksAndWatchedStatus()
        Dim f = Connect("MySQL")
        ' The export goes to the user's documents folder (the home folder under Mono), not C:\.
        Dim folder As New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments))
        ' Earlier exports are removed first, so the Single() below can only find the file this
        ' click writes.
        For Each old In folder.GetFiles("bookmarks_2*")
            old.Delete()
        Next
        f.Button7.PerformClick()
        Assert.Equal("done", Messages.Last())
        Dim xml As New Xml.XmlDocument
        ' Single throws if no file or several files match, so the export must write exactly one.
        Dim exported = folder.GetFiles("bookmarks_*.xml").Single()
        xml.Load(exported.FullName)
        exported.Delete()
        Assert.Equal(6, xml.SelectNodes("bookmarks/Path").Count)
        Dim harbor = xml.SelectSingleNode("bookmarks/Path[idFile='1']")
        ' The child elements are joined as name=text in document order, which pins both their
        ' order and their values; the watched data are carried as attributes instead.
        Assert.Equal("idPath=1 timeInSeconds=600 totalTimeInSeconds=6120 player=VideoPlayer Filename=The Long Harbor (2004).mkv PathName=/srv/media/Movies/The Long Harbor (2004)/ playCount=2 idFile=1 type=0",
                     String.Join(" ", harbor.ChildNodes.Cast(Of Xml.XmlNode).Select(Function(n) n.Name & "=" & n.InnerText)))
        Assert.Equal("2024-02-10 21:15:00", harbor.Attributes("LastPlayedWatched").Value)
        Assert.Equal("3", xml.SelectSingleNode("bookmarks/Path[Filename='Midnight Orchard.mkv']/@playCountWatched").Value)
        Close(f)
    End Sub

    <Fact>
    Public Sub J28_ImportWritesBookmarksAndWatchedStatus()
        Dim f = Connect("MySQL")
        ' Passing True overwrites a copy that an earlier test left behind.
        File.Copy(Path.Combine(RepoFolder(), "stubs", ImportFile), Path.Combine(Directory.CreateDirectory("C:").FullName, ImportFile), True)
        f.Button8.PerformClick()
        Assert.Equal("done", Messages.Last())
        Assert.Equal("Job Completed", f.Label1.Text)
        Assert.Equal("2000|5580|VideoPlayer|1", Row("SELECT timeInSeconds, totalTimeInSeconds, player, type FROM bookmark WHERE idFile = 2"))
        ' Three bookmarks in total once the import has run.
        Assert.Equal("3", Scalar("SELECT COUNT(*) FROM bookmark"))
        ' playCount and lastPlayed come from the watched status in the imported file.
        Assert.Equal("1|2024-04-01 20:00:00", Row("SELECT playCount, lastPlayed FROM files WHERE idFile = 2"))
        Assert.Equal("2|2024-04-02 21:30:00", Row("SELECT playCount, lastPlayed FROM files WHERE idFile = 7"))
        Close(f)
    End Sub

    <Fact>
    Public Sub J28_ImportFindsDvdBookmarkByItsFolder()
        Dim f = Open("MySQL")
        ' A DVD stored as VIDEO_TS.IFO under its VIDEO_TS folder; the import has to find this row
        ' from the full path in the XML.
        Query("INSERT INTO path (idPath, strPath) VALUES (90, '/srv/media/Movies/Dvd Film/VIDEO_TS/'); INSERT INTO files (idFile, idPath, strFilename) VALUES (90, 90, 'VIDEO_TS.IFO')")
        ' Replaces the shared import file with a single item that points at the DVD.
        File.WriteAllText(Path.Combine(Directory.CreateDirectory("C:").FullName, ImportFile), "<bookmarks><item><name>VIDEO_TS.IFO</name><path>/srv/media/Movies/Dvd Film/VIDEO_TS/VIDEO_TS.IFO</path><timeinseconds>300</timeinseconds><totaltimeinseconds>600</totaltimeinseconds><player>VideoPlayer</player><type>1</type></item></bookmarks>")
        ' Open leaves the window unconnected, so the menu connects it once the rows are in place.
        f.ConnectToolStripMenuItem.PerformClick()
        f.Button8.PerformClick()
        ' The stock import file is restored before the assertion, so a failure cannot leave the
        ' one-item file behind for other tests.
        File.Copy(Path.Combine(RepoFolder(), "stubs", ImportFile), Path.Combine("C:", ImportFile), True)
        Assert.Equal("300|600", Row("SELECT timeInSeconds, totalTimeInSeconds FROM bookmark WHERE idFile = 90"))
        Close(f)
    End Sub

    <Fact>
    Public Sub J29_MarkAllUnwatched()
        Dim f = Connect("MySQL")
        f.Button13.PerformClick()
        Assert.Equal("done", Messages.Last())
        Assert.Equal("0|0", Row("SELECT (SELECT COUNT(*) FROM bookmark), (SELECT COUNT(*) FROM files WHERE playCount IS NOT NULL OR lastPlayed IS NOT NULL)"))
        ' All 14 file rows remain: only bookmarks and play data are cleared.
        Assert.Equal("14", Scalar("SELECT COUNT(*) FROM files"))
        Close(f)
    End Sub

    <Fact>
    Public Sub J30_EmptyTheLibrary()
        Dim f = Connect("MySQL")
        f.Button12.PerformClick()
        Assert.Equal("done", Messages.Last())
        For Each table In {"movie", "tvshow", "episode", "files", "path", "sets", "genre", "actors", "bookmark", "directorlinkmovie", "writerlinkepisode"}
            ' The table name is part of both strings, so a failure shows which table kept rows.
            Assert.Equal(table & " 0", table & " " & Scalar("SELECT COUNT(*) FROM " & table))
        Next
        Close(f)
    End Sub

    <Fact>
    Public Sub J31_RemainingButtonsRun()
        Dim f = Connect("MySQL")
        ' Cleared so that only the messages of these four clicks count; two of them report "done".
        Messages.Clear()
        For Each b In {f.Button10, f.Button11, f.Button27, f.Button26}
            b.PerformClick()
        Next
        Assert.Equal(New String() {"done", "done"}, Messages.ToArray())
        ' The bookmark of file 1 still holds 600, so none of these buttons removed it.
        Assert.Equal("600", Scalar("SELECT timeInSeconds FROM bookmark WHERE idFile = 1"))
        Close(f)
    End Sub

    <Fact>
    Public Sub J31_Button9LoadsFixedSqliteFile()
        ' Fills the fixed file with library tables before the window opens.
        OnFixedSqlite(StandInSqlite())
        Dim f = Open("MySQL")
        f.Button9.PerformClick()
        Assert.Equal(New String() {"Connection to Database has been opened."}, Messages.ToArray())
        Assert.Equal("Status: Connected", f.Label1.Text)
        Assert.Contains("Copper Sky (2019)", ListTexts(f))
        Close(f)
    End Sub

    <Fact>
    Public Sub J31_Button9WithoutLibraryTablesShowsError()
        ' Without a movie table Button9 fails, and the SQLite error becomes the only message.
        OnFixedSqlite("DROP TABLE IF EXISTS movie")
        Dim f = Open("MySQL")
        f.Button9.PerformClick()
        Assert.Contains("no such table: movie", Messages.Single())
        Close(f)
    End Sub

    <Fact>
    Public Sub J31_Button9AgainAfterAnErrorAndAfterLoading()
        OnFixedSqlite("DROP TABLE IF EXISTS movie")
        Dim f = Open("MySQL")
        ' The first click fails; the file is then refilled and clicked twice, and both clicks must
        ' succeed without adding a title twice to the list.
        f.Button9.PerformClick()
        OnFixedSqlite(StandInSqlite())
        f.Button9.PerformClick()
        f.Button9.PerformClick()
        ' Skip(1) drops the error message from the first click.
        Assert.Equal(New String() {"Connection to Database has been opened.", "Connection to Database has been opened."}, Messages.Skip(1).ToArray())
        Assert.Single(ListTexts(f).Where(Function(t) t = "Copper Sky (2019)"))
        Close(f)
    End Sub

    <Fact>
    Public Sub J03_ConnectToSQLiteLoadsTheLocalFile()
        Dim f = Open("SQLite")
        ' Reaches the window's private connectToSQLite directly; with the SQLite setting it loads
        ' titles from the local file.
        CallPrivate(f, "connectToSQLite")
        Assert.Equal(New String() {"Connection to Database has been opened."}, Messages.ToArray())
        Assert.Contains("Copper Sky (2019)", ListTexts(f))
        Close(f)
    End Sub

End Class
