' Backs a settings form that shows the values in My.Settings, writes them back, and keeps a list
' of named database connection profiles. The profiles are stored in the single string
' My.Settings.Profiles, one record per "|" segment, with fields delimited by "@", "#", "$", "%"
' and "^". The Load handler parses that string into myArrayProfiles. Adding or deleting a profile
' changes that list, refills ComboBox3 from it and serializes it back into the setting. Choosing a
' name in ComboBox3 copies that profile's fields into the connection text boxes.
Imports System.IO
Public Class frmSettings
    ''' <summary>
    ''' Working list of profiles, one ListViewItem each, whose six subitems are name, host,
    ''' database, port, user and password in that order. The combo box contents and the saved string
    ''' are both rebuilt from this list.
    ''' </summary>
    Dim myArrayProfiles As New ArrayList
    ''' <summary>
    ''' Profile names in the same order as myArrayProfiles, used only to refill ComboBox3.
    ''' </summary>
    Dim profileNames As New ArrayList
    ''' <summary>
    ''' Raw record strings split from the setting, used only while the form loads.
    ''' </summary>
    Dim profileRecords As New ArrayList

    Private Sub Button14_Click(sender As Object, e As EventArgs) Handles Button14.Click
        chooseLocalDatabaseFile()
    End Sub
    Private Sub chooseLocalDatabaseFile()
        OpenFileDialog1.Title = "Please Select a File"
        OpenFileDialog1.InitialDirectory = "C:\"
        ' Clearing FileName keeps an earlier choice from being offered again.
        OpenFileDialog1.FileName = Nothing
        ' The dialog's return value is ignored, because an accepted file is handled in
        ' OpenFileDialog1_FileOk.
        OpenFileDialog1.ShowDialog()
    End Sub

    Private Sub OpenFileDialog1_FileOk(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        ' Opening and at once closing the stream confirms the chosen file can be opened before its
        ' path is stored.
        Dim myStream As Stream = OpenFileDialog1.OpenFile()
        myStream.Close()
        txtLocalDatabase.Text = OpenFileDialog1.FileName
        ' The path is saved here straight away, without waiting for btnSave.
        My.Settings.LocalDatabase = txtLocalDatabase.Text
        My.Settings.Save()
    End Sub

    Private Sub frmSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtLocalDatabase.Text = My.Settings.LocalDatabase
        txtLocalhost.Text = My.Settings.Localhost
        txtDatabase.Text = My.Settings.Database
        txtPort.Text = My.Settings.Port
        txtUser.Text = My.Settings.User
        txtPassword.Text = My.Settings.Password

        ' Only the exact string "YES" checks the box; any other value, empty included, unchecks
        ' it. If the state changes, chkConnect_CheckedChanged runs and writes the same value back.
        If My.Settings.Connect = "YES" Then
            chkConnect.Checked = True
        Else
            chkConnect.Checked = False
        End If

        If My.Settings.Connection = "MySQL" Then
            Panel1.Enabled = True
            ' Panel4 is set only in CheckBox1_CheckedChanged, which runs here only if this
            ' assignment changes the box's state.
            CheckBox1.Checked = True
        Else
            Panel1.Enabled = False
            CheckBox1.Checked = False
        End If
        splitProfiles()
    End Sub
    Private Sub splitProfiles()
        profileRecords.Clear()
        profileNames.Clear()
        ' The stored string starts and ends with "|", and the empty segments this produces are
        ' dropped by the length check below.
        Dim splitArray As String() = My.Settings.Profiles.Split("|"c)
        For Each s As String In splitArray
            If s.Length > 0 Then
                profileRecords.Add(s.Trim())
            End If
        Next

        ' The sort compares whole record strings, so at load the combo lists profiles by name.
        ' Profiles added later are appended at the end.
        profileRecords.Sort()
        Dim profileLine, profileName, host, database, port, user, password As String
        Dim lineLength, nameEnd, hostEnd, databaseEnd, portEnd, userEnd As Integer
        For Each item As Object In profileRecords
            profileLine = item.ToString
            lineLength = item.ToString.Length
            ' IndexOf finds the first occurrence of each marker, so no field before the password
            ' may contain a later marker, while the password may contain any of them. If a marker
            ' is missing, IndexOf gives -1 and Substring throws.
            nameEnd = item.ToString.IndexOf("@")
            hostEnd = item.ToString.IndexOf("#")
            databaseEnd = item.ToString.IndexOf("$")
            portEnd = item.ToString.IndexOf("%")
            userEnd = item.ToString.IndexOf("^")
            ' Example: "a@b#c$1%u^p" gives nameEnd=1, hostEnd=3, databaseEnd=5, portEnd=7, userEnd=9 and lineLength=11, which yields
            ' "a", "b", "c", "1", "u" and "p".
            profileName = profileLine.Substring(0, nameEnd)
            host = profileLine.Substring(nameEnd + 1, hostEnd - nameEnd - 1)
            database = profileLine.Substring(hostEnd + 1, databaseEnd - hostEnd - 1)
            port = profileLine.Substring(databaseEnd + 1, portEnd - databaseEnd - 1)
            user = profileLine.Substring(portEnd + 1, userEnd - portEnd - 1)
            ' The password runs from after "^" to the end of the record.
            password = profileLine.Substring(userEnd + 1, lineLength - userEnd - 1)

            myArrayProfiles.Add(New ListViewItem(New String() {profileName, host, database, port, user, password}))

        Next
        For i As Integer = 0 To myArrayProfiles.Count - 1
            Dim profile As Object = myArrayProfiles(i)
            Dim itemName As String = profile.SubItems(0).Text
            profileNames.Add(itemName)
        Next
        ComboBox3.Items.AddRange(profileNames.ToArray)
    End Sub
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        My.Settings.LocalDatabase = txtLocalDatabase.Text
        My.Settings.Localhost = txtLocalhost.Text
        My.Settings.Database = txtDatabase.Text
        My.Settings.Port = txtPort.Text
        My.Settings.User = txtUser.Text
        My.Settings.Password = txtPassword.Text
        ' This Save also persists Connect, Connection and Profiles, which the handlers and
        ' addNewProfile change without saving.
        My.Settings.ProfileName = ComboBox3.Text
        My.Settings.Save()
    End Sub

    Private Sub Button16_Click(sender As Object, e As EventArgs) Handles Button16.Click
        deleteProfile()
        MsgBox("Profile Deleted")
    End Sub
    Private Sub deleteProfile()
        Dim keptProfiles As New ArrayList
        Dim profileLines As New ArrayList
        Dim profileName, host, database As String
        Dim port, user, password As String
        ' This first pass clears the boxes and the stored connection only when the selected name's
        ' entry also has the host and database now shown in the boxes.
        For ite As Integer = 0 To myArrayProfiles.Count - 1
            Dim profile As Object = myArrayProfiles(ite)
            profileName = profile.SubItems(0).Text
            host = profile.SubItems(1).Text
            database = profile.SubItems(2).Text

            If ComboBox3.Text.ToUpper = profileName.ToUpper Then
                ' Both comparisons are case-insensitive, and And evaluates both sides.
                If host.ToUpper = txtLocalhost.Text.ToUpper And database.ToUpper = txtDatabase.Text.ToUpper Then
                    txtLocalhost.Text = Nothing
                    txtDatabase.Text = Nothing
                    txtPort.Text = Nothing
                    txtUser.Text = Nothing
                    txtPassword.Text = Nothing
                    My.Settings.Localhost = Nothing
                    My.Settings.Database = Nothing
                    My.Settings.Port = Nothing
                    My.Settings.User = Nothing
                    My.Settings.Password = Nothing
                    My.Settings.ProfileName = Nothing
                End If
            End If
        Next
        For m As Integer = 0 To myArrayProfiles.Count - 1
            Dim profile As Object = myArrayProfiles(m)
            profileName = profile.SubItems(0).Text

            host = profile.SubItems(1).Text

            database = profile.SubItems(2).Text
            port = profile.SubItems(3).Text

            user = profile.SubItems(4).Text
            password = profile.SubItems(5).Text

            ' Every entry whose name matches, ignoring case, is dropped, not only the entry
            ' matched in the first pass.
            If Not ComboBox3.Text.ToUpper = profileName.ToUpper Then
                keptProfiles.Add(New ListViewItem(New String() {profileName, host, database, port, user, password}))
            End If

        Next
        myArrayProfiles.Clear()
        profileNames.Clear()
        Dim keptItems As ICollection = keptProfiles.ToArray(GetType(ListViewItem))
        myArrayProfiles.AddRange(keptItems)
        For t As Integer = 0 To myArrayProfiles.Count - 1
            Dim profile As Object = myArrayProfiles(t)
            profileName = profile.SubItems(0).Text
            profileNames.Add(profileName)
        Next
        ' Both loops above read ComboBox3.Text, so they must run before ResetText empties it.
        ComboBox3.ResetText()
        ComboBox3.Items.Clear()
        ComboBox3.Items.AddRange(profileNames.ToArray)
        For i As Integer = 0 To myArrayProfiles.Count - 1
            Dim profile As Object = myArrayProfiles(i)
            profileName = profile.SubItems(0).Text
            host = profile.SubItems(1).Text
            database = profile.SubItems(2).Text
            port = profile.SubItems(3).Text
            user = profile.SubItems(4).Text
            password = profile.SubItems(5).Text
            profileLines.Add(profileName & "@" & host & "#" & database & "$" & port & "%" & user & "^" & password)
        Next
        Dim lineCount As Integer = 0
        Dim lineIndex As Integer = 0

        lineCount = profileLines.Count
        ' The array has lineCount+1 slots, and String.Join turns the untouched last slot into an
        ' empty string. For example, records "a@h#d$1%u^p" and "b@h#d$2%u^q" are saved as
        ' "|a@h#d$1%u^p|b@h#d$2%u^q|".
        Dim terminatedLines(lineCount) As String

        For lineIndex = 0 To lineCount - 1

            terminatedLines(lineIndex) = profileLines(lineIndex) & "|"
        Next lineIndex

        Dim joinedLines As String
        joinedLines = String.Join("", terminatedLines)

        My.Settings.Profiles = "|" & joinedLines
        My.Settings.Save()

    End Sub

    Private Sub Button15_Click(sender As Object, e As EventArgs) Handles Button15.Click
        Try

            ' In VB, comparing a String with Nothing is true for an empty string, so an empty box
            ' counts as missing. Or evaluates every test, and each missing field gets its own
            ' message below.
            If txtProfileName.Text = Nothing Or txtLocalhost.Text = Nothing Or txtDatabase.Text = Nothing Or txtPort.Text = Nothing Or txtUser.Text = Nothing Or txtPassword.Text = Nothing Then
                If txtProfileName.Text = Nothing Then
                    MsgBox("Please provide Profile Name")
                End If
                If txtLocalhost.Text = Nothing Then
                    MsgBox("Please provide Localhost information")
                End If
                If txtDatabase.Text = Nothing Then
                    MsgBox("Please provide Database Name")
                End If
                If txtPort.Text = Nothing Then
                    MsgBox("Please provide Port Number")
                End If
                If txtUser.Text = Nothing Then
                    MsgBox("Please provide Database User Name")
                End If
                If txtPassword.Text = Nothing Then
                    MsgBox("Please provide Database Password")
                End If
            Else
                addNewProfile()
                ' addNewProfile only assigns My.Settings.Profiles, so the new profile is persisted
                ' by this call.
                My.Settings.Save()
                MsgBox("Profile Saved")
            End If
            Return
        Catch ex As Exception
            ' Shows the message followed by the full exception text, including the stack trace.
            MsgBox(ex.Message & "  " & ex.ToString())
        End Try
    End Sub
    Private Sub selectProfile()
        Dim host, database, profileName, password, port, user As String
        For i As Integer = 0 To myArrayProfiles.Count - 1
            Dim profile As Object = myArrayProfiles(i)
            profileName = profile.SubItems(0).Text
            host = profile.SubItems(1).Text
            database = profile.SubItems(2).Text
            port = profile.SubItems(3).Text
            user = profile.SubItems(4).Text
            password = profile.SubItems(5).Text

            ' The match ignores case, and if several entries share a name the last one fills the
            ' boxes. The profile's name itself is not copied into txtProfileName.
            If ComboBox3.Text.ToUpper = profileName.ToUpper Then
                txtLocalhost.Text = host
                txtDatabase.Text = database
                txtPort.Text = port
                txtUser.Text = user
                txtPassword.Text = password
            End If
        Next

    End Sub
    Private Sub addNewProfile()
        profileNames.Clear()
        Dim lineIndex, lineCount As Integer, profileLines As New ArrayList
        Dim newName As String = txtProfileName.Text, newHost As String = txtLocalhost.Text, newDatabase As String = txtDatabase.Text, newPort As String = txtPort.Text, newUser As String = txtUser.Text, newPassword As String = txtPassword.Text
        ' A name already in the list is added again as a separate entry, appended at the end.
        myArrayProfiles.Add(New ListViewItem(New String() {newName, newHost, newDatabase, newPort, newUser, newPassword}))
        For i As Integer = 0 To myArrayProfiles.Count - 1
            Dim profile As Object = myArrayProfiles(i)
            Dim profileName As String = profile.SubItems(0).Text
            profileNames.Add(profileName)
        Next
        ComboBox3.ResetText()
        ComboBox3.Items.Clear()
        ComboBox3.Items.AddRange(profileNames.ToArray)
        For i As Integer = 0 To myArrayProfiles.Count - 1
            Dim profile As Object = myArrayProfiles(i)
            Dim profileName, host, database, port, user, password As String
            profileName = profile.SubItems(0).Text
            host = profile.SubItems(1).Text
            database = profile.SubItems(2).Text
            port = profile.SubItems(3).Text
            user = profile.SubItems(4).Text
            password = profile.SubItems(5).Text
            ' Serializes each profile with the same delimiters that splitProfiles expects.
            profileLines.Add(profileName & "@" & host & "#" & database & "$" & port & "%" & user & "^" & password)
        Next
        lineCount = 0
        lineIndex = 0
        lineCount = profileLines.Count
        ' Same layout as in deleteProfile: there are lineCount+1 slots, and the unused last one joins
        ' as empty.
        Dim terminatedLines(lineCount) As String
        While Not lineIndex > lineCount - 1
            terminatedLines(lineIndex) = profileLines.Item(lineIndex) & "|"
            lineIndex = lineIndex + 1
        End While
        Dim joinedLines As String
        joinedLines = String.Join("", terminatedLines)
        My.Settings.Profiles = "|" & joinedLines
        ' Clears the name box after saving, so the next profile must be given a new name.
        txtProfileName.Text = Nothing
    End Sub
    Private Sub chkConnect_CheckedChanged(sender As Object, e As EventArgs) Handles chkConnect.CheckedChanged
        If chkConnect.Checked Then
            My.Settings.Connect = "YES"
        Else
            My.Settings.Connect = "NO"
        End If
    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        ' Unchecked selects SQLite and checked selects MySQL, and Panel1 and Panel4 are always
        ' enabled opposite to each other.
        If CheckBox1.Checked = False Then
            Panel1.Enabled = False
            Panel4.Enabled = True
            My.Settings.Connection = "SQLite"
        Else
            Panel1.Enabled = True
            My.Settings.Connection = "MySQL"
            Panel4.Enabled = False
        End If
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub ComboBox3_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox3.SelectedIndexChanged
        ' Fires only when an item is chosen from the list; typing a name does not fill the boxes.
        selectProfile()
    End Sub
End Class
