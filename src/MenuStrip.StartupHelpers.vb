Imports System.IO
Imports System.Runtime.InteropServices
Imports MySql.Data.MySqlClient
Imports System.Data.SQLite

Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form

    <DllImport("user32.dll")> _
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    End Function

    Public Sub New()
        InitializeComponent()
        createConnectionsAndTables()
    End Sub

    ''' <summary>
    ''' Creates the connections, tables, commands and lists that the other parts fill and reuse.
    ''' </summary>
    Private Sub createConnectionsAndTables()
        MysqlConn = New MySqlConnection
        SQLconnect = New SQLiteConnection
        SQLconnectBackup = New SQLiteConnection
        command = New MySqlCommand
        command1 = New MySqlCommand
        SQLiteBackupCommand = New SQLiteCommand
        myNodes = New ArrayList
        myArrayProfiles = New ArrayList
        profileRecords = New ArrayList
        profileNames = New ArrayList

        MysqlDtMovies = New DataTable : MysqlDtSets = New DataTable : MysqlDtSetlinkmovie = New DataTable
        MysqlDtGenres = New DataTable : MysqlDtGenreslinkmovie = New DataTable : MysqlDtTVShow = New DataTable
        MysqlDtGenreslinktvshow = New DataTable : MysqlDtTemp = New DataTable : MysqlDtFiles = New DataTable
        MysqlDtPath = New DataTable : MysqlDtBookmark = New DataTable : MysqlDtEpisode = New DataTable
        MysqlDtActors = New DataTable : MysqlDtActorLinkMovie = New DataTable : MysqlDtActorLinkTVShow = New DataTable
        MysqlDtTVShowlinkpath = New DataTable : MysqlDtTVSeasons = New DataTable
        imgDtTextures = New DataTable : imgDtArt = New DataTable

        DtMovies = New DataTable : DtBookmark = New DataTable : DtEpisode = New DataTable : DtFiles = New DataTable
        DtGenres = New DataTable : DtGenreLinkMovie = New DataTable : DtPath = New DataTable : DtSets = New DataTable
    End Sub

    ''' <summary>
    ''' The media center keeps its databases and its thumbnail cache under this folder.
    ''' </summary>
    Private Function xbmcUserdataFolder() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "XBMC", "userdata")
    End Function

    Private Function texturesDatabaseFile() As String
        Return Path.Combine(xbmcUserdataFolder(), "Database", "Textures13.db")
    End Function

    ''' <summary>
    ''' Tells the user when the media center's textures database, which the start reads, is missing.
    ''' </summary>
    Private Sub verifyXBMCDatabase()
        If Not File.Exists(texturesDatabaseFile()) Then
            MsgBox("The media center's textures database was not found: " & texturesDatabaseFile() & ". Covers will not be shown.")
        End If
    End Sub

    ''' <summary>
    ''' Loads url and cachedurl of every cached texture, so getMovieInfo can find a movie's cover.
    ''' </summary>
    Private Sub getDtTextures()
        imgDtTextures.Rows.Clear()
        If File.Exists(texturesDatabaseFile()) Then
            Using texturesConnection As New SQLiteConnection("Data Source=" & texturesDatabaseFile() & ";")
                Dim texturesAdapter As New SQLiteDataAdapter("SELECT url, cachedurl FROM texture", texturesConnection)
                texturesAdapter.Fill(imgDtTextures)
            End Using
        End If
    End Sub

    Private Sub getAutocomplete_Genres()
        txtNewSet.AutoCompleteCustomSource.Clear()
        For Each row As DataRow In MysqlDtGenres.Rows
            txtNewSet.AutoCompleteCustomSource.Add(row("strGenre").ToString)
        Next
    End Sub

    ''' <summary>
    ''' Movies and TV shows share the genre table.
    ''' </summary>
    Private Sub getAutocomplete_Genres_TV()
        getAutocomplete_Genres()
    End Sub

    ''' <summary>
    ''' Rebuilds the tree's right-click menu with one item per row: Text the name, Tag the id.
    ''' </summary>
    Private Sub fillTreeMenu(ByVal table As DataTable, ByVal nameColumn As String, ByVal idColumn As String, ByVal mysqlHandler As EventHandler, ByVal sqliteHandler As EventHandler)
        cxTree.Items.Clear()
        For Each row As DataRow In table.Select("", nameColumn)
            Dim item As New ToolStripMenuItem(row(nameColumn).ToString)
            item.Tag = row(idColumn).ToString
            If My.Settings.Connection = "SQLite" Then
                AddHandler item.Click, sqliteHandler
            Else
                AddHandler item.Click, mysqlHandler
            End If
            cxTree.Items.Add(item)
        Next
    End Sub

    Private Sub getSetsToRightClick()
        fillTreeMenu(MysqlDtSets, "strSet", "idSet", AddressOf MenuClickhandlerSet, AddressOf MenuClickhandlerSet_SQLite)
    End Sub

    Private Sub getGenresToRightClick()
        fillTreeMenu(MysqlDtGenres, "strGenre", "idGenre", AddressOf MenuClickhandler, AddressOf MenuClickhandler_SQLite)
    End Sub

    Private Sub getGenresToRightClick_TV()
        fillTreeMenu(MysqlDtGenres, "strGenre", "idGenre", AddressOf MenuClickhandler_TV, AddressOf MenuClickhandler_SQLite_TV)
    End Sub

    ''' <summary>
    ''' Hands the selected movie's file (c22) to the system's default player. Mono's Process.Start
    ''' does not pass a data file on to the desktop's opener, so on Unix xdg-open is started.
    ''' </summary>
    Private Sub playFile()
        If ListView1.SelectedItems.Count = 0 Then
            MsgBox("Please select an item from the list")
            Exit Sub
        End If
        Dim idMovie As String = ListView1.SelectedItems(0).Tag
        For Each row As DataRow In MysqlDtMovies.Select("idMovie = " & CInt(idMovie))
            If Environment.OSVersion.Platform = PlatformID.Unix Then
                Process.Start("xdg-open", """" & row("c22").ToString & """")
            Else
                Process.Start(row("c22").ToString)
            End If
        Next
    End Sub

End Class
