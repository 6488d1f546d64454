Public Class ConnectionTests

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J02_J03_ConnectFillsListTreeAndCombo(ByVal backend As String)
        Dim f = Connect(backend)
        Assert.Equal("Status: Connected", f.Label1.Text)
        Dim items = ListTexts(f)
        Assert.Contains("Long Harbor, The (2004) *", items)
        Assert.Contains("Copper Sky (2019)", items)
        ' The list must already be in case-insensitive order of its texts.
        Assert.Equal(items.OrderBy(Function(t) t, StringComparer.OrdinalIgnoreCase).ToList(), items)
        ' Long Harbor's item, which carries the asterisk, is drawn dark green.
        Assert.Equal(Drawing.Color.DarkGreen, f.ListView1.Items.Cast(Of ListViewItem).First(Function(i) i.Text.StartsWith("Long Harbor")).ForeColor)
        ' Connecting writes the sort title, with the article moved to the end, into c10.
        Assert.Equal("Long Harbor, The", Scalar("SELECT c10 FROM movie WHERE c00 = 'The Long Harbor'"))
        Assert.NotEmpty(f.TreeView1.Nodes)
        Assert.Equal(New String() {"/srv/media/Movies/", "/srv/media/Movies2/", "Reset"}, f.cboMain.Items.Cast(Of String).ToArray())
        Assert.NotEmpty(f.txtNewSet.AutoCompleteCustomSource)
        ' The context menu has one entry for each top-level tree node.
        Assert.Equal(f.TreeView1.Nodes.Count, f.cxTree.Items.Count)
        Close(f)
    End Sub

    <Fact>
    Public Sub J01_StartWithConnectYesConnectsSilently()
        ' With the Connect setting 'YES', the window connects while loading and shows no message.
        Dim f = Open("SQLite", "YES")
        Assert.Equal("Status: Connected", f.Label1.Text)
        Assert.Empty(Messages)
        Assert.NotEmpty(f.ListView1.Items)
        Close(f)
    End Sub

    <Fact>
    Public Sub J02_WrongPasswordStaysNotConnected()
        Dim f = Open("MySQL")
        ' Changing the password after Open makes the Connect click fail on MySQL; the first
        ' message must carry the server's access-denied text.
        Settings.Password = "wrong"
        f.ConnectToolStripMenuItem.PerformClick()
        Assert.Contains("Access denied", Messages.First())
        Assert.Equal("Status: Not Connected", f.Label1.Text)
        Close(f)
    End Sub

    <Fact>
    Public Sub J03_MissingSqliteFileShowsError()
        Dim f = Open("SQLite")
        ' A fresh GUID name gives a path where no file exists.
        Settings.LocalDatabase = Path.Combine(Path.GetTempPath(), "missing-" & Guid.NewGuid().ToString("N") & ".db")
        f.ConnectToolStripMenuItem.PerformClick()
        Assert.NotEmpty(Messages)
        Assert.Equal("Status: Not Connected", f.Label1.Text)
        Close(f)
    End Sub

    <Fact>
    Public Sub J03_MovieWithoutTitleKeepsSortTitlesAndLists()
        Dim f = Open("SQLite")
        ' Movie 9 has no title in c00, only a year and a file under Movies2.
        Query("INSERT INTO movie (idMovie, c07, c22) VALUES (9, '2020', '/srv/media/Movies2/Untitled.mkv')")
        f.ConnectToolStripMenuItem.PerformClick()
        ' Other movies must still get their sort titles despite the untitled row.
        Assert.Equal("Long Harbor, The", Scalar("SELECT c10 FROM movie WHERE idMovie = 1"))
        f.cboMain.SelectedItem = "/srv/media/Movies2/"
        Assert.Equal({"Copper Sky (2019)", "Last Lantern, The (2008)", "Midnight Orchard (1998) *"}, ListTexts(f))
        f.cboLetter.Text = "C"
        f.ToolStripButton7.PerformClick()
        ' The untitled movie is listed as its year alone, with an empty title before it.
        Assert.Contains(" (2020)", ListTexts(f))
        Assert.Empty(Messages)
        Close(f)
    End Sub

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J04_DisconnectClears(ByVal backend As String)
        Dim f = Connect(backend)
        f.DisconnectToolStripMenuItem.PerformClick()
        Assert.Empty(f.ListView1.Items)
        Assert.Empty(f.TreeView1.Nodes)
        Assert.Empty(f.cboMain.Items)
        Assert.Equal("Status: Not Connected", f.Label1.Text)
        ' Disconnect empties the list, tree and combo and reports that the connection closed.
        Assert.Contains("Connection to Database has been closed.", Messages)
        Close(f)
    End Sub

    <Fact>
    Public Sub J05_ExitClosesWithoutError()
        Dim f = Connect("MySQL")
        f.ExitToolStripMenuItem.PerformClick()
        Application.DoEvents()
        ' Either state counts as closed, since disposal may follow later.
        Assert.True(f.IsDisposed OrElse Not f.Visible)
        ' The only message is the one from connecting, so closing through Exit adds none.
        Assert.Equal(New String() {"Connection to Database has been opened."}, Messages.ToArray())
    End Sub

End Class
