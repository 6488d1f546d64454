Imports MySQLDatabase_Final1

Public Class SettingsTests

    <Theory>
    <InlineData("MySQL")>
    <InlineData("SQLite")>
    Public Sub J35_SavedSettingsLoadAndConnect(ByVal backend As String)
        Dim f = Open(backend)
        Dim file = Settings.LocalDatabase
        Settings.Database = "nothere"
        ' The stored connection is set to the other backend, so the later check shows that btnSave
        ' wrote the CheckBox1 choice.
        Settings.Connection = If(backend = "MySQL", "SQLite", "MySQL")
        Dim s = OpenSettings(f)
        Assert.Equal("nothere", s.txtDatabase.Text)
        Assert.Equal(file, s.txtLocalDatabase.Text)
        s.txtDatabase.Text = MySqlDatabase
        s.CheckBox1.Checked = (backend = "MySQL")
        s.chkConnect.Checked = True
        s.btnSave.PerformClick()
        s.btnClose.PerformClick()
        ' Reload reads the persisted values again, so the assertions see what btnSave stored
        ' rather than values held only in memory.
        Settings.Reload()
        Assert.Equal(backend, Settings.Connection)
        Assert.Equal(MySqlDatabase, OpenSettings(f).txtDatabase.Text)
        f.ConnectToolStripMenuItem.PerformClick()
        Assert.Equal("Status: Connected", f.Label1.Text)
        ' A new window starts out connected because chkConnect was saved as checked.
        Dim f2 = Show(New MainWindow)
        Assert.Equal("Status: Connected", f2.Label1.Text)
        Close(f2)
        Close(f)
    End Sub

    <Fact>
    Public Sub J36_ChooseLocalDatabaseFile()
        Dim f = Open("SQLite")
        Dim s = OpenSettings(f)
        Dim old = s.txtLocalDatabase.Text
        ' The button alone leaves the path unchanged; the choice only takes effect in the FileOk
        ' handler, which is called directly below.
        s.Button14.PerformClick()
        Assert.Equal(old, s.txtLocalDatabase.Text)
        Dim file = NewSqliteFile()
        s.OpenFileDialog1.FileName = file
        CallPrivate(s, "OpenFileDialog1_FileOk", s.OpenFileDialog1, New ComponentModel.CancelEventArgs)
        ' Succeeds only if the file exists and nothing else holds it open for writing.
        Using New FileStream(file, FileMode.Open, FileAccess.ReadWrite)
        End Using
        Assert.Equal(file, s.txtLocalDatabase.Text)
        Settings.Reload()
        Assert.Equal(file, Settings.LocalDatabase)
        s.btnClose.PerformClick()
        Close(f)
    End Sub

    <Fact>
    Public Sub J35_J36_SwitchFromMySqlToLocalFileAndConnect()
        Dim f = Connect("MySQL")
        f.DisconnectToolStripMenuItem.PerformClick()
        Dim s = OpenSettings(f)
        s.CheckBox1.Checked = False
        s.OpenFileDialog1.FileName = NewSqliteFile()
        CallPrivate(s, "OpenFileDialog1_FileOk", s.OpenFileDialog1, New ComponentModel.CancelEventArgs)
        s.btnSave.PerformClick()
        s.btnClose.PerformClick()
        f.ConnectToolStripMenuItem.PerformClick()
        Assert.Equal("SQLite", Settings.Connection)
        Assert.Contains("Copper Sky (2019)", ListTexts(f))
        Assert.NotEmpty(f.TreeView1.Nodes)
        Close(f)
    End Sub

    <Fact>
    Public Sub J37_AddSelectDeleteProfiles()
        Dim f = Open("MySQL")
        Dim s = OpenSettings(f)
        s.txtProfileName.Text = "b"
        ' Saves a profile from the current fields; the port change below is stored with profile
        ' "a" only.
        s.Button15.PerformClick()
        s.txtProfileName.Text = "a"
        s.txtPort.Text = "3307"
        s.Button15.PerformClick()
        Assert.Equal(New String() {"Profile Saved", "Profile Saved"}, Messages.ToArray())
        s.btnClose.PerformClick()
        Dim f2 = Show(New MainWindow)
        Assert.Empty(Messages)
        ' The new window reads back both names sorted, "a" before "b", although "b" was saved
        ' first.
        Assert.Equal(New Object() {"a", "b"}, CType(PrivateField(f2, "profileNames"), ArrayList).ToArray())
        Close(f2)
        s = OpenSettings(f)
        Assert.Equal(New Object() {"a", "b"}, s.ComboBox3.Items.Cast(Of Object).ToArray())
        s.ComboBox3.SelectedIndex = 0
        ' Selecting "a" fills in the port that was saved with it.
        Assert.Equal("3307", s.txtPort.Text)
        s.Button16.PerformClick()
        Assert.Contains("Profile Deleted", Messages)
        Assert.Equal(New Object() {"b"}, s.ComboBox3.Items.Cast(Of Object).ToArray())
        Settings.Reload()
        ' "a" is gone from the persisted string, leaving "b" with port 3306.
        Assert.Equal("|b@localhost#" & MySqlDatabase & "$3306%xbmc^xbmc|", Settings.Profiles)
        s.btnClose.PerformClick()
        Close(f)
    End Sub

    <Fact>
    Public Sub J37_EmptyFieldsAreNamed()
        Dim f = Open("MySQL")
        Dim s = OpenSettings(f)
        s.txtPassword.Text = ""
        s.Button15.PerformClick()
        ' Both missing fields are named, in this order, and no profile is stored.
        Assert.Equal(New String() {"Please provide Profile Name", "Please provide Database Password"}, Messages.ToArray())
        Assert.Equal("", Settings.Profiles)
        s.btnClose.PerformClick()
        Close(f)
    End Sub

    <Fact>
    Public Sub J37_MainWindowAddsAndDeletesTheCurrentProfile()
        Dim f = Open("MySQL")
        Settings.ProfileName = "b"
        ' addNewProfile takes its values from Settings, so ProfileName and Port are set before
        ' each call.
        CallPrivate(f, "addNewProfile")
        Settings.ProfileName = "a"
        Settings.Port = "3307"
        CallPrivate(f, "addNewProfile")
        Assert.Equal("|b@localhost#" & MySqlDatabase & "$3306%xbmc^xbmc|a@localhost#" & MySqlDatabase & "$3307%xbmc^xbmc|", Settings.Profiles)
        ' Removes the profile named by the current Settings.ProfileName, here "a".
        CallPrivate(f, "deleteProfile")
        Assert.Equal("|b@localhost#" & MySqlDatabase & "$3306%xbmc^xbmc|", Settings.Profiles)
        Close(f)
    End Sub

    <Fact>
    Public Sub J38_AboutOpensAndCloses()
        Dim f = Open("MySQL")
        f.AboutToolStripMenuItem1.PerformClick()
        ' DoEvents lets the shown form appear in Application.OpenForms.
        Application.DoEvents()
        Dim a = Application.OpenForms.OfType(Of frmAbout).Single()
        Assert.StartsWith("Version ", a.Label2.Text)
        a.btnOK.PerformClick()
        Assert.Empty(Application.OpenForms.OfType(Of frmAbout))
        Close(f)
    End Sub

    Private Function OpenSettings(ByVal f As MainWindow) As frmSettings
        f.SettingsToolStripMenuItem.PerformClick()
        Application.DoEvents()
        ' DoEvents makes the form shown by the menu click visible in OpenForms; Last picks the
        ' newest one when more than one is open.
        Return Application.OpenForms.OfType(Of frmSettings).Last()
    End Function

End Class
