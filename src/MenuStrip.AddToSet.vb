' Adds the movies selected in ListView1 to the set named in txtNewSet, in three variants: two
' store membership in the movie table's idSet column (SQLite through SQLconnect, MySQL through
' MysqlConn), and one writes rows to a setlinkmovie table on SQLite. Each variant first scans the
' cached MysqlDtSets table to decide whether the name already exists, keeping that answer in
' My.Settings.checkBox and the matching id in setIDToLink. An existing set gets only the selected
' movies not already in it. A new set is inserted, its id is read back by name, and every selected
' movie is linked. Afterwards the cached tables are refilled and the set tree is rebuilt when the
' tree shows sets.
Imports System.Data.SQLite
Imports MySql.Data.MySqlClient
Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Refills MysqlDtSets from SQLite after each write in SaveSQLite_Sets_Frodo and SaveSQLite;
    ''' nothing in this file assigns it, so it must exist before either method runs.
    ''' </summary>
    Dim SQLiteAdapterSets As SQLiteDataAdapter
    ''' <summary>
    ''' Refills MysqlDtSetlinkmovie after SaveSQLite writes link rows; like SQLiteAdapterSets it is
    ''' only used here, never created.
    ''' </summary>
    Dim SQLiteAdapterSetLinkMovie As SQLiteDataAdapter

#Region "Save setlinkmovie as Frodo"
    'Database code for saving the SQLITE setlinkmovie table
    Private Sub SaveSQLite_Sets_Frodo()
        ' The caller must have SQLconnect open and MysqlDtSets, MysqlDtMovies, SQLiteAdapterMovie and
        ' SQLiteAdapterSets set up; this method opens and creates nothing.
        Try
            ' checkBox is reset on every call and set to YES when any cached set name equals the
            ' typed name. The YES branch below does not change it, so exactly one of the two
            ' branches runs.
            My.Settings.checkBox = "NO"
            Dim Row As Integer
            ' The existence check reads MysqlDtSets as it was last filled, not a fresh query, so
            ' the cache must be current for the right branch to be chosen.
            If MysqlDtSets.Rows.Count <> 0 Then
                For Row = 0 To MysqlDtSets.Rows.Count - 1
                    Dim setName As String = MysqlDtSets.Rows(Row).Item("strSet").ToString
                    If txtNewSet.Text = setName Then
                        My.Settings.checkBox = "YES"
                    End If
                Next
            End If
            If My.Settings.checkBox = "YES" Then
                If MysqlDtSets.Rows.Count <> 0 Then
                    ' The loop has no early exit, so when two sets share this name the last
                    ' matching row supplies setIDToLink.
                    For Row = 0 To MysqlDtSets.Rows.Count - 1
                        Dim setName As String = MysqlDtSets.Rows(Row).Item("strSet").ToString
                        Dim setId As String = MysqlDtSets.Rows(Row).Item("idSet").ToString
                        If setName = txtNewSet.Text Then
                            setIDToLink = setId
                        End If
                    Next
                End If
                ' memberIds collects the idMovie, as text, of every cached movie whose idSet
                ' equals setIDToLink. Example: with setIDToLink 3 and cached movies 5 (idSet 3), 7
                ' (idSet 1) and 9 (idSet 3), memberIds becomes 5 and 9.
                Dim memberIds As New ArrayList
                For Row = 0 To MysqlDtMovies.Rows.Count - 1
                    Dim rowSetId As String = MysqlDtMovies.Rows(Row).Item("idSet").ToString
                    Dim rowMovieId As String = MysqlDtMovies.Rows(Row).Item("idMovie").ToString
                    If rowSetId = setIDToLink Then
                        memberIds.Add(rowMovieId)
                    End If
                Next
                My.Settings.Test = "NO"
                Dim selectedItems As ListView.SelectedListViewItemCollection = ListView1.SelectedItems
                If selectedItems.Count > 0 Then
                    For Each listItem As Object In selectedItems
                        ' Test is reset for each selected item, so a match found for one movie
                        ' does not suppress the update of the next.
                        My.Settings.Test = "NO"
                        ' The item Tag holds the idMovie. listItem is late-bound, so a Tag that cannot
                        ' become a String throws here and lands in the Catch.
                        Dim movieId As String = listItem.tag
                        ' This is a linear scan per selected item. Continuing the example,
                        ' selecting 5, 7 and 9 leaves Test at NO only for 7, so only movie 7 is
                        ' updated.
                        For Each memberId As Object In memberIds
                            If memberId = movieId Then
                                My.Settings.Test = "YES"
                            End If
                        Next
                        If My.Settings.Test = "NO" Then
                            ' Because membership is the single idSet column, a movie already in
                            ' another set is moved into this one, not added to both.
                            Dim insCommand As New SQLiteCommand("UPDATE movie SET idSet = @idSet WHERE idMovie = @idMovie", SQLconnect)
                            insCommand.Parameters.AddWithValue("@idSet", setIDToLink)
                            insCommand.Parameters.AddWithValue("@idMovie", movieId)
                            insCommand.ExecuteNonQuery()
                        End If
                    Next
                    '** Reload listview / Treeview
                    TreeView1.Nodes.Clear()
                    ' The caches are cleared before Fill so they match the database, instead of
                    ' holding old rows mixed with or merged into the new ones.
                    MysqlDtSets.Clear()
                    MysqlDtSetlinkmovie.Clear()
                    MysqlDtMovies.Clear()
                    SQLiteAdapterSets.Fill(MysqlDtSets)
                    SQLiteAdapterMovie.Fill(MysqlDtMovies)
                    getSetsToRightClick()
                    ' The autocomplete and tree are rebuilt only when TreeType is SETS; in other
                    ' views only the cached tables are refreshed.
                    If My.Settings.TreeType = "SETS" Then
                        getAutocomplete_Sets()
                        fillTreeView_Frodo_Sets()
                    End If
                Else
                    ' With nothing selected, the method returns before any write or reload, so in
                    ' this branch the database is untouched.
                    MsgBox("Please select an item from the list")
                    Exit Sub
                End If
                ' Clearing the selected collection deselects the processed items in ListView1.
                selectedItems.Clear()
            End If
            If My.Settings.checkBox = "NO" Then
                ' For a new set, the row is inserted before the selection is checked. With no
                ' selection, the set still exists afterwards and only the links are skipped.
                Dim insCommand As New SQLiteCommand("INSERT INTO sets (strSet) VALUES (@strSet)", SQLconnect)
                insCommand.Parameters.AddWithValue("@strSet", txtNewSet.Text)
                insCommand.ExecuteNonQuery()
                ' The INSERT does not hand back the new id, so the sets cache is refilled and the
                ' id is found again by name. When names repeat, the last matching row wins.
                MysqlDtSets.Rows.Clear()
                SQLiteAdapterSets.Fill(MysqlDtSets)
                If MysqlDtSets.Rows.Count <> 0 Then
                    For Row = 0 To MysqlDtSets.Rows.Count - 1
                        Dim setName As String = MysqlDtSets.Rows(Row).Item("strSet").ToString
                        Dim setId As String = MysqlDtSets.Rows(Row).Item("idSet").ToString
                        If setName = txtNewSet.Text Then
                            setIDToLink = setId
                        End If
                    Next
                End If
                Dim selectedItems As ListView.SelectedListViewItemCollection = ListView1.SelectedItems
                If selectedItems.Count > 0 Then
                    ' No membership check is done here, since the set was just created; every
                    ' selected movie gets its idSet overwritten.
                    For Each listItem As Object In selectedItems
                        Dim movieId As String = listItem.tag
                        Dim insCommand2 As New SQLiteCommand("UPDATE movie SET idSet = @idSet WHERE idMovie = @idMovie", SQLconnect)
                        insCommand2.Parameters.AddWithValue("@idSet", setIDToLink)
                        insCommand2.Parameters.AddWithValue("@idMovie", movieId)
                        insCommand2.ExecuteNonQuery()
                    Next
                    '** Reload listview / Treeview
                    TreeView1.Nodes.Clear()
                    MysqlDtSets.Clear()
                    MysqlDtMovies.Clear()
                    SQLiteAdapterSets.Fill(MysqlDtSets)
                    SQLiteAdapterMovie.Fill(MysqlDtMovies)
                    If My.Settings.TreeType = "SETS" Then
                        getAutocomplete_Sets()
                        fillTreeView_Frodo_Sets()
                    End If
                Else
                    MsgBox("Please select an item from the list")
                    Exit Sub
                End If
                selectedItems.Clear()
            End If
        Catch ex As Exception
            ' Any failure ends here, including a Tag that cannot become a String or a closed
            ' connection. Commands already executed stay applied, because the writes share no
            ' transaction.
            MsgBox(ex.Message & "  '" & ex.ToString)
        End Try
    End Sub

#End Region
#Region "Save setlinkmovie as Gotham"
    'Database code for saving the MYSQL setlinkmovie table
    Private Sub SaveMySQL_Sets_Frodo()
        ' This follows the same decision and steps as SaveSQLite_Sets_Frodo, but commands go to
        ' MysqlConn and the cache is refilled through MySqlDataAdapterSets and
        ' MySqlDataAdapterMovie. Both adapters and the connection must already be set up, since
        ' this method opens nothing.
        Try
            My.Settings.checkBox = "NO"
            Dim Row As Integer
            If MysqlDtSets.Rows.Count <> 0 Then
                For Row = 0 To MysqlDtSets.Rows.Count - 1
                    Dim setName As String = MysqlDtSets.Rows(Row).Item("strSet").ToString
                    If txtNewSet.Text = setName Then
                        My.Settings.checkBox = "YES"
                    End If
                Next
            End If
            ' As in the SQLite variant, this branch runs only when the typed name matched a cached
            ' set. setIDToLink ends up holding the idSet of the last row with that name.
            If My.Settings.checkBox = "YES" Then
                If MysqlDtSets.Rows.Count <> 0 Then
                    For Row = 0 To MysqlDtSets.Rows.Count - 1
                        Dim setName As String = MysqlDtSets.Rows(Row).Item("strSet").ToString
                        Dim setId As String = MysqlDtSets.Rows(Row).Item("idSet").ToString
                        If setName = txtNewSet.Text Then
                            setIDToLink = setId
                        End If
                    Next
                End If
                ' Members are read from the idSet column of the cached movies, so the result
                ' depends on MysqlDtMovies having been filled from the same MySQL database.
                Dim memberIds As New ArrayList
                For Row = 0 To MysqlDtMovies.Rows.Count - 1
                    Dim rowSetId As String = MysqlDtMovies.Rows(Row).Item("idSet").ToString
                    Dim rowMovieId As String = MysqlDtMovies.Rows(Row).Item("idMovie").ToString
                    If rowSetId = setIDToLink Then
                        memberIds.Add(rowMovieId)
                    End If
                Next
                My.Settings.Test = "NO"

                Dim selectedItems As ListView.SelectedListViewItemCollection = ListView1.SelectedItems
                If selectedItems.Count > 0 Then
                    For Each listItem As Object In selectedItems
                        My.Settings.Test = "NO"
                        ' The Tag is expected to hold the idMovie. A selected item whose movie is
                        ' already a member is skipped, and the rest are updated one command at a
                        ' time.
                        Dim movieId As String = listItem.tag
                        For Each memberId As Object In memberIds
                            If memberId = movieId Then
                                My.Settings.Test = "YES"
                            End If
                        Next
                        If My.Settings.Test = "NO" Then
                            ' The MySQL connector takes ?name parameter markers where SQLite uses
                            ' @name. The names passed to AddWithValue carry the same prefix as the
                            ' SQL text.
                            Dim insCommand As New MySqlCommand("UPDATE movie SET idSet = ?idSet WHERE idMovie = ?idMovie", MysqlConn)
                            insCommand.Parameters.AddWithValue("?idSet", setIDToLink)
                            insCommand.Parameters.AddWithValue("?idMovie", movieId)
                            insCommand.ExecuteNonQuery()
                        End If
                    Next
                    '** Reload listview / Treeview
                    TreeView1.Nodes.Clear()
                    MysqlDtSets.Clear()
                    MysqlDtSetlinkmovie.Clear()
                    MysqlDtMovies.Clear()
                    ' Only the sets and movies caches are refilled, because this variant changes
                    ' only the movie and sets tables.
                    MySqlDataAdapterSets.Fill(MysqlDtSets)
                    MySqlDataAdapterMovie.Fill(MysqlDtMovies)
                    If My.Settings.TreeType = "SETS" Then
                        getAutocomplete_Sets()
                        fillTreeView_Frodo_Sets()
                    End If
                Else
                    MsgBox("Please select an item from the list")
                    Exit Sub
                End If
                selectedItems.Clear()
            End If
            If My.Settings.checkBox = "NO" Then
                ' As in the SQLite variant, the set row is written before the selection is
                ' checked.
                Dim insCommand As New MySqlCommand("INSERT INTO sets (strSet) VALUES (?strSet)", MysqlConn)
                insCommand.Parameters.AddWithValue("?strSet", txtNewSet.Text)
                insCommand.ExecuteNonQuery()
                MysqlDtSets.Rows.Clear()
                ' Refilling from MySQL after the INSERT is what makes the new row, and so its
                ' idSet, visible to the name search below.
                MySqlDataAdapterSets.Fill(MysqlDtSets)
                If MysqlDtSets.Rows.Count <> 0 Then
                    For Row = 0 To MysqlDtSets.Rows.Count - 1
                        Dim setName As String = MysqlDtSets.Rows(Row).Item("strSet").ToString
                        Dim setId As String = MysqlDtSets.Rows(Row).Item("idSet").ToString
                        If setName = txtNewSet.Text Then
                            setIDToLink = setId
                        End If
                    Next
                End If
                Dim selectedItems As ListView.SelectedListViewItemCollection = ListView1.SelectedItems
                If selectedItems.Count > 0 Then
                    For Each listItem As Object In selectedItems
                        ' Every selected movie is updated without a membership check, because the
                        ' set has just been created.
                        Dim movieId As String = listItem.tag
                        Dim insCommand2 As New MySqlCommand("UPDATE movie SET idSet = ?idSet WHERE idMovie = ?idMovie", MysqlConn)
                        insCommand2.Parameters.AddWithValue("?idSet", setIDToLink)
                        insCommand2.Parameters.AddWithValue("?idMovie", movieId)
                        insCommand2.ExecuteNonQuery()
                    Next
                    '** Reload listview / Treeview
                    TreeView1.Nodes.Clear()
                    MysqlDtSets.Clear()
                    MysqlDtMovies.Clear()
                    MySqlDataAdapterSets.Fill(MysqlDtSets)
                    MySqlDataAdapterMovie.Fill(MysqlDtMovies)
                    If My.Settings.TreeType = "SETS" Then
                        getAutocomplete_Sets()
                        fillTreeView_Frodo_Sets()
                    End If
                Else
                    MsgBox("Please select an item from the list")
                    Exit Sub
                End If
                selectedItems.Clear()
            End If

        Catch ex As Exception
            ' Writes already executed on MySQL stay applied when a later command throws; the
            ' message box shows the message and the full exception text.
            MsgBox(ex.Message & "  '" & ex.ToString)
        End Try
    End Sub
#End Region
#Region "Save setlinkmovie as Eden"
    'Database code for saving the SQLITE setlinkmovie table
    Private Sub SaveSQLite()
        ' The caller must have SQLconnect open and MysqlDtSets, MysqlDtSetlinkmovie, SQLiteAdapterSets
        ' and SQLiteAdapterSetLinkMovie set up; this method opens and creates nothing.
        Try
            ' Unlike the two methods above, membership here lives in setlinkmovie rows. A movie
            ' can therefore be in several sets, and linking adds a row instead of overwriting
            ' movie.idSet.
            My.Settings.checkBox = "NO"
            Dim Row As Integer
            If MysqlDtSets.Rows.Count <> 0 Then
                For Row = 0 To MysqlDtSets.Rows.Count - 1
                    Dim setName As String = MysqlDtSets.Rows(Row).Item("strSet").ToString
                    If txtNewSet.Text = setName Then
                        My.Settings.checkBox = "YES"
                    End If
                Next
            End If
            If My.Settings.checkBox = "YES" Then
                If MysqlDtSets.Rows.Count <> 0 Then
                    For Row = 0 To MysqlDtSets.Rows.Count - 1
                        Dim setName As String = MysqlDtSets.Rows(Row).Item("strSet").ToString
                        Dim setId As String = MysqlDtSets.Rows(Row).Item("idSet").ToString
                        If setName = txtNewSet.Text Then
                            setIDToLink = setId
                        End If
                    Next
                End If
                ' memberIds is built from the link cache: every setlinkmovie row whose idSet
                ' equals setIDToLink contributes its idMovie.
                Dim memberIds As New ArrayList
                For Row = 0 To MysqlDtSetlinkmovie.Rows.Count - 1
                    Dim rowSetId As String = MysqlDtSetlinkmovie.Rows(Row).Item("idSet").ToString
                    Dim rowMovieId As String = MysqlDtSetlinkmovie.Rows(Row).Item("idMovie").ToString
                    If rowSetId = setIDToLink Then
                        memberIds.Add(rowMovieId)
                    End If
                Next
                My.Settings.Test = "NO"
                Dim selectedItems As ListView.SelectedListViewItemCollection = ListView1.SelectedItems
                If selectedItems.Count > 0 Then
                    For Each listItem As Object In selectedItems
                        My.Settings.Test = "NO"
                        Dim movieId As String = listItem.tag
                        For Each memberId As Object In memberIds
                            If memberId = movieId Then
                                My.Settings.Test = "YES"
                            End If
                        Next
                        ' A row is inserted only for movies with no cached link to this set. This
                        ' keeps repeated (idSet, idMovie) pairs out, as far as MysqlDtSetlinkmovie
                        ' is current.
                        If My.Settings.Test = "NO" Then
                            Dim insCommand As New SQLiteCommand("INSERT INTO setlinkmovie (idSet,idMovie) VALUES (@idSet,@idMovie);", SQLconnect)
                            insCommand.Parameters.AddWithValue("@idSet", setIDToLink)
                            insCommand.Parameters.AddWithValue("@idMovie", movieId)
                            insCommand.ExecuteNonQuery()
                        End If
                    Next
                    '** Reload listview / Treeview
                    TreeView1.Nodes.Clear()
                    ' MysqlDtMovies is not reloaded here, because this variant changes only the
                    ' sets and setlinkmovie tables.
                    MysqlDtSets.Clear()
                    MysqlDtSetlinkmovie.Clear()
                    SQLiteAdapterSets.Fill(MysqlDtSets)
                    SQLiteAdapterSetLinkMovie.Fill(MysqlDtSetlinkmovie)
                    If My.Settings.TreeType = "SETS" Then
                        getAutocomplete_Sets()
                        fillTreeView_Frodo_Sets()
                    End If
                Else
                    MsgBox("Please select an item from the list")
                    Exit Sub
                End If
                selectedItems.Clear()
            End If
            If My.Settings.checkBox = "NO" Then
                ' For a new set, the sets row is inserted first, so its id can be looked up by
                ' name before any link row refers to it.
                Dim insCommand As New SQLiteCommand("INSERT INTO sets (strSet) VALUES (@strSet);", SQLconnect)
                insCommand.Parameters.AddWithValue("@strSet", txtNewSet.Text)
                insCommand.ExecuteNonQuery()
                MysqlDtSets.Rows.Clear()
                SQLiteAdapterSets.Fill(MysqlDtSets)
                If MysqlDtSets.Rows.Count <> 0 Then
                    For Row = 0 To MysqlDtSets.Rows.Count - 1
                        Dim setName As String = MysqlDtSets.Rows(Row).Item("strSet").ToString
                        Dim setId As String = MysqlDtSets.Rows(Row).Item("idSet").ToString
                        If setName = txtNewSet.Text Then
                            setIDToLink = setId
                        End If
                    Next
                End If
                Dim selectedItems As ListView.SelectedListViewItemCollection = ListView1.SelectedItems
                If selectedItems.Count > 0 Then
                    For Each listItem As Object In selectedItems
                        Dim movieId As String = listItem.tag
                        ' A link row is added for every selected movie. The set was just created,
                        ' so no link to it can be in the cache yet.
                        Dim insCommand2 As New SQLiteCommand("INSERT INTO setlinkmovie (idSet,idMovie) VALUES (@idSet,@idMovie);", SQLconnect)
                        insCommand2.Parameters.AddWithValue("@idSet", setIDToLink)
                        insCommand2.Parameters.AddWithValue("@idMovie", movieId)
                        insCommand2.ExecuteNonQuery()
                    Next
                    '** Reload listview / Treeview
                    TreeView1.Nodes.Clear()
                    MysqlDtSets.Clear()
                    MysqlDtSetlinkmovie.Clear()
                    SQLiteAdapterSets.Fill(MysqlDtSets)
                    SQLiteAdapterSetLinkMovie.Fill(MysqlDtSetlinkmovie)
                    If My.Settings.TreeType = "SETS" Then
                        getAutocomplete_Sets()
                        fillTreeView_Frodo_Sets()
                    End If
                Else
                    MsgBox("Please select an item from the list")
                    Exit Sub
                End If
                selectedItems.Clear()
            End If
        Catch ex As Exception
            ' Any exception, including one from a single link insert in the middle of the loop,
            ' leaves earlier inserts in place and shows the message and full exception text.
            MsgBox(ex.Message & "    " & ex.ToString)
        End Try
    End Sub

#End Region
End Class
