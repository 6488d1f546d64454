Public Class BrowseTests

    ''' <summary>
    ''' List texts are the sort title with any leading article moved after a comma, then the year in
    ''' parentheses, in list order; some end with an asterisk mark.
    ''' </summary>
    Private ReadOnly AllMovies As String() = {"Copper Sky (2019)", "Harbor Lights (2006) *", "Harbor Lights Returns (2009) *", "Last Lantern, The (2008)",
        "Long Harbor, The (2004) *", "Midnight Orchard (1998) *", "Open Window, An (2015)", "Quiet Field, A (2011)"}
    Private ReadOnly AllShows As String() = {"Garden Street", "Signal Hill", "The Night Desk"}

    ''' <summary>Clicks the item and returns the lines the player stand-in (stubs/bin/xdg-open) received
    ''' within wait tenths of a second.</summary>
    Private Function Play(ByVal item As ToolStripMenuItem, Optional ByVal wait As Integer = 50) As String()
        ' A new log per call keeps lines from an earlier play out of the result. The path reaches
        ' the player through PLAYER_LOG, which a process started after this inherits.
        Dim log = Path.Combine(Path.GetTempPath(), "played-" & Guid.NewGuid().ToString("N") & ".txt")
        Environment.SetEnvironmentVariable("PLAYER_LOG", log)
        item.PerformClick()
        ' Polls every 100 ms up to wait times and stops once the log has content. The default of
        ' 50 waits about five seconds; 5 waits about half a second.
        For i = 1 To wait
            If File.Exists(log) AndAlso New FileInfo(log).Length > 0 Then Exit For
            Threading.Thread.Sleep(100)
        Next
        ' No log file means the player never ran, which gives an empty array for tests that expect
        ' nothing played.
        Return If(File.Exists(log), File.ReadAllLines(log), New String() {})
    End Function

    Private Function OpenForm3() As MySQLDatabase_Final1.Form3
        ' FirstOrDefault gives Nothing when no Form3 is open, which the no-selection test uses to
        ' show that no info window appeared.
        Return Application.OpenForms.OfType(Of MySQLDatabase_Final1.Form3)().FirstOrDefault()
    End Function

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J18_DetailsPaneForMovieAndTVShow(ByVal backend As String)
        Dim f = Connect(backend)
        ' Cleared after connecting, so the final Assert.Empty covers only what selecting titles
        ' showed.
        Messages.Clear()
        SelectTitles(f, "Long Harbor")
        ' For a movie, Label16 holds the set name. The same labels are reused by the TV view
        ' below, where Label16 holds the plot.
        Assert.Equal({"2", "2024-02-10 21:15:00", "102 minutes", "Mara Quill / Tobias Wren", "Harbor Collection"},
                     {f.Label12.Text, f.Label13.Text, f.Label3.Text, f.Label9.Text, f.Label16.Text})
        Assert.NotNull(f.PictureBox1.Image)
        ' ToolStripButton2 switches the list to TV shows.
        f.ToolStripButton2.PerformClick()
        SelectTitles(f, "The Night Desk")
        Assert.Equal({"/srv/media/TV/The Night Desk/", "Tobias Wren / Lena Brook", "Continuing", "Night shift at a city newspaper."},
                     {f.Label1.Text, f.Label9.Text, f.Label4.Text, f.Label16.Text})
        Assert.NotNull(f.PictureBox1.Image)
        SelectTitles(f, "Signal Hill")
        Assert.Equal("Felix Ardent", f.Label9.Text)
        ' The picture must be cleared when the selected show gives no image, not left over from
        ' The Night Desk.
        Assert.Null(f.PictureBox1.Image)
        Assert.Empty(Messages)
        Close(f)
    End Sub

    <Fact>
    Public Sub J18_DetailsPaneWithoutRuntimeAndWithBackslashPaths()
        Dim f = Open("SQLite")
        ' A null c11 and Windows-style paths check that the labels stay empty without any error
        ' and that backslash paths are shown unchanged.
        Query("UPDATE movie SET c11 = NULL, c22 = 'D:\Movies\A Quiet Field (2011)\A Quiet Field.mkv' WHERE idMovie = 2")
        Query("UPDATE tvshow SET c17 = 'D:\TV\Signal Hill\' WHERE idShow = 3")
        f.ConnectToolStripMenuItem.PerformClick()
        SelectTitles(f, "Quiet Field")
        ' With c11 null, all three detail labels are empty, while Label1 still shows the file
        ' path.
        Assert.Equal({"", "", "", "D:\Movies\A Quiet Field (2011)\A Quiet Field.mkv"}, {f.Label12.Text, f.Label13.Text, f.Label3.Text, f.Label1.Text})
        f.ToolStripButton2.PerformClick()
        SelectTitles(f, "Signal Hill")
        Assert.Equal("D:\TV\Signal Hill\", f.Label1.Text)
        Assert.Empty(Messages)
        Close(f)
    End Sub

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J19_ShowInfoOpensForm3(ByVal backend As String)
        Dim f = Connect(backend)
        SelectTitles(f, "Long Harbor")
        f.ShowInfoToolStripMenuItem.PerformClick()
        ' DoEvents lets the info form finish showing before it is looked up.
        Application.DoEvents()
        Dim info = OpenForm3()
        Assert.Equal({"The Long Harbor", "(2004)", "Rated PG-13", "A ferry captain's last season on a stormy coast.", "Action / Drama", "102 minutes", "Mara Quill / Tobias Wren", "Piet Vander"},
                     {info.Label1.Text, info.Label2.Text, info.Label3.Text, info.Label4.Text, info.Label5.Text, info.Label7.Text, info.Label9.Text, info.Label11.Text})
        Assert.NotNull(info.PictureBox1.Image)
        Close(info)
        Close(f)
    End Sub

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J20_PlayHandsTheFileToThePlayer(ByVal backend As String)
        Dim f = Connect(backend)
        SelectTitles(f, "Copper Sky")
        ' Both play items send the selected movie's full file path to the player as a single line.
        Assert.Equal({"/srv/media/Movies2/Copper Sky (2019)/Copper Sky.mkv"}, Play(f.PlayToolStripMenuItem))
        SelectTitles(f, "Long Harbor")
        Assert.Equal({"/srv/media/Movies/The Long Harbor (2004)/The Long Harbor (2004).mkv"}, Play(f.PlayToolStripMenuItem1))
        Close(f)
    End Sub

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J21_PathFilterAndReset(ByVal backend As String)
        Dim f = Connect(backend)
        ' The path combo lists the distinct media folders with Reset last.
        Assert.Equal({"/srv/media/Movies/", "/srv/media/Movies2/", "Reset"}, f.cboMain.Items.Cast(Of String).ToArray())
        ' Setting SelectedItem raises the combo's selection handling, which filters the list to
        ' that folder.
        f.cboMain.SelectedItem = "/srv/media/Movies2/"
        Assert.Equal({"Copper Sky (2019)", "Last Lantern, The (2008)", "Midnight Orchard (1998) *"}, ListTexts(f))
        f.cboMain.SelectedItem = "Reset"
        Assert.Equal(AllMovies, ListTexts(f))
        f.ToolStripButton2.PerformClick()
        f.cboMain.SelectedItem = "/srv/media/TV/Signal Hill/"
        Assert.Equal({"Signal Hill"}, ListTexts(f))
        f.cboMain.SelectedItem = "Reset"
        Assert.Equal(AllShows, ListTexts(f))
        Close(f)
    End Sub

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J22_LetterShowAllAndFind(ByVal backend As String)
        Dim f = Connect(backend)
        f.cboLetter.Text = "H"
        Assert.Equal({"Harbor Lights (2006) *", "Harbor Lights Returns (2009) *"}, ListTexts(f))
        f.Button17.PerformClick()
        Assert.Equal(AllMovies, ListTexts(f))
        f.txtFind.Text = "harbor"
        ' OnKeyDown is not public, so CallPrivate invokes it through reflection to press Enter in
        ' the find box. The search matches 'harbor' regardless of case anywhere in the text, so it
        ' finds 'Long Harbor, The' too.
        CallPrivate(f.txtFind, "OnKeyDown", New KeyEventArgs(Keys.Enter))
        Assert.Equal({"Harbor Lights (2006) *", "Harbor Lights Returns (2009) *", "Long Harbor, The (2004) *"}, ListTexts(f))
        f.ToolStripButton2.PerformClick()
        ' A lower-case letter still filters shows by their first letter.
        f.cboLetter.Text = "s"
        Assert.Equal({"Signal Hill"}, ListTexts(f))
        Close(f)
    End Sub

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J23_LatestListsTheLastAdded(ByVal backend As String)
        Dim f = Connect(backend)
        f.cboLetter.Text = "C"
        f.ToolStripButton7.PerformClick()
        Assert.Equal(AllMovies, ListTexts(f))
        ' Appending an empty string turns a Nothing Text into an empty string, so the check holds
        ' either way.
        Assert.Equal("", f.cboLetter.Text & "")
        f.ToolStripButton2.PerformClick()
        f.ToolStripButton7.PerformClick()
        Assert.Equal(AllShows, ListTexts(f))
        Close(f)
    End Sub

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J24_ResetListsAllAgain(ByVal backend As String)
        Dim f = Connect(backend)
        f.cboMain.SelectedItem = "/srv/media/Movies2/"
        ' ToolStripButton6 clears the path filter here and the letter filter below.
        f.ToolStripButton6.PerformClick()
        Assert.Equal(AllMovies, ListTexts(f))
        f.ToolStripButton2.PerformClick()
        f.cboLetter.Text = "G"
        f.ToolStripButton6.PerformClick()
        Assert.Equal(AllShows, ListTexts(f))
        Close(f)
    End Sub

    <Fact>
    Public Sub J19_J20_NothingSelectedOrEmptyList()
        Dim f = Connect("SQLite")
        f.ListView1.SelectedItems.Clear()
        f.ShowInfoToolStripMenuItem.PerformClick()
        Assert.Null(OpenForm3())
        ' A wait of five tenths is enough to show that the player was not started.
        Assert.Empty(Play(f.PlayToolStripMenuItem, 5))
        Assert.Contains("Please select an item from the list", Messages)
        ' After disconnecting, the list is empty, and both actions must then do nothing at all,
        ' not even prompt.
        f.DisconnectToolStripMenuItem.PerformClick()
        Messages.Clear()
        f.ShowInfoToolStripMenuItem.PerformClick()
        Assert.Empty(Play(f.PlayToolStripMenuItem1, 5))
        Assert.Null(OpenForm3())
        Assert.Empty(Messages)
        Close(f)
    End Sub

End Class
