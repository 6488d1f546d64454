Imports System.Reflection
Imports MySql.Data.MySqlClient
Imports System.Data.SQLite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the program's forms as a user does: sets the settings, opens the main window, clicks, and
''' closes every message box it shows, keeping its text in Messages; file dialogs are cancelled.
''' </summary>
Friend Module Driver

    Public ReadOnly Messages As New List(Of String)
    Private WithEvents closer As Timer

    Public ReadOnly Property Settings As MySQLDatabase_Final1.My.MySettings
        Get
            Return MySQLDatabase_Final1.My.MySettings.Default
        End Get
    End Property

    Public Function RepoFolder() As String
        Dim folder = AppDomain.CurrentDomain.BaseDirectory
        Do Until Directory.Exists(Path.Combine(folder, "stubs"))
            folder = Path.GetDirectoryName(folder.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return folder
    End Function

    Public ReadOnly Property MySqlDatabase As String
        Get
            Return If(Environment.GetEnvironmentVariable("TEST_DATABASE"), "MyVideos75")
        End Get
    End Property

    ''' <summary>Loads the stand-in MariaDB database anew from stubs/mysql.sql and stubs/data.sql.</summary>
    Public Sub ResetMySql()
        Dim p = Process.Start(New ProcessStartInfo("bash", "-c ""cd '" & Path.Combine(RepoFolder(), "stubs") & "' && cat mysql.sql data.sql | mysql -uxbmc -pxbmc " & MySqlDatabase & """") With {.UseShellExecute = False})
        p.WaitForExit()
        Assert.Equal(0, p.ExitCode)
    End Sub

    ''' <summary>Makes a new local SQLite file from stubs/sqlite.sql and stubs/data.sql and returns its path.</summary>
    Public Function NewSqliteFile() As String
        Dim file = Path.Combine(Path.GetTempPath(), "videos-" & Guid.NewGuid().ToString("N") & ".db")
        Using conn As New SQLiteConnection("Data Source=" & file & ";")
            conn.Open()
            Using cmd As New SQLiteCommand(StandInSqlite(), conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Return file
    End Function

    ''' <summary>The SQLite schema and sample data of the stand-in library.</summary>
    Public Function StandInSqlite() As String
        Return IO.File.ReadAllText(Path.Combine(RepoFolder(), "stubs", "sqlite.sql")) & IO.File.ReadAllText(Path.Combine(RepoFolder(), "stubs", "data.sql"))
    End Function

    ''' <summary>Sets the settings for one backend and opens the main window on fresh stand-in data.</summary>
    Public Function Open(ByVal connection As String, Optional ByVal connect As String = "NO") As MainWindow
        Settings.Reset()
        Settings.Connection = connection
        Settings.Connect = connect
        Settings.Database = MySqlDatabase
        If connection = "MySQL" Then ResetMySql() Else Settings.LocalDatabase = NewSqliteFile()
        Return Show(New MainWindow)
    End Function

    Public Function Show(Of T As Form)(ByVal form As T) As T
        Messages.Clear()
        StartCloser()
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>Opens the main window and connects through the Connect menu, as a user does.</summary>
    Public Function Connect(ByVal connection As String) As MainWindow
        Dim f = Open(connection)
        f.ConnectToolStripMenuItem.PerformClick()
        Application.DoEvents()
        Return f
    End Function

    Public Sub StartCloser()
        If closer Is Nothing Then
            closer = New Timer With {.Interval = 50}
        End If
        closer.Start()
    End Sub

    Private Sub closer_Tick(sender As Object, e As EventArgs) Handles closer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.Close()
            ElseIf f.GetType().Name = "DialogForm" Then
                f.Close()
            End If
        Next
    End Sub

    ''' <summary>Calls a private method of the form, as its own code does.</summary>
    Public Function CallPrivate(ByVal target As Object, ByVal name As String, ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(target, args)
    End Function

    Public Function PrivateField(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target)
    End Function

    ''' <summary>Reads rows straight from the backend the settings name, to check what a job wrote.</summary>
    Public Function Query(ByVal sql As String) As DataTable
        Dim table As New DataTable
        If Settings.Connection = "MySQL" Then
            Using conn As New MySqlConnection("Server=localhost;Database=" & MySqlDatabase & ";Uid=xbmc;Pwd=xbmc;Character Set=utf8")
                Call New MySqlDataAdapter(sql, conn).Fill(table)
            End Using
        Else
            Using conn As New SQLiteConnection("Data Source=" & Settings.LocalDatabase & ";")
                Call New SQLiteDataAdapter(sql, conn).Fill(table)
            End Using
        End If
        Return table
    End Function

    Public Function Scalar(ByVal sql As String) As String
        Dim t = Query(sql)
        Return If(t.Rows.Count = 0, Nothing, t.Rows(0)(0).ToString())
    End Function

    Public Function ListTexts(ByVal f As MainWindow) As List(Of String)
        Return f.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToList()
    End Function

    Public Function TreeTexts(ByVal f As MainWindow) As List(Of String)
        Return f.TreeView1.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToList()
    End Function

    ''' <summary>Selects the list items whose text starts with each title.</summary>
    Public Sub SelectTitles(ByVal f As MainWindow, ParamArray titles() As String)
        f.ListView1.SelectedItems.Clear()
        For Each i As ListViewItem In f.ListView1.Items
            If titles.Any(Function(t) i.Text.StartsWith(t)) Then i.Selected = True
        Next
        Application.DoEvents()
    End Sub

    Public Sub Close(ByVal f As Form)
        f.Close()
        f.Dispose()
        Application.DoEvents()
    End Sub

End Module
