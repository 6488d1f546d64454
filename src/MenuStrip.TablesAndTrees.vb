#Region " Imports "

Imports MySql.Data
Imports MySql.Data.MySqlClient


#End Region 'Imports

#Region " MenuStrip "

Partial Public Class MenuStrip
    Inherits Form


#Region " MySql Datatypes "
    Private MysqlDtMovies As DataTable

    ' Table Sets
    Private MysqlDtSets As DataTable
    Private MysqlDtSetlinkmovie As DataTable

    ' Table Genres
    Private MysqlDtGenres As DataTable
    Private MysqlDtGenreslinkmovie As DataTable
    ' Table TvShows
    Private MysqlDtTVShow As DataTable

    ' Table Geners for Tv-Shows.
    Private MysqlDtGenreslinktvshow As DataTable
    Private MysqlDtTemp As DataTable
#End Region '   MySql Datatypes

    ''' <summary>
    ''' Shared by all fill routines and cleared at the start of each, so it only holds the top-level
    ''' nodes of the last tree built. It must already exist before any fill routine runs.
    ''' </summary>
    Private myNodes As ArrayList
    Friend WithEvents TreeView1 As TreeView

#Region "     Treeview     fillTreeView_Eden()  "
    ''' <summary>
    ''' Builds the collection tree: one top node per row of MysqlDtSets, each holding its movies as
    ''' child nodes. Top nodes are sorted, children keep link-table order.
    ''' </summary>
    Private Sub fillTreeView_Eden()


        myNodes.Clear()


        ' Based on Mysqldatatypes  created in createConnectionsAndTables()

        Dim myMovieItems As New ArrayList

        Dim ascendingOrder As Boolean = True

        If Not MysqlDtSets.Rows.Count = 0 Then
            For i = 0 To MysqlDtSets.Rows.Count - 1

                Dim treeNode As TreeNode = New TreeNode
                ' The tag format is "idSet|SETS", for example "12|SETS". Step 3 depends on the bar
                ' being there.
                treeNode.Tag = MysqlDtSets.Rows(i).Item("idSet").ToString() & "|SETS"
                treeNode.Text = MysqlDtSets.Rows(i).Item("strSet").ToString()
                myNodes.Add(treeNode)
            Next
        End If

        If Not MysqlDtSetlinkmovie.Rows.Count = 0 Then
            For i = 0 To MysqlDtSetlinkmovie.Rows.Count - 1

                Dim movieID As String
                movieID = MysqlDtSetlinkmovie.Rows(i).Item("idMovie").ToString()

                Dim setID As String
                setID = MysqlDtSetlinkmovie.Rows(i).Item("idSet").ToString()

                ' This scans every movie for each link row, so the cost is links × movies. A movie
                ' linked to several sets is added once per link.
                For jj = 0 To MysqlDtMovies.Rows.Count - 1

                    ' Ids are compared as text, so both tables must format them the same way.
                    Dim rowMovieID As String = MysqlDtMovies.Rows(jj).Item("idMovie").ToString() ' inner select

                    If movieID = rowMovieID Then
                        Dim item As New ListViewItem

                        Dim movieName As String = MysqlDtMovies.Rows(jj).Item("c00").ToString()
                        Dim movieSortTitle As String = MysqlDtMovies.Rows(jj).Item("c10").ToString()
                        ' The title in c10 is used when it is not empty; otherwise the name in c00
                        ' is used.
                        If movieSortTitle.Length = 0 Then
                            item.Text = MysqlDtMovies.Rows(jj).Item("c00").ToString()
                        Else
                            item.Text = MysqlDtMovies.Rows(jj).Item("c10").ToString()
                        End If
                        item.Tag = MysqlDtMovies.Rows(jj).Item("idMovie").ToString()
                        ' Name carries the set id so step 3 can match each item to its set. An
                        ' item whose set is not in MysqlDtSets is never shown.
                        item.Name = MysqlDtSetlinkmovie.Rows(i).Item("idSet").ToString

                        ' 1. add them all to middle nodes 
                        myMovieItems.Add(item)

                    End If
                Next

            Next
        End If

        '3. Add seperate list of movieItems to the proper set.
        For Each setNode As TreeNode In myNodes

            Dim setTag As String = CType(setNode.Tag, String)
            ' For "12|SETS" the bar is at index 2, so IDSet is "12". Every node here comes from
            ' the loop above, so the bar is always present.
            Dim index As Integer = setTag.IndexOf("|")
            Dim IDSet As String = setTag.Substring(0, index)

            For Each movieItem As Object In myMovieItems
                ' movieItem is typed Object, so these reads of the ListViewItem's Name, Tag and Text
                ' are late-bound and need Option Strict Off.
                Dim name As String = movieItem.name
                Dim tag As String = movieItem.tag
                Dim text As String = movieItem.text

                If IDSet = name Then
                    Dim treeNode As TreeNode = New TreeNode
                    treeNode.Text = text
                    treeNode.Tag = tag & "|ITEMS"
                    setNode.Nodes.Add(treeNode)
                End If
            Next
        Next
        ' 4. sort all the nodes.
        Dim sorter = New SortListArray(ascendingOrder)
        ' Only the top-level set nodes are reordered; their child nodes are not sorted.
        myNodes.Sort(sorter)

        ' 5. Transfer to TreeView1
        Dim nodeArray(0 To myNodes.Count - 1) As TreeNode
        ' Transform arraylist into a array.
        myNodes.CopyTo(nodeArray)
        ' Clearing first replaces the whole tree. With no nodes, nodeArray is declared 0 To -1, an
        ' empty array, and the tree ends empty.
        TreeView1.Nodes.Clear()

        ' Add to TreeView1
        TreeView1.Nodes.AddRange(nodeArray)

    End Sub
