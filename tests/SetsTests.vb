''' <summary>
''' Tests for movie sets: adding movies to a new or existing set, deleting a set or one member,
''' moving or merging through the tree's context menu, and refilling the sets view. Each theory runs
''' once against MySQL and once against SQLite. Start connects and clears Messages, so each test
''' sees only its own message boxes. Node sets the tree selection that Button3 and the cxTree items
''' act on. The seeded data hold two sets, Harbor Collection (id 1, three movies) and Orchard Saga
''' (id 2, one movie).
''' </summary>
Public Class SetsTests

    Private Function Start(ByVal backend As String) As MainWindow
        Dim f = Connect(backend)
        Messages.Clear()
        Return f
    End Function

    ''' <summary>
    ''' Matches with StartsWith because a set node can carry a suffix such as " (1 item)". A child
    ''' of -1 selects the set itself, any other value selects the child at that index. First throws
    ''' if no set matches.
    ''' </summary>
    Private Function Node(ByVal f As MainWindow, ByVal setText As String, Optional ByVal child As Integer = -1) As TreeNode
        Dim n = f.TreeView1.Nodes.Cast(Of TreeNode).First(Function(t) t.Text.StartsWith(setText))
        f.TreeView1.SelectedNode = If(child < 0, n, n.Nodes(child))
        Return f.TreeView1.SelectedNode
    End Function

    Private Function MenuTexts(ByVal f As MainWindow) As List(Of String)
        Return f.cxTree.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToList()
    End Function

    ''' <summary>
    ''' The LEFT JOIN still returns a row for a movie without a set; the tests expect "" in that
    ''' case.
    ''' </summary>
    Private Function SetOf(ByVal idMovie As Integer) As String
        Return Scalar("SELECT s.strSet FROM movie m LEFT JOIN sets s ON s.idSet = m.idSet WHERE m.idMovie = " & idMovie)
    End Function

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J06_AddMoviesToNewAndExistingSet(ByVal backend As String)
        Dim f = Start(backend)
        SelectTitles(f, "Copper Sky", "Last Lantern")
        f.txtNewSet.Text = "Night Lights"
        f.Button1.PerformClick()
        Assert.Equal("Night Lights", SetOf(7))
        Assert.Equal("Night Lights", SetOf(8))
        Assert.Contains("Night Lights", TreeTexts(f))
        ' Once the movie is in a set, its list entry gains the " *" suffix.
        Assert.Contains("Copper Sky (2019) *", ListTexts(f))
        Assert.Contains("Night Lights", f.txtNewSet.AutoCompleteCustomSource.Cast(Of String))
        Assert.Contains("Night Lights", MenuTexts(f))
        SelectTitles(f, "Quiet Field")
        f.txtNewSet.Text = "Orchard Saga"
        f.Button1.PerformClick()
        Assert.Equal("Orchard Saga", SetOf(2))
        Assert.Contains("Orchard Saga", TreeTexts(f))
        ' Three sets: the two seeded ones plus Night Lights, because Orchard Saga was reused, not
        ' created again.
        Assert.Equal("3", Scalar("SELECT COUNT(*) FROM sets"))
        ' Each set node has exactly one matching context-menu item.
        Assert.Equal(f.TreeView1.Nodes.Count, f.cxTree.Items.Count)
        Assert.Empty(Messages)
        Close(f)
    End Sub

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J06_EmptyNameOrNoSelectionShowsMessage(ByVal backend As String)
        Dim f = Start(backend)
        SelectTitles(f, "Copper Sky")
        ' txtNewSet is still empty here, which gives the first message.
        f.Button1.PerformClick()
        f.ListView1.SelectedItems.Clear()
        f.txtNewSet.Text = "Orchard Saga"
        f.Button1.PerformClick()
        Assert.Equal(New String() {"Please type in a set name", "Please select an item from the list"}, Messages.ToArray())
        Assert.Equal("", SetOf(7))
        Close(f)
    End Sub

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J07_DeleteSetAndMovieFromSet(ByVal backend As String)
        Dim f = Start(backend)
        ' Button3 on a child node removes only that movie (6) from the set, and the set stays.
        Node(f, "Orchard Saga", 0)
        f.Button3.PerformClick()
        Assert.Equal("", SetOf(6))
        Assert.Contains("Orchard Saga", TreeTexts(f))
        ' Button3 on a set node deletes the set and clears idSet for its movies; with movie 6
        ' already removed, no movie is left in any set.
        Node(f, "Harbor Collection")
        f.Button3.PerformClick()
        Assert.Equal("0", Scalar("SELECT COUNT(*) FROM sets WHERE strSet = 'Harbor Collection'"))
        Assert.Equal("0", Scalar("SELECT COUNT(*) FROM movie WHERE idSet IS NOT NULL"))
        Assert.DoesNotContain("Harbor Collection", TreeTexts(f))
        Assert.Contains("Long Harbor, The (2004)", ListTexts(f))
        Assert.DoesNotContain("Harbor Collection", MenuTexts(f))
        Assert.Empty(Messages)
        Close(f)
    End Sub

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J07_DeleteWithNothingSelectedShowsMessage(ByVal backend As String)
        Dim f = Start(backend)
        f.TreeView1.SelectedNode = Nothing
        f.Button3.PerformClick()
        Assert.Equal(New String() {"Please select an item from the list"}, Messages.ToArray())
        Assert.Equal("2", Scalar("SELECT COUNT(*) FROM sets"))
        Close(f)
    End Sub

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J08_RightClickMovesMovieAndMergesSet(ByVal backend As String)
        Dim f = Start(backend)
        Node(f, "Harbor Collection", 0)
        ' Moves the selected movie into Orchard Saga: set 2 grows from 1 movie to 2, and Harbor
        ' Collection keeps 2.
        f.cxTree.Items.Cast(Of ToolStripItem).First(Function(i) i.Text = "Orchard Saga").PerformClick()
        Assert.Equal("2", Scalar("SELECT COUNT(*) FROM movie WHERE idSet = 2"))
        Assert.Equal(2, Node(f, "Harbor Collection").Nodes.Count)
        ' With the whole Harbor Collection node now selected, the same item merges the set: its 2
        ' movies join set 2 for a total of 4, and set 1 is deleted.
        f.cxTree.Items.Cast(Of ToolStripItem).First(Function(i) i.Text = "Orchard Saga").PerformClick()
        Assert.Equal("4", Scalar("SELECT COUNT(*) FROM movie WHERE idSet = 2"))
        Assert.Equal("0", Scalar("SELECT COUNT(*) FROM sets WHERE idSet = 1"))
        Assert.Equal(New String() {"Orchard Saga"}, TreeTexts(f).ToArray())
        Assert.Equal(New String() {"Orchard Saga"}, MenuTexts(f).ToArray())
        Assert.Equal(4, f.TreeView1.Nodes(0).Nodes.Count)
        Close(f)
    End Sub

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J08_SameSetShowsMessage(ByVal backend As String)
        Dim f = Start(backend)
        Node(f, "Harbor Collection")
        ' Choosing the set's own name shows one message and moves nothing.
        f.cxTree.Items.Cast(Of ToolStripItem).First(Function(i) i.Text = "Harbor Collection").PerformClick()
        Assert.Single(Messages)
        Assert.Equal("3", Scalar("SELECT COUNT(*) FROM movie WHERE idSet = 1"))
        Close(f)
    End Sub

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J09_MoviesSetsViewFillsAll(ByVal backend As String)
        Dim f = Start(backend)
        ' Switching views away and back refills the list, tree, menu, autocomplete and cboMain,
        ' which holds the source paths followed by "Reset".
        f.ToolStripButton2.PerformClick()
        f.ToolStripButton1.PerformClick()
        Assert.Contains("Long Harbor, The (2004) *", ListTexts(f))
        Assert.Equal(New String() {"Harbor Collection", "Orchard Saga (1 item)"}, TreeTexts(f).ToArray())
        Assert.Equal(New String() {"Harbor Collection", "Orchard Saga"}, MenuTexts(f).ToArray())
        Assert.Contains("Orchard Saga", f.txtNewSet.AutoCompleteCustomSource.Cast(Of String))
        Assert.Equal(New String() {"/srv/media/Movies/", "/srv/media/Movies2/", "Reset"}, f.cboMain.Items.Cast(Of String).ToArray())
        Assert.Empty(Messages)
        Close(f)
    End Sub

End Class
