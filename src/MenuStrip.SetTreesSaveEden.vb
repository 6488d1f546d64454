' Builds a TreeView of movie sets from the in-memory tables MysqlDtSets and MysqlDtMovies, and
' saves the movies selected in ListView1 into the set named in txtNewSet, creating that set first
' when no set of that name exists. Both builders make top-level set nodes tagged "idSet|SETS",
' each holding movie children tagged "idMovie|ITEMS". The save routine writes to the sets and
' setlinkmovie tables through MysqlConn, refills MysqlDtSets and MysqlDtSetlinkmovie through the
' two adapters, and rebuilds the tree with the LINQ builder when My.Settings.TreeType is "SETS".
' The form-level setIDToLink carries the chosen set id from the name lookup to the inserts.
Imports MySql.Data.MySqlClient

Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every INSERT in SaveMySQL_Eden runs on this connection, and ExecuteNonQuery needs it open
    ''' before the save starts.
    ''' </summary>
    Private MysqlConn As MySqlConnection
    ''' <summary>
    ''' Refills MysqlDtSets after an insert, so later name lookups and duplicate checks see the new
    ''' rows.
    ''' </summary>
    Private MySqlDataAdapterSets As MySqlDataAdapter
    Private MySqlDataAdapterSetlinkmovie As MySqlDataAdapter
    ''' <summary>
    ''' Target set id, passed from the name lookup to the link inserts; if no name matches, it keeps
    ''' the value from an earlier call.
    ''' </summary>
    Dim setIDToLink As String

    Friend WithEvents txtNewSet As System.Windows.Forms.TextBox
    Friend WithEvents ListView1 As System.Windows.Forms.ListView

    ''' <summary>
    ''' Builds the tree in one query, then swaps it into TreeView1; SaveMySQL_Eden calls this after
    ''' refilling the tables.
    ''' </summary>
    Private Sub fillTreeView_Frodo_Sets()
        ' Clear the treeview (otherwise, if you call this again, you'll get duplicate data).
        myNodes.Clear()


        ' Group Join keeps every set, even one with no matching movie (g is then empty). Movies
        ' with a DBNull c00 are dropped. Because the inner sequence is ordered by c10 first,
        ' children follow that order within each set.
        Dim joined = From sets In MysqlDtSets.Rows.Cast(Of DataRow)() Order By sets("strSet") Select idSet = sets("idSet"), strSet = sets("strSet") _
                     Group Join [group] In (From movie In MysqlDtMovies.Rows.Cast(Of DataRow)() _
                                          Where Not IsDBNull(movie("c00")) _
                                          Order By movie("c10") _
                                          Select New With {Key .idSet = movie("idSet"), _
                                                           Key .idmovies = movie("idMovie"), _
                                                           Key .moviename = movie("c00"), _
                                                           Key .movieThe = movie("c10"), _
                                                           Key .year = movie("c07")}) On idSet Equals [group].idSet _
                     Into g = Group Select New With {Key .itemID = idSet, Key .itemSet = strSet, Key .itemgroup = g}


        For Each groups In joined
            Dim tn As New TreeNode
            tn.Text = groups.itemSet
            ' The suffix lets the tree tell set nodes from movie nodes; for example, set id 7
            ' gives the tag "7|SETS".
            tn.Tag = groups.itemID & "|SETS"
            For Each group In groups.itemgroup
                Dim tnLink As New TreeNode

                ' A DBNull c10 gives an empty string from ToString, so a missing sort title falls
                ' back to c00; for example, c07 "2001" and c00 "Example" give "( 2001 ) Example".
                If group.movieThe.ToString.Length = 0 Then
                    tnLink.Text = "( " & group.year & " ) " & group.moviename
                    tnLink.Tag = group.idmovies & "|ITEMS"
                Else
                    tnLink.Text = "( " & group.year & " ) " & group.movieThe
                    tnLink.Tag = group.idmovies & "|ITEMS"
                End If
                tn.Nodes.Add(tnLink)
            Next
            ' One child appends " (1 item)" and colours the node blue. No children colours it red.
            ' Two or more leave the text as it is.
            If tn.Nodes.Count = 1 Then
                tn.Text = tn.Text & " (" & tn.Nodes.Count & " item)"
                tn.ForeColor = Color.Blue
            ElseIf tn.Nodes.Count = 0 Then
                'null data
                tn.ForeColor = Color.Red
            Else
                tn.Text = tn.Text
            End If

            myNodes.Add(tn)
        Next

        'Now add the nodes to the treeview...

        Dim nodeA As TreeNode() = New TreeNode(myNodes.Count - 1) {}
        ' The nodes are copied to an array so they can all be added at once after the old tree is
        ' cleared.
        myNodes.CopyTo(nodeA)
        TreeView1.Nodes.Clear()
        TreeView1.Nodes.AddRange(nodeA)
    End Sub

    ''' <summary>
    ''' Builds the same kind of tree with loops: movies are matched to sets by comparing idSet as
    ''' strings, movies with a null c00 are kept, and no colours or counts are added.
    ''' </summary>
    Private Sub fillTreeView_Frodo_Sets1()
        ' Clear the treeview (otherwise, if you call this again, you'll get duplicate data).
        myNodes.Clear()
        Dim ascendingOrder As Boolean = True
        Dim sortedList As New ArrayList


        ' Nothing as an Integer is 0, so this only tests that the table has rows.
        If MysqlDtSets.Rows.Count <> Nothing Then
            For i = 0 To MysqlDtSets.Rows.Count - 1

                Dim tn As New TreeNode
                tn.Tag = MysqlDtSets.Rows(i).Item("idSet").ToString & "|SETS"
                tn.Text = MysqlDtSets.Rows(i).Item("strSet").ToString
                myNodes.Add(tn)
            Next
        End If

        If MysqlDtSets.Rows.Count <> Nothing Then
            For i = 0 To MysqlDtSets.Rows.Count - 1
                Dim rowSetID As String = MysqlDtSets.Rows(i).Item("idSet").ToString

                For a = 0 To MysqlDtMovies.Rows.Count - 1
                    Dim movieSetID As String = MysqlDtMovies.Rows(a).Item("idSet").ToString

                    If rowSetID = movieSetID Then
                        Dim movieItem As New ListViewItem
                        Dim movieSortTitle As String = MysqlDtMovies.Rows(a).Item("c10").ToString
                        Dim movieYear As String = MysqlDtMovies.Rows(a).Item("c07").ToString
                        ' Length = Nothing means Length = 0, so an empty c10 falls back to c00.
                        If movieSortTitle.Length = Nothing Then
                            movieItem.Text = "( " & movieYear & " ) " & MysqlDtMovies.Rows(a).Item("c00").ToString
                        Else
                            movieItem.Text = "( " & movieYear & " ) " & MysqlDtMovies.Rows(a).Item("c10").ToString
                        End If
                        movieItem.Tag = MysqlDtMovies.Rows(a).Item("idMovie").ToString
                        ' The item's Name carries its set id, so each item can be placed under its
                        ' set after the flat list is sorted.
                        movieItem.Name = MysqlDtSets.Rows(i).Item("idSet").ToString

                        sortedList.Add(movieItem)
                    End If
                Next
            Next
        End If

        ' ascendingOrder is always True at this point.
        Dim sorter As New SortListArray(ascendingOrder)
        ' Sorting before the items are handed out means each set's children come out in the
        ' sorter's order.
        sortedList.Sort(sorter)

        For Each tn As TreeNode In myNodes

            Dim setTag As String = tn.Tag
            ' The id is the text before the bar; for example, "12|SETS" gives Substring(0, 2) =
            ' "12".
            Dim barIndex As Integer = setTag.IndexOf("|")
            Dim setID As String = setTag.Substring(0, barIndex)

            ' The ArrayList yields Object, so name, tag and text are looked up at run time on each
            ' ListViewItem.
            For Each item In sortedList
                Dim itemSetID As String = item.name
                Dim itemtag As String = item.tag
                Dim itemtext As String = item.text

                ' Every sorted item is checked against every set node, so the work grows with sets
                ' times movies.
                If setID = itemSetID Then
                    Dim tn2 As New TreeNode
                    tn2.Text = itemtext
                    tn2.Tag = itemtag & "|ITEMS"
                    tn.Nodes.Add(tn2)
                End If

            Next

        Next

        'Now add the nodes to the treeview...
        Dim nodeSorter As New SortListArray(ascendingOrder)
        ' Top-level set nodes are sorted only after their children are attached.
        myNodes.Sort(nodeSorter)

        Dim nodeA As TreeNode() = New TreeNode(myNodes.Count - 1) {}
        myNodes.CopyTo(nodeA)
        TreeView1.Nodes.Clear()
        TreeView1.Nodes.AddRange(nodeA)
    End Sub


    ''' <summary>
    ''' Links the selected movies to the set named in txtNewSet. It takes one branch when that name
    ''' already exists and another when it does not; the flag in My.Settings.checkBox decides which
    ''' branch runs.
    ''' </summary>
    Private Sub SaveMySQL_Eden()
        Try

            Dim setName As String
            Dim setID As String
            Dim setIndex As Integer

            '8888888888888888888888888888888888888888888888888888888888888888888888888888888
            'CHECK IF THE SET ALREADY EXIST IN THE DATABASE
            My.Settings.checkBox = "NO"

            If MysqlDtSets.Rows.Count <> Nothing Then
                For setIndex = 0 To MysqlDtSets.Rows.Count - 1
                    setName = MysqlDtSets.Rows(setIndex).Item("strSet").ToString

                    ' All rows are scanned with no early exit; one match is enough to set the flag
                    ' to YES.
                    If txtNewSet.Text = setName Then
                        My.Settings.checkBox = "YES"
                    End If

                Next
            End If


            ' For an existing set, only movies that are not yet linked are inserted.
            If My.Settings.checkBox = "YES" Then
                'ADD ITEM TO "EXITING SET" - NOT "NEWLY CREATED"
                If MysqlDtSets.Rows.Count <> Nothing Then
                    For setIndex = 0 To MysqlDtSets.Rows.Count - 1
                        setName = MysqlDtSets.Rows(setIndex).Item("strSet").ToString
                        setID = MysqlDtSets.Rows(setIndex).Item("idSet").ToString

                        ' If several sets share the name, the last matching row sets the id.
                        If setName = txtNewSet.Text Then
                            setIDToLink = setID
                        End If
                    Next
                End If


                ' Movie ids already linked to the target set are collected from the in-memory link
                ' table, not from the database.
                Dim setMovieIDs As New ArrayList

                For linkIndex = 0 To MysqlDtSetlinkmovie.Rows.Count - 1
                    Dim setlinkmovie_setID As String = MysqlDtSetlinkmovie.Rows(linkIndex).Item("idSet").ToString
                    Dim setlinkmovie_movieID As String = MysqlDtSetlinkmovie.Rows(linkIndex).Item("idMovie").ToString

                    If setlinkmovie_setID = setIDToLink Then
                        setMovieIDs.Add(setlinkmovie_movieID)
                    End If
                Next

                My.Settings.Test = "NO"
                Dim SelectedItems As ListView.SelectedListViewItemCollection = ListView1.SelectedItems




                If SelectedItems.Count > 0 Then
                    For Each item In SelectedItems

                        ' The flag is reset for each selected item, so one item's match does not
                        ' carry over to the next.
                        My.Settings.Test = "NO"
                        Dim movieID As String = item.tag

                        For Each s In setMovieIDs
                            If s = movieID Then
                                My.Settings.Test = "YES"
                            End If
                        Next

                        ' The new link is checked only against the list built before the loop,
                        ' which is not updated as links are inserted.
                        If My.Settings.Test = "NO" Then
                            'Not yet in the setlinkmovie
                            Dim insertLinkSql As String = "INSERT INTO setlinkmovie (idSet,idMovie) VALUES (?idSet,?idMovie)"
                            Dim insertLinkCommand As New MySqlCommand(insertLinkSql, MysqlConn)
                            insertLinkCommand.Parameters.AddWithValue("?idSet", setIDToLink)
                            insertLinkCommand.Parameters.AddWithValue("?idMovie", movieID)
                            insertLinkCommand.ExecuteNonQuery()
                        End If

                    Next

                    ' Only sets and links are refilled; MysqlDtMovies is left as it is.
                    Me.TreeView1.Nodes.Clear()
                    MysqlDtSets.Clear()
                    MysqlDtSetlinkmovie.Clear()
                    MySqlDataAdapterSets.Fill(MysqlDtSets)
                    MySqlDataAdapterSetlinkmovie.Fill(MysqlDtSetlinkmovie)
                    If My.Settings.TreeType = "SETS" Then
                        getAutocomplete_Sets()
                        fillTreeView_Frodo_Sets()
                    End If
                Else
                    ' With nothing selected, no insert is made in this branch and the method
                    ' returns.
                    MsgBox("Please select an item from the list")
                    Exit Sub
                End If

                ' Clearing the SelectedListViewItemCollection deselects those items in ListView1.
                SelectedItems.Clear()
            End If
            '8888888888888888888888888888888888888888888888888888888888888888888888888888888


            '******************************************************************************
            If My.Settings.checkBox = "NO" Then
                ' The set row is inserted before the selection is checked, so with nothing
                ' selected the new set stays in the database with no links.
                Dim insertSetSql As String = "INSERT INTO sets (strSet) VALUES (?strSet)"
                Dim insertSetCommand As New MySqlCommand(insertSetSql, MysqlConn)
                insertSetCommand.Parameters.AddWithValue("?strSet", txtNewSet.Text)
                insertSetCommand.ExecuteNonQuery()


                '*********************
                'add the new entry to the A.Lists and combos for future checking
                MysqlDtSets.Rows.Clear()
                ' The table is refilled so the new row and its database-assigned id can be found
                ' by name below.
                MySqlDataAdapterSets.Fill(MysqlDtSets)
                '*********************

                '*****************************************************************************************
                'NOW ADD THE ITEM TO THE "NEW CREATED SET"
                If MysqlDtSets.Rows.Count <> Nothing Then
                    For setIndex = 0 To MysqlDtSets.Rows.Count - 1
                        setName = MysqlDtSets.Rows(setIndex).Item("strSet").ToString
                        setID = MysqlDtSets.Rows(setIndex).Item("idSet").ToString

                        If setName = txtNewSet.Text Then
                            setIDToLink = setID
                        End If
                    Next
                End If


                Dim SelectedItems As ListView.SelectedListViewItemCollection = ListView1.SelectedItems




                If SelectedItems.Count > 0 Then
                    For Each item In SelectedItems

                        Dim movieID As String = item.tag

                        ' No duplicate check is made here, since the set was just created.
                        Dim insertLinkSql As String = "INSERT INTO setlinkmovie (idSet,idMovie) VALUES (?idSet,?idMovie)"
                        Dim insertLinkCommand As New MySqlCommand(insertLinkSql, MysqlConn)
                        insertLinkCommand.Parameters.AddWithValue("?idSet", setIDToLink)
                        insertLinkCommand.Parameters.AddWithValue("?idMovie", movieID)
                        insertLinkCommand.ExecuteNonQuery()
                    Next

                    ' This refreshes the tree the same way as the existing-set branch.
                    Me.TreeView1.Nodes.Clear()
                    MysqlDtSets.Clear()
                    MysqlDtSetlinkmovie.Clear()
                    MySqlDataAdapterSets.Fill(MysqlDtSets)
                    MySqlDataAdapterSetlinkmovie.Fill(MysqlDtSetlinkmovie)
                    If My.Settings.TreeType = "SETS" Then
                        getAutocomplete_Sets()
                        fillTreeView_Frodo_Sets()
                    End If
                Else
                    MsgBox("Please select an item from the list")
                    Exit Sub
                End If

                SelectedItems.Clear()
                '*****************************************************************************************
            End If
            '******************************************************************************

            '8888888888888888888888888888888888888888888888888888888888888888888888888888888

        Catch myerror As Exception
            ' Any inserts that ran before the error stay in the database, since they are not
            ' wrapped in a transaction.
            MsgBox(myerror.Message & "  " & "'" & myerror.ToString)
        End Try

    End Sub

End Class
