' Connects the form to a MySQL or SQLite media database, copies its tables into shared DataTables
' and lists movies or TV shows from them. Form load and the Connect menu follow the same order:
' open the connection and fill the tables, run the sort-title and orphaned-set fixups, fill
' ListView1, add the set tree steps when TreeType is SETS, then fill the combo. Both back ends
' load into the same MysqlDt* tables, so the list and tree code does not depend on which database
' is in use. The clearAndRefill methods reload only the movie or TV subset over a connection that
' must already be open. Disconnect closes the connection for the current setting and empties the
' tables and controls.
Option Explicit On
Imports MySql.Data.MySqlClient
Imports System.Data.SQLite

Partial Public Class MenuStrip
    Inherits Form

    ''' <summary>
    ''' Builds the connection string from user settings, opens MysqlConn, creates one SELECT *
    ''' adapter per table and fills the matching DataTable. If the connection is not Closed it only
    ''' shows a message and loads nothing. Only MySqlException is caught here, and other exceptions
    ''' pass to the caller, whose own Try shows them.
    ''' </summary>
    Private Sub ConnectToMySQL_Frodo()
        Dim cPort, cLocalHost, cDatabase, cPassword, cUser As String

        ' A connection in any state other than Closed, including Connecting or Broken, counts as
        ' open here, and nothing is reloaded.
        If MysqlConn.State = ConnectionState.Closed Then
            cLocalHost = My.Settings.Localhost
            cDatabase = My.Settings.Database
            cPort = My.Settings.Port
            cUser = My.Settings.User
            cPassword = My.Settings.Password
            Try
                ' Character Set=utf8 makes the provider exchange text as UTF-8, so non-ASCII
                ' titles read back intact.
                MysqlConn.ConnectionString = "Server = " & _
                                             cLocalHost & _
                                             "; Database = " & _
                                             cDatabase & _
                                             "; Uid = " & _
                                             cUser & _
                                             "; Pwd = " & _
                                             cPassword & _
                                             "; Port = " & _
                                             cPort & _
                                             "; Character Set=utf8 "
                MysqlConn.Open()
                ' The adapters are kept in fields so that later code can reuse them against the
                ' same open connection.
                MySqlDataAdapterMovie = New MySqlDataAdapter("SELECT * FROM movie", MysqlConn)
                MySqlDataAdapterSets = New MySqlDataAdapter("SELECT * FROM sets", MysqlConn)
                MySqlDataAdapterFiles = New MySqlDataAdapter("SELECT * FROM files", MysqlConn)
                MySqlDataAdapterPath = New MySqlDataAdapter("SELECT * FROM path", MysqlConn)
                MySqlDataAdapterBookmark = New MySqlDataAdapter("SELECT * FROM bookmark", MysqlConn)
                MySqlDataAdapterEpisode = New MySqlDataAdapter("SELECT * FROM episode", MysqlConn)
                MySqlDataAdapterActors = New MySqlDataAdapter("SELECT * FROM actors", MysqlConn)
                MySqlDataAdapterActorLinkMovie = New MySqlDataAdapter("SELECT * FROM actorlinkmovie", MysqlConn)
                MySqlDataAdapterGenre = New MySqlDataAdapter("SELECT * FROM genre", MysqlConn)
                MySqlDataAdapterGenreLinkMovie = New MySqlDataAdapter("SELECT * FROM genrelinkmovie", MysqlConn)
                MySqlDataAdapterTVShow = New MySqlDataAdapter("SELECT * FROM tvshow", MysqlConn)
                MySqlDataAdapterTVShowLinkPath = New MySqlDataAdapter("SELECT * FROM tvshowlinkpath", MysqlConn)
                MySqlDataAdapterSeasons = New MySqlDataAdapter("SELECT * FROM seasons", MysqlConn)
                MySqlDataAdapterGenreLinkTVShow = New MySqlDataAdapter("SELECT * FROM genrelinktvshow", MysqlConn)
                MySqlDataAdapterActorLinkTVShow = New MySqlDataAdapter("SELECT * FROM actorlinktvshow", MysqlConn)
                ' The command builder is bound only to the movie adapter, so only that adapter can
                ' generate INSERT, UPDATE and DELETE commands for writing changes back.
                MysqlCommandBuilder = New MySqlCommandBuilder(MySqlDataAdapterMovie)
                ' Fill adds rows to whatever a table already holds. This is why the Connect
                ' handler clears the tables before calling this method.
                MySqlDataAdapterMovie.Fill(MysqlDtMovies)
                MySqlDataAdapterSets.Fill(MysqlDtSets)
                MySqlDataAdapterFiles.Fill(MysqlDtFiles)
                MySqlDataAdapterPath.Fill(MysqlDtPath)
                MySqlDataAdapterBookmark.Fill(MysqlDtBookmark)
                MySqlDataAdapterEpisode.Fill(MysqlDtEpisode)
                MySqlDataAdapterActors.Fill(MysqlDtActors)
                MySqlDataAdapterActorLinkMovie.Fill(MysqlDtActorLinkMovie)
                MySqlDataAdapterGenre.Fill(MysqlDtGenres)
                MySqlDataAdapterGenreLinkMovie.Fill(MysqlDtGenreslinkmovie)
                MySqlDataAdapterTVShow.Fill(MysqlDtTVShow)
                MySqlDataAdapterTVShowLinkPath.Fill(MysqlDtTVShowlinkpath)
                MySqlDataAdapterSeasons.Fill(MysqlDtTVSeasons)
                MySqlDataAdapterGenreLinkTVShow.Fill(MysqlDtGenreslinktvshow)
                MySqlDataAdapterActorLinkTVShow.Fill(MysqlDtActorLinkTVShow)

                Me.Text = "XBMC2Set -> MySQL XBMC Database"
                Label1.Text = "Status: Connected"
                Label1.BackColor = Color.LightGreen
                ' The confirmation shows only when auto-connect is off. Form load calls this
                ' method only when Connect is YES, so connecting at startup stays silent.
                If My.Settings.Connect = "NO" Then
                    MsgBox("Connection to Database has been opened.")
                End If
            Catch ex As MySqlException
                MsgBox(ex.Message)
            End Try
        Else
            MsgBox("Connection to MySQL database is already open")
        End If
    End Sub

    ''' <summary>
    ''' Reconnects from scratch using the back end named in the Connection setting. Any other value
    ''' leaves the form unchanged.
    ''' </summary>
    Private Sub ConnectToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectToolStripMenuItem.Click
        Try
            If My.Settings.Connection = "MySQL" Then
                ' Both connections are closed whichever back end is chosen, so switching between
                ' MySQL and SQLite works. Closing also lets ConnectToMySQL_Frodo get past its
                ' Closed-state guard.
                If MysqlConn.State <> ConnectionState.Closed Then
                    MysqlConn.Close()
                End If

                If SQLconnect.State <> ConnectionState.Closed Then
                    SQLconnect.Close()
                End If

                ' The tables are cleared before reconnecting because Fill appends. Without this,
                ' every reconnect would double the rows.
                clearDataTables()
                ConnectToMySQL_Frodo()
                ' The fixups run before the list is filled, so the list shows the corrected data.
                ' Unlike form load, only the movie fixups run here.
                fixSortTitle()
                fixOrphanedSets()
                fillListView_Frodo()

                ' The autocomplete, set tree and right-click set entries are built only in SETS
                ' mode.
                If My.Settings.TreeType = "SETS" Then
                    getAutocomplete_Sets()
                    fillTreeView_Frodo_Sets()
                    getSetsToRightClick()
                End If

                fillCombo()

            End If

            ' These are two separate If blocks rather than ElseIf. Connection holds one value, so
            ' at most one branch runs.
            If My.Settings.Connection = "SQLite" Then
                If MysqlConn.State <> ConnectionState.Closed Then
                    MysqlConn.Close()
                End If

                If SQLconnect.State <> ConnectionState.Closed Then
                    SQLconnect.Close()
                End If

                clearDataTables()
                connectToSQLite_Frodo()
                fixSortTitle_SQLite()
                fixOrphanedSets_SQLite()
                fillListView_Frodo()

                If My.Settings.TreeType = "SETS" Then
                    getAutocomplete_Sets()
                    fillTreeView_Frodo_Sets()
                    getSetsToRightClick()
                End If

                fillCombo()
            End If

        Catch ex As Exception
            MsgBox(ex.Message + "   " + ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Empties the tree, the list and the rows of every MysqlDt* table, including MysqlDtTemp. The
    ''' column schemas stay in place, so a later Fill reuses them.
    ''' </summary>
    Private Sub clearDataTables()
        TreeView1.Nodes.Clear()
        ListView1.Items.Clear()
        MysqlDtActorLinkMovie.Rows.Clear()
        MysqlDtActorLinkTVShow.Rows.Clear()
        MysqlDtActors.Rows.Clear()
        MysqlDtBookmark.Rows.Clear()
        MysqlDtEpisode.Rows.Clear()
        MysqlDtFiles.Rows.Clear()
        MysqlDtGenres.Rows.Clear()
        MysqlDtGenreslinkmovie.Rows.Clear()
        MysqlDtGenreslinktvshow.Rows.Clear()
        MysqlDtMovies.Rows.Clear()
        MysqlDtPath.Rows.Clear()
        MysqlDtSets.Rows.Clear()
        MysqlDtTemp.Rows.Clear()
        MysqlDtTVSeasons.Rows.Clear()
        MysqlDtTVShow.Rows.Clear()
        MysqlDtTVShowlinkpath.Rows.Clear()
    End Sub

    ''' <summary>
    ''' Reloads the movie, set, genre and genre-movie link tables from SQLite without reconnecting,
    ''' and SQLconnect must already be open. MysqlDtGenres is shared with the TV refill, so
    ''' reloading either one replaces the genre rows for both.
    ''' </summary>
    Private Sub clearAndRefillDataTables_SQLite()
        MysqlDtMovies.Rows.Clear()
        MysqlDtSets.Rows.Clear()
        MysqlDtSets.Rows.Clear()
        MysqlDtGenres.Rows.Clear()
        MysqlDtGenreslinkmovie.Rows.Clear()

        ' New adapters replace the ones stored in these fields, and each runs its query once when
        ' Fill is called.
        SQLiteAdapterMovie = New SQLiteDataAdapter("SELECT * FROM movie", SQLconnect)
        SQLiteAdapterSets = New SQLiteDataAdapter("SELECT * FROM sets", SQLconnect)
        SQLiteAdapterGenre = New SQLiteDataAdapter("SELECT * FROM genre", SQLconnect)
        SQLiteAdapterGenreLinkMovie = New SQLiteDataAdapter("SELECT * FROM genrelinkmovie", SQLconnect)

        SQLiteAdapterMovie.Fill(MysqlDtMovies)
        SQLiteAdapterSets.Fill(MysqlDtSets)
        SQLiteAdapterGenre.Fill(MysqlDtGenres)
        SQLiteAdapterGenreLinkMovie.Fill(MysqlDtGenreslinkmovie)

    End Sub

    ''' <summary>
    ''' The TV counterpart of the SQLite refill. It reloads shows, genres and the genre-show links
    ''' over the open SQLconnect.
    ''' </summary>
    Private Sub clearAndRefillDataTables_SQLite_TV()
        MysqlDtTVShow.Rows.Clear()
        MysqlDtGenres.Rows.Clear()
        MysqlDtGenreslinktvshow.Rows.Clear()

        SQLiteAdapterTVShow = New SQLiteDataAdapter("SELECT * FROM tvshow", SQLconnect)
        SQLiteAdapterGenre = New SQLiteDataAdapter("SELECT * FROM genre", SQLconnect)
        SQLiteAdapterGenreLinkTVShow = New SQLiteDataAdapter("SELECT * FROM genrelinktvshow", SQLconnect)

        SQLiteAdapterTVShow.Fill(MysqlDtTVShow)
        SQLiteAdapterGenre.Fill(MysqlDtGenres)
        SQLiteAdapterGenreLinkTVShow.Fill(MysqlDtGenreslinktvshow)

    End Sub

    ''' <summary>
    ''' The MySQL counterpart of the SQLite movie refill. It needs MysqlConn open and replaces the
    ''' movie, set and genre adapters created when connecting.
    ''' </summary>
    Private Sub clearAndRefillDataTables()
        MysqlDtMovies.Rows.Clear()
        MysqlDtSets.Rows.Clear()
        MysqlDtSets.Rows.Clear()
        MysqlDtGenres.Rows.Clear()
        MysqlDtGenreslinkmovie.Rows.Clear()

        MySqlDataAdapterMovie = New MySqlDataAdapter("SELECT * FROM movie", MysqlConn)
        MySqlDataAdapterSets = New MySqlDataAdapter("SELECT * FROM sets", MysqlConn)
        MySqlDataAdapterGenre = New MySqlDataAdapter("SELECT * FROM genre", MysqlConn)
        MySqlDataAdapterGenreLinkMovie = New MySqlDataAdapter("SELECT * FROM genrelinkmovie", MysqlConn)

        MySqlDataAdapterMovie.Fill(MysqlDtMovies)
        MySqlDataAdapterSets.Fill(MysqlDtSets)
        MySqlDataAdapterGenre.Fill(MysqlDtGenres)
        MySqlDataAdapterGenreLinkMovie.Fill(MysqlDtGenreslinkmovie)

    End Sub

    ''' <summary>
    ''' Reloads shows, genres and the genre-show links over the open MysqlConn. As in the SQLite
    ''' version, the shared genre table is replaced as well.
    ''' </summary>
    Private Sub clearAndRefillDataTables_TV()
        MysqlDtTVShow.Rows.Clear()
        MysqlDtGenres.Rows.Clear()
        MysqlDtGenreslinktvshow.Rows.Clear()

        MySqlDataAdapterTVShow = New MySqlDataAdapter("SELECT * FROM tvshow", MysqlConn)
        MySqlDataAdapterGenre = New MySqlDataAdapter("SELECT * FROM genre", MysqlConn)
        MySqlDataAdapterGenreLinkTVShow = New MySqlDataAdapter("SELECT * FROM genrelinktvshow", MysqlConn)

        MySqlDataAdapterTVShow.Fill(MysqlDtTVShow)
        MySqlDataAdapterGenre.Fill(MysqlDtGenres)
        MySqlDataAdapterGenreLinkTVShow.Fill(MysqlDtGenreslinktvshow)

    End Sub

    ''' <summary>
    ''' Startup. It resets the Group, TreeType and Search settings, checks the database and
    ''' textures, restores the backup paths into their text boxes and brings the tree to the front.
    ''' It connects only when auto-connect is on, then clears the detail labels. Unlike the Connect
    ''' handler, it also runs the TV sort-title fixups.
    ''' </summary>
    Private Sub MenuStrip_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            My.Settings.Group = "MOVIES"
            ' Paired with ResumeDrawing in Finally, so the many control changes paint once.
            SuspendDrawing(Me)
            Label1.Text = Nothing
            ' TreeType is reset to SETS on every start, which selects the set tree steps in the
            ' connect branches below.
            My.Settings.TreeType = "SETS"
            My.Settings.Search = "YES"
            verifyXBMCDatabase()
            getDtTextures()
            txtDestination.Text = My.Settings.BackupDestination
            mySourceFile.Text = My.Settings.BackupRestore
            TreeView1.BringToFront()
            Panel1.SendToBack()
            Panel2.SendToBack()
            Panel3.SendToBack()
            Panel4.SendToBack()
            Panel5.SendToBack()
            Panel6.SendToBack()
            Label19.Text = "Status: "

            ' When auto-connect is off, nothing is loaded and the status label shows the
            ' disconnected state in pink.
            If My.Settings.Connect = "YES" Then
                If My.Settings.Connection = "MySQL" Then
                    ConnectToMySQL_Frodo()
                    fixSortTitle()
                    fixSortTitle_TV()
                    fixOrphanedSets()
                    fillListView_Frodo()

                    If My.Settings.TreeType = "SETS" Then
                        getAutocomplete_Sets()
                        fillTreeView_Frodo_Sets()
                        getSetsToRightClick()
                    End If

                    fillCombo()
                End If

                If My.Settings.Connection = "SQLite" Then
                    connectToSQLite_Frodo()
                    fixSortTitle_SQLite()
                    fixSortTitle_SQLite_TV()
                    fixOrphanedSets_SQLite()
                    fillListView_Frodo()

                    If My.Settings.TreeType = "SETS" Then
                        getAutocomplete_Sets()
                        fillTreeView_Frodo_Sets()
                        getSetsToRightClick()
                    End If

                    fillCombo()
                End If
            Else
                Label1.Text = "Status: Not Connected"
                Label1.BackColor = Color.LightPink
            End If

            ' These steps run after the connect branches whatever their outcome. An exception
            ' thrown earlier skips them, because control goes straight to the Catch.
            splitProfiles()
            PictureBox1.Image = Nothing
            Label14.Text = Nothing
            Label13.Text = Nothing
            Label12.Text = Nothing
            Label3.Text = Nothing
            Label4.Text = Nothing
            Label9.Text = Nothing
            Label2.Text = Nothing
            Label5.Text = Nothing
            Label9.Text = Nothing
            Label6.Text = Nothing
            Label8.Text = Nothing
            Label10.Text = Nothing
            Label15.Text = Nothing
            Label16.Text = Nothing

        Catch ex As Exception
            ' Any exception stops the remaining startup steps. The Finally block still runs, so
            ' drawing resumes even after a failure.
            MsgBox(ex.Message + "   " + ex.ToString)
        Finally
            ResumeDrawing(Me)
        End Try

    End Sub

    ''' <summary>
    ''' Closes only the connection named by the current Connection setting. It then empties the
    ''' combo, the list, the tree and the tables, resets the new-set box and shows the disconnected
    ''' status. The closing message is shown even if no connection was open.
    ''' </summary>
    Private Sub DisconnectToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles DisconnectToolStripMenuItem.Click
        Try

            ' TreeType returns to SETS, so the next connect rebuilds the set tree.
            My.Settings.TreeType = "SETS"
            If My.Settings.Connection = "SQLite" Then SQLconnect.Close()
            If My.Settings.Connection = "MySQL" Then MysqlConn.Close()
            cboMain.Items.Clear()
            ListView1.Items.Clear()
            TreeView1.Nodes.Clear()
            clearDataTables()
            txtNewSet.Enabled = True
            txtNewSet.Text = Nothing
            Label1.Text = "Status: Not Connected"
            Label1.BackColor = Color.LightPink
            MsgBox("Connection to Database has been closed.")
        Catch ex As Exception
            MsgBox(ex.Message + "   " + ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same title choice as fillListView_Frodo, but without the Deleted filter, the year or
    ''' the star markers.
    ''' </summary>
    Private Sub fillListView_Eden()
        Dim myArrayList_ListView As New ArrayList()
        Dim ascendingOrder As Boolean = True
        Dim i As Integer


        ' On an empty table the list is left as it was. Otherwise the new items are added after
        ' any items already in it.
        If MysqlDtMovies.Rows.Count <> 0 Then
            For i = 0 To MysqlDtMovies.Rows.Count - 1

                Dim movieSortTitle As String = MysqlDtMovies.Rows(i).Item("c10").ToString
                Dim lvi As New ListViewItem

                If movieSortTitle.Length = 0 Then
                    lvi.Text = MysqlDtMovies.Rows(i).Item("c00").ToString
                    lvi.Tag = MysqlDtMovies.Rows(i).Item("idMovie").ToString
                    myArrayList_ListView.Add(lvi)
                Else
                    lvi.Text = MysqlDtMovies.Rows(i).Item("c10").ToString
                    lvi.Tag = MysqlDtMovies.Rows(i).Item("idMovie").ToString
                    myArrayList_ListView.Add(lvi)
                End If

            Next

            ' All items are collected and sorted first, then handed to the ListView in one
            ' AddRange call instead of one insert per item.
            Dim sorter As New SortListArray(ascendingOrder)
            myArrayList_ListView.Sort(sorter)
            ListView1.Items.AddRange(DirectCast(myArrayList_ListView.ToArray(GetType(ListViewItem)), ListViewItem()))
        End If
    End Sub

    ''' <summary>
    ''' Lists non-deleted movies as the title, then the c07 value in parentheses, tagged with
    ''' idMovie. In SETS mode, movies that have a set are dark green with a trailing star. In GENRES
    ''' mode, movies with no c14 value are red with a star.
    ''' </summary>
    Private Sub fillListView_Frodo()
        Dim myArrayList_ListView As New ArrayList()
        Dim ascendingOrder As Boolean = True
        Dim item_set_ID As String
        Dim item_sortTitle As String
        Dim item_year As String
        ' The query is lazy and runs when the For Each walks it. Rows whose Deleted value equals 1
        ' are left out.
        Dim qry = From item1 As DataRow In MysqlDtMovies.Rows
                     Where item1.Item("Deleted") <> 1
                     Select c00 = item1.Item("c00"), c10 = item1.Item("c10"), c07 = item1.Item("c07"), idSet = item1.Item("idSet"), idMovie = item1.Item("idMovie"), c14 = item1.Item("c14")

        ' The check counts all rows, not only the filtered ones. If every row is deleted, the list
        ' is cleared and left empty. If the table itself is empty, the old items stay.
        If MysqlDtMovies.Rows.Count <> 0 Then
            For Each item In qry

                item_sortTitle = item.c10.ToString
                item_year = item.c07.ToString
                item_set_ID = item.idSet.ToString
                Dim item_genres As String = item.c14.ToString
                Dim lvi As New ListViewItem

                ' For example, a row with c10 empty, c00 "Alien", c07 "1979" and idSet "2" in SETS
                ' mode becomes "Alien (1979) *" in dark green, with Tag holding idMovie as a
                ' string.
                If item_sortTitle.Length = 0 Then
                    lvi.Text = item.c00.ToString + " (" + item_year + ")"
                    lvi.Tag = item.idMovie.ToString

                    If My.Settings.TreeType = "SETS" Then
                        If item_set_ID.ToString.Length > 0 Then
                            lvi.ForeColor = Color.DarkGreen
                            lvi.Text = lvi.Text + " *"
                        Else
                            lvi.ForeColor = Color.Black
                        End If
                    End If

                    ' In GENRES mode, rows that are not flagged keep the ListViewItem's default
                    ' colour, because only the flagged case sets ForeColor.
                    If My.Settings.TreeType = "GENRES" Then
                        If item_genres.ToString.Length = 0 Then
                            lvi.ForeColor = Color.Red
                            lvi.Text = lvi.Text + " *"
                        End If
                    End If

                    myArrayList_ListView.Add(lvi)
                Else
                    ' This branch matches the one above except that c10 supplies the title, so a
                    ' movie with a sort title is listed and sorted by it.
                    lvi.Text = item.c10.ToString + " (" + item_year + ")"
                    lvi.Tag = item.idMovie.ToString

                    If My.Settings.TreeType = "SETS" Then
                        If item_set_ID.ToString.Length > 0 Then
                            lvi.ForeColor = Color.DarkGreen
                            lvi.Text = lvi.Text + " *"
                        Else
                            lvi.ForeColor = Color.Black
                        End If
                    End If

                    If My.Settings.TreeType = "GENRES" Then
                        If item_genres.ToString.Length = 0 Then
                            lvi.ForeColor = Color.Red
                            lvi.Text = lvi.Text + " *"
                        End If
                    End If

                    myArrayList_ListView.Add(lvi)
                End If

            Next

            Dim sorter As New SortListArray(ascendingOrder)
            myArrayList_ListView.Sort(sorter)

            ' Cleared here, unlike in fillListView_Eden, so repeated calls replace the items rather
            ' than append to them.
            ListView1.Items.Clear()
            ListView1.Items.AddRange(DirectCast(myArrayList_ListView.ToArray(GetType(ListViewItem)), ListViewItem()))
        End If
    End Sub

    ''' <summary>
    ''' Lists every TV show by its c15 value, or by c00 when c15 is empty, tagged with idShow. There
    ''' is no deleted filter and no year. In GENRES mode, shows with an empty c08 are red with a
    ''' trailing star.
    ''' </summary>
    Private Sub fillListView_Frodo_TV()
        Dim myArrayList_ListView As New ArrayList()
        Dim ascendingOrder As Boolean = True
        Dim item_sortTitle As String

        Dim qry = From item1 As DataRow In MysqlDtTVShow.Rows
                     Select c00 = item1.Item("c00"), c15 = item1.Item("c15"), idShow = item1.Item("idShow"), c08 = item1.Item("c08")

        ' On an empty show table the list keeps its previous items. Otherwise they are replaced by
        ' the sorted shows.
        If MysqlDtTVShow.Rows.Count <> 0 Then
            For Each item In qry


                item_sortTitle = item.c15.ToString
                Dim item_genres As String = item.c08.ToString

                Dim lvi As New ListViewItem
                If item_sortTitle.Length = 0 Then
                    lvi.Text = item.c00.ToString
                    lvi.Tag = item.idShow.ToString

                    ' For example, a show with c15 empty, c00 "Firefly" and c08 empty in GENRES
                    ' mode is shown as "Firefly *" in red.
                    If My.Settings.TreeType = "GENRES" Then
                        If item_genres.ToString.Length = 0 Then
                            lvi.ForeColor = Color.Red
                            lvi.Text = lvi.Text + " *"
                        End If
                    End If

                    myArrayList_ListView.Add(lvi)
                Else
                    lvi.Text = item.c15.ToString
                    lvi.Tag = item.idShow.ToString

                    If My.Settings.TreeType = "GENRES" Then
                        If item_genres.ToString.Length = 0 Then
                            lvi.ForeColor = Color.Red
                            lvi.Text = lvi.Text + " *"
                        End If
                    End If

                    myArrayList_ListView.Add(lvi)
                End If

            Next

            ' Sorting happens after both title branches have added their items, so shows with and
            ' without a sort title are ordered together in one list.
            Dim sorter As New SortListArray(ascendingOrder)
            myArrayList_ListView.Sort(sorter)

            ListView1.Items.Clear()
            ListView1.Items.AddRange(DirectCast(myArrayList_ListView.ToArray(GetType(ListViewItem)), ListViewItem()))
        End If
    End Sub

End Class
