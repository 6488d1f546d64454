' Part of a Windows Forms form that declares its controls, switches painting of a control on and
' off through the Win32 WM_SETREDRAW message, and loads MySQL tables into in-memory DataTables.
' ConnectToMySQL_Eden opens MysqlConn with values from My.Settings. It then creates one SELECT *
' adapter per table and fills the shared DataTables. Finally it updates the status label and fills
' the list and, for the SETS tree type, the tree view. refillDataTables rebuilds the adapters on
' the same connection and reloads every table, now including genre and genrelinkmovie. The
' connection, adapter and DataTable fields are state shared with the rest of the class.
Imports System.IO.Compression
Imports System.Security.Cryptography
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices

Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports System.Data.SQLite
Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' WithEvents lets methods of this class bind to these controls' events through Handles
    ''' clauses.
    ''' </summary>
    Friend WithEvents SettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button14 As System.Windows.Forms.Button
    Friend WithEvents Button15 As System.Windows.Forms.Button
    Friend WithEvents Button16 As System.Windows.Forms.Button
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Button18 As System.Windows.Forms.Button
    Friend WithEvents txtDestination As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Button19 As System.Windows.Forms.Button
    Friend WithEvents mySourceFile As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Button25 As System.Windows.Forms.Button
    Friend WithEvents Button23 As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog2 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Button27 As System.Windows.Forms.Button
    Friend WithEvents Button26 As System.Windows.Forms.Button
    Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton6 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton7 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cboLetter As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripButton8 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator

    ''' <summary>
    ''' Sending WM_SETREDRAW with a wParam of 1 turns the control's redraw flag back on. Painting
    ''' skipped while the flag was off is not replayed, so Redraw = True calls Refresh to invalidate
    ''' and repaint the control and its children at once. With False, stale pixels remain until
    ''' something else invalidates the control.
    ''' </summary>
    Public Sub ResumeDrawing(ByVal Target As Control, ByVal Redraw As Boolean)
        SendMessage(Target.Handle, WM_SETREDRAW, 1, 0)
        If Redraw Then
            Target.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' A wParam of 0 clears the redraw flag, so changes to the control are not painted until a
    ''' matching ResumeDrawing call. Without that call the control stays visually frozen. Reading
    ''' Target.Handle creates the window handle if it does not exist yet.
    ''' </summary>
    Public Sub SuspendDrawing(ByVal Target As Control)
        SendMessage(Target.Handle, WM_SETREDRAW, 0, 0)
    End Sub

    ''' <summary>
    ''' Same as ResumeDrawing(Target, True), so the control is always repainted.
    ''' </summary>
    Public Sub ResumeDrawing(ByVal Target As Control)
        ResumeDrawing(Target, True)
    End Sub

    ''' <summary>
    ''' Work happens only when the connection is Closed. Any other state falls to the Else branch
    ''' and only shows a message, so a second call neither rebuilds the adapters nor refills the
    ''' tables.
    ''' </summary>
    Private Sub ConnectToMySQL_Eden()

        If MysqlConn.State = ConnectionState.Closed Then
            Dim Server As String
            Dim Database As String
            Dim Password As String
            Dim Port As String
            Dim User As String

            ' Every value, the port included, is read as a string from application settings and
            ' inserted into the connection string unchanged.
            Server = My.Settings.Localhost
            Database = My.Settings.Database
            Port = My.Settings.Port
            User = My.Settings.User
            Password = My.Settings.Password

            Try
                ' Open throws MySqlException when the server cannot be reached or the login fails,
                ' which lands in the Catch below. Character Set=utf8 makes text travel as UTF-8.
                MysqlConn.ConnectionString = "Server = " & Server & "; Database = " & Database & "; Uid = " & User & "; Pwd = " & Password & "; Port = " & Port & "; Character Set=utf8 "
                MysqlConn.Open()

                'The following commands create the data adapters for each table
                MySqlDataAdapterMovie = New MySqlDataAdapter("SELECT * FROM movie", MysqlConn)
                MySqlDataAdapterSets = New MySqlDataAdapter("SELECT * FROM sets", MysqlConn)
                MySqlDataAdapterSetlinkmovie = New MySqlDataAdapter("SELECT * FROM setlinkmovie", MysqlConn)
                MySqlDataAdapterFiles = New MySqlDataAdapter("SELECT * FROM files", MysqlConn)
                MySqlDataAdapterPath = New MySqlDataAdapter("SELECT * FROM path", MysqlConn)
                MySqlDataAdapterBookmark = New MySqlDataAdapter("SELECT * FROM bookmark", MysqlConn)
                MySqlDataAdapterEpisode = New MySqlDataAdapter("SELECT * FROM episode", MysqlConn)
                MySqlDataAdapterActors = New MySqlDataAdapter("SELECT * FROM actors", MysqlConn)
                MySqlDataAdapterActorLinkMovie = New MySqlDataAdapter("SELECT * FROM actorlinkmovie", MysqlConn)
                ' The command builder is tied only to the movie adapter, so only that adapter can
                ' derive INSERT, UPDATE and DELETE commands from its SELECT when Update is called.
                MysqlCommandBuilder = New MySqlCommandBuilder(MySqlDataAdapterMovie)

                ' Fill appends here with no Clear first, unlike refillDataTables. The genre tables
                ' are not loaded on this path; refillDataTables is the first to fill them.
                MySqlDataAdapterMovie.Fill(MysqlDtMovies)
                MySqlDataAdapterSets.Fill(MysqlDtSets)
                MySqlDataAdapterSetlinkmovie.Fill(MysqlDtSetlinkmovie)
                MySqlDataAdapterFiles.Fill(MysqlDtFiles)
                MySqlDataAdapterPath.Fill(MysqlDtPath)
                MySqlDataAdapterBookmark.Fill(MysqlDtBookmark)
                MySqlDataAdapterEpisode.Fill(MysqlDtEpisode)
                MySqlDataAdapterActors.Fill(MysqlDtActors)
                MySqlDataAdapterActorLinkMovie.Fill(MysqlDtActorLinkMovie)

                ' The status label turns green only after every Fill above has succeeded.
                Label1.Text = "Status: Connected"
                Label1.BackColor = Color.LightGreen

                'The following command(s) reads the data into the list box! 
                fillListView_Frodo()
                ' The tree view and its autocomplete data are built only when TreeType equals
                ' "SETS", with autocomplete prepared before the tree is filled.
                If My.Settings.TreeType = "SETS" Then
                    getAutocomplete_Sets()
                    fillTreeView_Frodo_Sets()
                End If


                MsgBox("Connection to Database has been opened.")

            Catch myerror As MySqlException
                MsgBox(myerror.Message)
            End Try
        Else
            MsgBox("Connection to MySQL database is already open")
        End If
    End Sub


    ''' <summary>
    ''' Relies on MysqlConn as configured by ConnectToMySQL_Eden. Each call replaces all eleven
    ''' adapter fields with new instances rather than reusing the old ones.
    ''' </summary>
    Private Sub refillDataTables()

        'This method will get called after each tag is written to the database, 
        'in order to keep the datatables in sync with the mysql database!!!

        MySqlDataAdapterMovie = New MySqlDataAdapter("SELECT * FROM movie", MysqlConn)
        MySqlDataAdapterSets = New MySqlDataAdapter("SELECT * FROM sets", MysqlConn)
        MySqlDataAdapterSetlinkmovie = New MySqlDataAdapter("SELECT * FROM setlinkmovie", MysqlConn)
        MySqlDataAdapterFiles = New MySqlDataAdapter("SELECT * FROM files", MysqlConn)
        MySqlDataAdapterPath = New MySqlDataAdapter("SELECT * FROM path", MysqlConn)
        MySqlDataAdapterBookmark = New MySqlDataAdapter("SELECT * FROM bookmark", MysqlConn)
        MySqlDataAdapterEpisode = New MySqlDataAdapter("SELECT * FROM episode", MysqlConn)
        MySqlDataAdapterActors = New MySqlDataAdapter("SELECT * FROM actors", MysqlConn)
        MySqlDataAdapterActorLinkMovie = New MySqlDataAdapter("SELECT * FROM actorlinkmovie", MysqlConn)
        ' The genre adapters exist only from this method on; ConnectToMySQL_Eden never creates
        ' them.
        MySqlDataAdapterGenre = New MySqlDataAdapter("SELECT * FROM genre", MysqlConn)
        MySqlDataAdapterGenreLinkMovie = New MySqlDataAdapter("SELECT * FROM genrelinkmovie", MysqlConn)


        ' Each table is emptied before its Fill, since the tables have no primary key and Fill
        ' would append every row again.
        MysqlDtMovies.Clear()
        MysqlDtSets.Clear()
        MysqlDtSetlinkmovie.Clear()
        MysqlDtFiles.Clear()
        MysqlDtPath.Clear()
        MysqlDtBookmark.Clear()
        MysqlDtEpisode.Clear()
        MysqlDtActors.Clear()
        MysqlDtActorLinkMovie.Clear()
        MysqlDtGenres.Clear()
        MysqlDtGenreslinkmovie.Clear()
        ' All tables are cleared before any is refilled. If a Fill throws partway, the tables
        ' after it stay empty, and the exception is not caught here, so it reaches the caller.
        MySqlDataAdapterMovie.Fill(MysqlDtMovies)
        MySqlDataAdapterSets.Fill(MysqlDtSets)
        MySqlDataAdapterSetlinkmovie.Fill(MysqlDtSetlinkmovie)
        MySqlDataAdapterFiles.Fill(MysqlDtFiles)
        MySqlDataAdapterPath.Fill(MysqlDtPath)
        MySqlDataAdapterBookmark.Fill(MysqlDtBookmark)
        MySqlDataAdapterEpisode.Fill(MysqlDtEpisode)
        MySqlDataAdapterActors.Fill(MysqlDtActors)
        MySqlDataAdapterActorLinkMovie.Fill(MysqlDtActorLinkMovie)
        MySqlDataAdapterGenre.Fill(MysqlDtGenres)
        MySqlDataAdapterGenreLinkMovie.Fill(MysqlDtGenreslinkmovie)

    End Sub

End Class
