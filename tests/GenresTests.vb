Public Class GenresTests

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J10_GenresViewShowsTreeMenuAndMarks(ByVal backend As String)
        Dim f = View(backend, False)
        ' Top-level nodes are genre names, and a movie's child node reads '( year ) sort title'.
        Assert.Equal(New String() {"Action", "Comedy", "Drama"}, TreeTexts(f).ToArray())
        Assert.Contains("( 2004 ) Long Harbor, The", Children(f, "Action"))
        ' The context menu carries one item per genre, in tree order, and the same names feed
        ' txtNewSet's autocomplete.
        Assert.Equal(New String() {"Action", "Comedy", "Drama"}, f.cxTree.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToArray())
        Assert.Contains("Drama", f.txtNewSet.AutoCompleteCustomSource.Cast(Of String))
        Dim items = ListTexts(f)
        ' Here Copper Sky carries the asterisk and Long Harbor does not, the reverse of the plain
        ' movie list.
        Assert.Contains("Copper Sky (2019) *", items)
        Assert.Contains("Long Harbor, The (2004)", items)
        ' The marked Copper Sky item is drawn red.
        Assert.Equal(Drawing.Color.Red, f.ListView1.Items.Cast(Of ListViewItem).First(Function(i) i.Text.StartsWith("Copper")).ForeColor)
        Close(f)
    End Sub

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J11_TVViewShowsListTreeMenuAndCombo(ByVal backend As String)
        Dim f = View(backend, True)
        Assert.Equal(New String() {"Garden Street", "Signal Hill", "The Night Desk"}, ListTexts(f).ToArray())
        ' Only Comedy and Drama head the TV tree, although Action is a genre in the data.
        Assert.Equal(New String() {"Comedy", "Drama"}, TreeTexts(f).ToArray())
        Assert.Contains("Garden Street", Children(f, "Comedy"))
        ' The menu has three items for two tree nodes, unlike the movie view.
        Assert.Equal(3, f.cxTree.Items.Count)
        Assert.Contains("Comedy", f.txtNewSet.AutoCompleteCustomSource.Cast(Of String))
        ' The path combo lists the show folders with Reset last.
        Assert.Equal(New String() {"/srv/media/TV/Garden Street/", "/srv/media/TV/Signal Hill/", "/srv/media/TV/The Night Desk/", "Reset"}, f.cboMain.Items.Cast(Of String).ToArray())
        Close(f)
    End Sub

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J12_AddGenreToMovies(ByVal backend As String)
        Dim f = View(backend, False)
        ' Both selected movies get the new genre, and the brackets in its name must survive the
        ' write.
        SelectTitles(f, "Copper Sky", "Quiet Field, A")
        f.txtNewSet.Text = "Film [Noir]"
        f.Button1.PerformClick()
        SelectTitles(f, "Quiet Field, A")
        f.txtNewSet.Text = "Comedy"
        f.Button1.PerformClick()
        Assert.Empty(Messages.ToArray())
        Assert.Equal("Film [Noir]", Scalar("SELECT c14 FROM movie WHERE idMovie = 7"))
        ' New genres are appended to c14 with ' / ' in the order added, so movie 2's Drama is
        ' followed by Film [Noir], then Comedy.
        Assert.Equal("Drama / Film [Noir] / Comedy", Scalar("SELECT c14 FROM movie WHERE idMovie = 2"))
        ' Three link rows mean one per genre, with no duplicate row for the genre added twice to
        ' movie 2.
        Assert.Equal("3", Scalar("SELECT COUNT(*) FROM genrelinkmovie l JOIN genre g ON g.idGenre = l.idGenre WHERE l.idMovie = 2"))
        ' The new genre's node lists both movies as '( year ) sort title'.
        Assert.Equal(New String() {"( 2019 ) Copper Sky", "( 2011 ) Quiet Field, A"}, Children(f, "Film [Noir]"))
        ' The exact text shows that Copper Sky no longer carries the asterisk it had before any
        ' genre was added.
        Assert.Contains("Copper Sky (2019)", ListTexts(f))
        Close(f)
    End Sub

    <Theory>
    <InlineData("MySQL", False)>
    <InlineData("SQLite", False)>
    <InlineData("MySQL", True)>
    <InlineData("SQLite", True)>
    Public Sub J12_J15_EmptyGenreName(ByVal backend As String, ByVal tv As Boolean)
        Dim f = View(backend, tv)
        ' A show and a movie are both selected so the check fits either view; with txtNewSet
        ' empty, the only result is the prompt.
        SelectTitles(f, "Signal Hill", "Copper Sky")
        f.Button1.PerformClick()
        Assert.Equal(New String() {"Please type in a genre name"}, Messages.ToArray())
        Close(f)
    End Sub

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J13_DeleteGenreAndMovieGenre(ByVal backend As String)
        ' Western is linked only to a show, so deleting movie genres must leave it.
        Dim f = View(backend, False, "INSERT INTO genre VALUES (11, 'Western'); INSERT INTO genrelinktvshow VALUES (11, 2)")
        Pick(f, "Comedy")
        ' Deleting a genre node removes the genre row, its movie links and its name from each
        ' movie's c14.
        f.Button3.PerformClick()
        Pick(f, "Drama", "Long Harbor, The")
        ' Deleting a movie node under a genre removes only that movie's link and that name from
        ' its c14.
        f.Button3.PerformClick()
        Assert.Empty(Messages.ToArray())
        ' Scalar returns Nothing when no row matches, so Null shows that the genre row is gone.
        Assert.Null(Scalar("SELECT strGenre FROM genre WHERE idGenre = 2"))
        Assert.Equal("Western", Scalar("SELECT strGenre FROM genre WHERE idGenre = 11"))
        Assert.Equal("0", Scalar("SELECT COUNT(*) FROM genrelinkmovie WHERE idGenre = 2 OR (idGenre = 3 AND idMovie = 1)"))
        Assert.Equal("Drama", Scalar("SELECT c14 FROM movie WHERE idMovie = 3"))
        Assert.Equal("Action", Scalar("SELECT c14 FROM movie WHERE idMovie = 1"))
        Assert.Equal(New String() {"Action", "Drama"}, TreeTexts(f).ToArray())
        Close(f)
    End Sub

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J13_DeleteRemovesWholeGenreNameAndFailureRollsBack(ByVal backend As String)
        ' Dark Comedy contains the text 'Comedy', so deleting Comedy must remove only the whole
        ' name. For movie 3, 'Comedy / Drama / Dark Comedy' becomes 'Drama / Dark Comedy', then
        ' 'Drama' once Dark Comedy's link is deleted.
        Dim f = View(backend, False, "INSERT INTO genre VALUES (11, 'Dark Comedy'), (12, 'TV'); INSERT INTO genrelinkmovie VALUES (11, 3), (12, 4); UPDATE movie SET c14 = 'Comedy / Drama / Dark Comedy' WHERE idMovie = 3; UPDATE movie SET c14 = 'Action / TV' WHERE idMovie = 4")
        Pick(f, "Action")
        f.Button3.PerformClick()
        Pick(f, "Comedy")
        f.Button3.PerformClick()
        Pick(f, "Dark Comedy", "Open Window, An")
        f.Button3.PerformClick()
        ' Exactly one of the three deletes reports a message. Movie 1 still reading 'Action /
        ' Drama' shows that the Action delete was undone as a whole.
        Assert.Single(Messages)
        Assert.Equal("Action / Drama", Scalar("SELECT c14 FROM movie WHERE idMovie = 1"))
        Assert.Equal("Drama", Scalar("SELECT c14 FROM movie WHERE idMovie = 3"))
        Assert.Equal("0", Scalar("SELECT COUNT(*) FROM genrelinkmovie WHERE idGenre IN (2, 11)"))
        Close(f)
    End Sub

    <Theory>
    <InlineData("MySQL", False)>
    <InlineData("SQLite", False)>
    <InlineData("MySQL", True)>
    <InlineData("SQLite", True)>
    Public Sub J13_J16_DeleteWithNothingSelected(ByVal backend As String, ByVal tv As Boolean)
        Dim f = View(backend, tv)
        f.TreeView1.SelectedNode = Nothing
        f.Button3.PerformClick()
        Assert.Equal(New String() {"Please select an item from the list"}, Messages.ToArray())
        Close(f)
    End Sub

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J14_MenuMovesMovieAndMergesGenreThenAddAsksGenreName(ByVal backend As String)
        ' Western is linked only to movie 7 and is its only genre in c14.
        Dim f = View(backend, False, "INSERT INTO genre VALUES (11, 'Western'); INSERT INTO genrelinkmovie VALUES (11, 7); UPDATE movie SET c14 = 'Western' WHERE idMovie = 7")
        Pick(f, "Western", "Copper Sky")
        ' Moving a movie node onto Action replaces its genre, so movie 7's c14 becomes 'Action'
        ' and its Western link goes.
        MenuClick(f, "Action")
        Pick(f, "Action", "Harbor Lights")
        ' EndsWith picks '( 2006 ) Harbor Lights', movie 4, and moves it from Action to Comedy.
        MenuClick(f, "Comedy")
        Pick(f, "Drama")
        ' Choosing Action on the Drama node merges Drama into Action. Movie 1, 'Action / Drama',
        ' becomes 'Action' without a duplicate; movie 3, 'Comedy / Drama', becomes 'Comedy /
        ' Action'.
        MenuClick(f, "Action")
        Assert.Empty(Messages.ToArray())
        ' After the moves, Button1 with an empty name still only asks for one.
        f.Button1.PerformClick()
        Assert.Equal(New String() {"Please type in a genre name"}, Messages.ToArray())
        Assert.Equal("Action", Scalar("SELECT c14 FROM movie WHERE idMovie = 7"))
        Assert.Equal("Comedy", Scalar("SELECT c14 FROM movie WHERE idMovie = 4"))
        Assert.Equal("Comedy / Action", Scalar("SELECT c14 FROM movie WHERE idMovie = 3"))
        Assert.Equal("Action", Scalar("SELECT c14 FROM movie WHERE idMovie = 1"))
        Assert.Equal("0", Scalar("SELECT COUNT(*) FROM genrelinkmovie WHERE idGenre = 3"))
        Assert.Equal(New String() {"Action", "Comedy"}, TreeTexts(f).ToArray())
        Close(f)
    End Sub

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J14_MenuOntoOwnGenreKeepsLinksAndClosesConnection(ByVal backend As String)
        Dim f = View(backend, False)
        Pick(f, "Drama")
        ' A genre node chosen onto its own genre changes nothing and shows no message.
        MenuClick(f, "Drama")
        Pick(f, "Action", "Harbor Lights")
        MenuClick(f, "Action")
        ' A movie moved onto its own genre gets this warning, double space included, and keeps its
        ' links.
        Assert.Equal(New String() {"This genre for movie  ""( 2006 ) Harbor Lights"" already exist"}, Messages.ToArray())
        Assert.Equal("4", Scalar("SELECT COUNT(*) FROM genrelinkmovie WHERE idGenre = 3"))
        Assert.Equal("Action / Drama", Scalar("SELECT c14 FROM movie WHERE idMovie = 1"))
        Assert.Equal(New String() {"Action", "Comedy", "Drama"}, TreeTexts(f).ToArray())
        ' On SQLite, the private SQLconnect must be closed after the warning.
        If backend = "SQLite" Then Assert.Equal(ConnectionState.Closed, CType(PrivateField(f, "SQLconnect"), IDbConnection).State)
        Close(f)
    End Sub

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J15_AddGenreToShows(ByVal backend As String)
        Dim f = View(backend, True)
        SelectTitles(f, "Signal Hill")
        ' Adding to shows writes c08, appended after any genres already there.
        f.txtNewSet.Text = "Mystery"
        f.Button1.PerformClick()
        SelectTitles(f, "Garden Street")
        f.txtNewSet.Text = "Drama"
        f.Button1.PerformClick()
        Assert.Empty(Messages.ToArray())
        ' Signal Hill, show 3, had Drama, so Mystery is appended after it.
        Assert.Equal("Drama / Mystery", Scalar("SELECT c08 FROM tvshow WHERE idShow = 3"))
        Assert.Equal("Comedy / Drama", Scalar("SELECT c08 FROM tvshow WHERE idShow = 2"))
        ' Node texts are cut at the first space to drop the '(n item)' suffix that some nodes
        ' carry.
        Assert.Equal(New String() {"Comedy", "Drama", "Mystery"}, TreeTexts(f).Select(Function(t) t.Split(" "c)(0)).ToArray())
        Close(f)
    End Sub

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J16_DeleteShowGenreAndGenre(ByVal backend As String)
        Dim f = View(backend, True)
        Pick(f, "Drama", "The Night Desk")
        ' Deleting one show's link rewrites only The Night Desk's c08.
        f.Button3.PerformClick()
        Assert.Equal("Comedy", Scalar("SELECT c08 FROM tvshow WHERE idShow = 1"))
        Pick(f, "Comedy")
        ' Deleting the whole Comedy genre empties show 1's c08 and removes the genre row, which
        ' leaves Action and Drama.
        f.Button3.PerformClick()
        Assert.Empty(Messages.ToArray())
        Assert.Equal("0", Scalar("SELECT COUNT(*) FROM genrelinktvshow WHERE idGenre = 2 OR idShow = 1"))
        Assert.Equal("Action,Drama", String.Join(",", Query("SELECT strGenre FROM genre ORDER BY strGenre").Rows.Cast(Of DataRow)().Select(Function(r) r(0))))
        ' IsNullOrEmpty accepts either form of an emptied column.
        Assert.True(String.IsNullOrEmpty(Scalar("SELECT c08 FROM tvshow WHERE idShow = 1")))
        Assert.Equal(New String() {"Drama (1 item)"}, TreeTexts(f).ToArray())
        Close(f)
    End Sub

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J16_DeleteRemovesWholeGenreNameAndFailureRollsBack(ByVal backend As String)
        ' Dark Comedy and TV are extra genres, and Dark Comedy contains the text 'Comedy', as in
        ' the movie test.
        Dim f = View(backend, True, "INSERT INTO genre VALUES (11, 'Dark Comedy'), (12, 'TV'); INSERT INTO genrelinktvshow VALUES (11, 1), (12, 3); UPDATE tvshow SET c08 = 'Comedy / Drama / Dark Comedy' WHERE idShow = 1; UPDATE tvshow SET c08 = 'Drama / TV' WHERE idShow = 3")
        Pick(f, "Drama")
        f.Button3.PerformClick()
        Pick(f, "Comedy")
        f.Button3.PerformClick()
        Pick(f, "Dark Comedy", "The Night Desk")
        f.Button3.PerformClick()
        ' One delete reports a message. Show 1 ending as 'Drama' shows that the Drama delete was
        ' undone, while Comedy and Dark Comedy were removed as whole names.
        Assert.Single(Messages)
        Assert.Equal("Drama", Scalar("SELECT c08 FROM tvshow WHERE idShow = 1"))
        Assert.Equal("0", Scalar("SELECT COUNT(*) FROM genrelinktvshow WHERE idGenre IN (2, 11)"))
        Close(f)
    End Sub

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J17_MenuMovesShowAndMergesGenre(ByVal backend As String)
        Dim f = View(backend, True, "INSERT INTO genre VALUES (11, 'Western'); INSERT INTO genrelinktvshow VALUES (11, 2); UPDATE tvshow SET c08 = 'Comedy / Western' WHERE idShow = 2")
        f.ToolStripButton8.PerformClick()
        Pick(f, "Comedy", "Garden Street")
        ' Garden Street moves from Comedy to Action, so its c08 goes from 'Comedy / Western' to
        ' 'Western / Action': the old name is removed and the new one appended.
        MenuClick(f, "Action")
        Pick(f, "Drama")
        ' Merging Drama into Comedy leaves shows 1 and 3 with just Comedy and no Drama links.
        MenuClick(f, "Comedy")
        Assert.Empty(Messages.ToArray())
        Assert.Equal("Western / Action", Scalar("SELECT c08 FROM tvshow WHERE idShow = 2"))
        Assert.Equal("Comedy", Scalar("SELECT c08 FROM tvshow WHERE idShow = 3"))
        Assert.Equal("Comedy", Scalar("SELECT c08 FROM tvshow WHERE idShow = 1"))
        Assert.Equal("0", Scalar("SELECT COUNT(*) FROM genrelinktvshow WHERE idGenre = 3"))
        ' Action and Western nodes carry an item count in their text, while Comedy does not.
        Assert.Equal(New String() {"Action (1 item)", "Comedy", "Western (1 item)"}, TreeTexts(f).ToArray())
        Close(f)
    End Sub

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J17_MenuOntoOwnGenreKeepsLinksAndClosesConnection(ByVal backend As String)
        Dim f = View(backend, True)
        f.ToolStripButton8.PerformClick()
        Pick(f, "Drama")
        ' Choosing Drama on its own genre node changes nothing and shows no message.
        MenuClick(f, "Drama")
        Pick(f, "Comedy", "Garden Street")
        MenuClick(f, "Comedy")
        Assert.Equal(New String() {"This genre for TV Series  ""Garden Street"" already exist"}, Messages.ToArray())
        Assert.Equal("2", Scalar("SELECT COUNT(*) FROM genrelinktvshow WHERE idGenre = 3"))
        Assert.Equal("Comedy / Drama", Scalar("SELECT c08 FROM tvshow WHERE idShow = 1"))
        Assert.Equal(New String() {"Comedy", "Drama"}, TreeTexts(f).ToArray())
        ' As for movies, the SQLite connection must be closed after the warning.
        If backend = "SQLite" Then Assert.Equal(ConnectionState.Closed, CType(PrivateField(f, "SQLconnect"), IDbConnection).State)
        Close(f)
    End Sub

    ''' <summary>Connects (after running setup SQL, if any) and opens the genres view or the TV view.</summary>
    Private Function View(ByVal backend As String, ByVal tv As Boolean, Optional ByVal setup As String = Nothing) As MainWindow
        Dim f = Open(backend)
        ' Setup SQL runs before connecting, so the window loads the added rows.
        If setup IsNot Nothing Then Query(setup)
        f.ConnectToolStripMenuItem.PerformClick()
        If tv Then f.ToolStripButton2.PerformClick() Else f.ToolStripButton8.PerformClick()
        Application.DoEvents()
        ' Clearing after the view switch leaves only messages from the test's own actions.
        Messages.Clear()
        Return f
    End Function

    Private Function Children(ByVal f As MainWindow, ByVal genre As String) As String()
        ' The genre is matched by StartsWith because node texts may carry a count suffix; First
        ' throws when nothing matches, which fails the test.
        Return f.TreeView1.Nodes.Cast(Of TreeNode).First(Function(n) n.Text.StartsWith(genre)).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray()
    End Function

    ''' <summary>Selects the genre node, or the title node under it whose text ends with title.</summary>
    Private Sub Pick(ByVal f As MainWindow, ByVal genre As String, Optional ByVal title As String = Nothing)
        Dim n = f.TreeView1.Nodes.Cast(Of TreeNode).First(Function(x) x.Text.StartsWith(genre))
        ' Title nodes start with '( year )', so they are matched by EndsWith; 'Harbor Lights'
        ' therefore does not pick Harbor Lights Returns.
        If title IsNot Nothing Then n = n.Nodes.Cast(Of TreeNode).First(Function(x) x.Text.EndsWith(title))
        f.TreeView1.SelectedNode = n
        Application.DoEvents()
    End Sub

    Private Sub MenuClick(ByVal f As MainWindow, ByVal genre As String)
        ' Menu items are matched by exact text, unlike tree nodes, and First throws when no item
        ' matches.
        f.cxTree.Items.Cast(Of ToolStripItem).First(Function(i) i.Text = genre).PerformClick()
        Application.DoEvents()
    End Sub

End Class