#End Region

#Region "     FillTreeview Frodo     fillTreeView_Frodo_Genres()  "
    ''' <summary>
    ''' Builds a tree of movie genres. Each genre shows its movies as "( year ) title".
    ''' </summary>
    Private Sub fillTreeView_Frodo_Genres()

        myNodes.Clear()


        ' Based on Mysqldatatypes  created in createConnectionsAndTables()




        'Genres To Movieid
        Dim genreNames = _
                From genreRow In MysqlDtGenres.Rows.Cast(Of DataRow)().OrderBy(Function(row) row.Item(1)) _
                Select IDGenre = genreRow.Item(0), _
                    ItemGenre = genreRow.Item(1)


        ' Movieid to Genresid.
        Dim genreLinks = _
                From GenreLinkRow In MysqlDtGenreslinkmovie.Rows.Cast(Of DataRow)() _
                Select IDGenre = GenreLinkRow.Item("idGenre"), _
                    IDMovie = GenreLinkRow.Item("idMovie")

        ' MovieID and his tmbdData.
        Dim movieList = _
            From MovieRow In MysqlDtMovies.Rows.Cast(Of DataRow)().OrderBy(Function(row) row.Item("c10")) _
            Select IDMovie = MovieRow.Item(0), _
                movieName = MovieRow.Item(2), _
                movieThe = MovieRow.Item("c10"), _
                movieYear = MovieRow.Item("c07")


        ' genreNames is ordered by column 1, the genre text.
        Dim genreMovieIDs = _
                From genreName In genreNames _
                Join genreLink In genreLinks On genreName.IDGenre Equals genreLink.IDGenre _
                Select genreName.IDGenre, _
                    genreName.ItemGenre, _
                    genreLink.IDMovie

        ' Join keeps movieList's order, so genreMovies stays sorted by c10. Join keys are compared as boxed
        ' Objects, so the id columns must have the same type in both tables.
        Dim genreMovies = _
            From movieItem In movieList _
            Join genreMovieID In genreMovieIDs On movieItem.IDMovie Equals genreMovieID.IDMovie _
            Select genreMovieID.IDGenre, _
                genreMovieID.ItemGenre, _
                movieItem.IDMovie, _
                movieItem.movieName, _
                movieItem.movieThe, _
                year = movieItem.movieYear




        ' Genres come in genreNames's name order and each group keeps genreMovies's order, so no sort call is
        ' needed. A movie in several genres appears under each one.
        Dim genreGroups = _
            From genreName In genreNames _
            Group Join genreMovie In genreMovies On genreName.IDGenre Equals genreMovie.IDGenre Into groupjoin = Group _
            Select itemID = genreName.IDGenre, itemgenre = genreName.ItemGenre, itemgroup = groupjoin


        For Each item In genreGroups

            Dim treeNodeGenres As New TreeNode()

            treeNodeGenres.Text = item.itemgenre
            treeNodeGenres.Tag = item.itemID & "|SETS"

            For Each item2 In item.itemgroup

                Dim treeMovieitem As New TreeNode

                ' c10 is used when it is not empty, otherwise c00. For example, year
                ' 1999 gives "( 1999 ) Title".
                If item2.movieThe.ToString.Length = 0 Then
                    treeMovieitem.Text = "( " & item2.year & " ) " & item2.moviename
                    treeMovieitem.Tag = item2.idMovie & "|ITEMS"
                Else
                    treeMovieitem.Text = "( " & item2.year & " ) " & item2.movieThe
                    treeMovieitem.Tag = item2.idMovie & "|ITEMS"

                End If

                treeNodeGenres.Nodes.Add(treeMovieitem)
            Next


            ' Only genres with at least one movie are shown. A genre with exactly one movie gets a
            ' suffix and blue text, for example "Drama (1 item)".
            If treeNodeGenres.Nodes.Count > 0 Then
                If treeNodeGenres.Nodes.Count = 1 Then
                    treeNodeGenres.Text = treeNodeGenres.Text & " (" & treeNodeGenres.Nodes.Count & " item)"
                    treeNodeGenres.ForeColor = Color.Blue
                ElseIf treeNodeGenres.Nodes.Count = 0 Then
                    treeNodeGenres.ForeColor = Color.Red
                Else
                    treeNodeGenres.Text = treeNodeGenres.Text
                End If
                myNodes.Add(treeNodeGenres)
            End If

        Next

        ' 5. Transfer to TreeView1
        Dim nodeArray(0 To myNodes.Count - 1) As TreeNode
        ' Transform arraylist into a array.
        myNodes.CopyTo(nodeArray)
        'Clear both side 
        TreeView1.Nodes.Clear()

        ' Add to TreeView1
        TreeView1.Nodes.AddRange(nodeArray)

    End Sub
#End Region

#Region "     Treeview     fillTreeView_Frodo_Genres_TV()  "
    ''' <summary>
    ''' Same layout as the movie genre tree, but it uses the TV-show link table and shows each
    ''' show's c15 text, or c00 when c15 is empty.
    ''' </summary>
    Private Sub fillTreeView_Frodo_Genres_TV()

        myNodes.Clear()


        ' Based on Mysqldatatypes  created in createConnectionsAndTables()




        ' First Grab the idGenres to GenresText.
        Dim genreNames = _
            From genreRow In MysqlDtGenres.Rows.Cast(Of DataRow)().OrderBy(Function(row) row.Item(1)) _
            Select IDGenre = genreRow.Item(0), ItemGenre = genreRow.Item(1)

        ' Link of idGenres and idShows
        Dim genreLinks = _
            From GenreLinkRow In MysqlDtGenreslinktvshow.Rows.Cast(Of DataRow)() _
            Select IDGenre = GenreLinkRow.Item("idGenre"), IDShow = GenreLinkRow.Item("idShow")

        ' Grab list with idshows and assign c00 or c15.
        Dim showList = _
            From TVShowRow In MysqlDtTVShow.Rows.Cast(Of DataRow)() _
            Select idShow = TVShowRow.Item(0), c00 = TVShowRow.Item(1), _
                c01 = TVShowRow.Item(2), _
                c06 = TVShowRow.Item(7), c08 = TVShowRow.Item(9), _
                c15 = TVShowRow.Item("c15")


        ' Join Genretext to idShows.
        Dim genreShowIDs = _
            From genreName In genreNames _
            Join genreLink In genreLinks On genreName.IDGenre Equals genreLink.IDGenre _
            Select genreName.IDGenre, genreName.ItemGenre, genreLink.IDShow

        ' Add c00 to list.
        Dim genreShows = _
            From showItem In showList _
            Join genreShowID In genreShowIDs On showItem.idShow Equals genreShowID.IDShow _
            Order By showItem.c15 _
            Select genreShowID.IDGenre, genreShowID.ItemGenre, showItem.idShow, showItem.c00, showItem.c15


        ' Genres keep genreNames's name order, and shows inside each genre follow genreShows's Order By c15.
        Dim genreGroups = _
            From genreName In genreNames _
            Group Join genreShow In genreShows On genreName.IDGenre Equals genreShow.IDGenre Into groupjoin = Group _
            Select itemID = genreName.IDGenre, itemgenre = genreName.ItemGenre, itemgroup = groupjoin


        For Each item In genreGroups

            Dim treeNodeGenres As New TreeNode()

            treeNodeGenres.Text = item.itemgenre
            treeNodeGenres.Tag = item.itemID & "|SETS"

            For Each item2 In item.itemgroup

                Dim treeTvshowitem As New TreeNode

                If item2.c15.ToString.Length = 0 Then
                    treeTvshowitem.Text = item2.c00
                    treeTvshowitem.Tag = item2.idShow & "|ITEMS"
                Else
                    treeTvshowitem.Text = item2.c15
                    treeTvshowitem.Tag = item2.idShow & "|ITEMS"
                End If

                treeNodeGenres.Nodes.Add(treeTvshowitem)
            Next

            ' Only genres with at least one show are added. A single show gives the suffix " (1
            ' item)" and blue text.
            If treeNodeGenres.Nodes.Count > 0 Then
                If treeNodeGenres.Nodes.Count = 1 Then
                    treeNodeGenres.Text = treeNodeGenres.Text & " (" & treeNodeGenres.Nodes.Count & " item)"
                    treeNodeGenres.ForeColor = Color.Blue
                ElseIf treeNodeGenres.Nodes.Count = 0 Then
                    treeNodeGenres.ForeColor = Color.Red
                Else
                    treeNodeGenres.Text = treeNodeGenres.Text
                End If
                myNodes.Add(treeNodeGenres)
            End If
        Next

        ' 5. Transfer to TreeView1
        Dim nodeArray(0 To myNodes.Count - 1) As TreeNode
        ' Transform arraylist into a array.
        myNodes.CopyTo(nodeArray)
        'Clear both side 
        TreeView1.Nodes.Clear()

        ' Add to TreeView1
        TreeView1.Nodes.AddRange(nodeArray)

    End Sub
#End Region

#Region "     Treeview     splitTVShowGenres()  "
    ''' <summary>
    ''' Splits the c08 genre text of the show whose id is "653" into separate genres, and collects
    ''' them as (show id, genre) pairs.
    ''' </summary>
    Private Sub splitTVShowGenres()

        myNodes.Clear()


        ' Based on Mysqldatatypes  created in createConnectionsAndTables()


        Dim myGenres As New ArrayList
        Dim showGenrePairs As New ArrayList

        ' The id is matched as text against column 0.
        Dim chosenShow = _
             From TVShowRow In MysqlDtTVShow.Rows.Cast(Of DataRow)() Where TVShowRow.Item(0).ToString = "653" _
             Select idShow = TVShowRow.Item(0), c00 = TVShowRow.Item(1), _
                 c01 = TVShowRow.Item(2), _
                 c06 = TVShowRow.Item(7), c08 = TVShowRow.Item(9), _
                 c15 = TVShowRow.Item(14)

        Dim showGenres = _
             From tvShow In chosenShow _
             Select tvShow.idShow, tvShow.c08

        For Each tvShowItem In showGenres
            ' For example, "Drama / Comedy" gives "Drama" and "Comedy" after trimming.
            Dim genreParts() As String = tvShowItem.c08.Split(New Char() {"/"c})
            For Each s As String In genreParts
                ' Empty parts, such as those from "Drama//Comedy", are skipped.
                If (s.Length > 0) Then

                    myGenres.Add(s.Trim)
                    showGenrePairs.Add(New ListViewItem(New String() {tvShowItem.idShow, s.Trim}))
                End If
            Next s
        Next


        Dim sortedGenres As IEnumerable(Of Object) = From genre In myGenres.Cast(Of Object)().OrderBy(Function(genre) genre) Select (genre)

        'Now distinct()
        Dim distinctGenres As IEnumerable(Of Object) = sortedGenres.Distinct

        For Each item In distinctGenres
            MsgBox(item)
        Next

        For i = 0 To showGenrePairs.Count - 1
            ' Subitems(0) holds the show id and Subitems(1) one trimmed genre, as built in the
            ' split loop.
            Dim showID As String = showGenrePairs(i).Subitems(0).text
            Dim genreName As String = showGenrePairs(i).Subitems(1).text

        Next

        For Each item In showGenrePairs
        Next

        Dim nodeArray(0 To myNodes.Count - 1) As TreeNode
        ' Transform arraylist into a array.
        myNodes.CopyTo(nodeArray)
        'Clear both side 
        TreeView1.Nodes.Clear()

        ' Add to TreeView1
        TreeView1.Nodes.AddRange(nodeArray)

    End Sub
#End Region


End Class 'MenuStrip

#End Region 'MenuStrip
