Imports System.IO
Public Class frmSettings
    Dim myArrayProfiles As New ArrayList
    Dim myArry As New ArrayList
    Dim myArray As New ArrayList

    Private Sub Button14_Click(sender As Object, e As EventArgs) Handles Button14.Click
        getFolder()
    End Sub
    Private Sub getFolder()
        OpenFileDialog1.Title = "Please Select a File"
        OpenFileDialog1.InitialDirectory = "C:\"
        OpenFileDialog1.FileName = Nothing
        OpenFileDialog1.ShowDialog()
    End Sub

    Private Sub OpenFileDialog1_FileOk(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        Dim myStream As Stream = OpenFileDialog1.OpenFile()
        myStream.Close()
        txtLocalDatabase.Text = OpenFileDialog1.FileName.ToString()
        ' The local path is saved immediately, without waiting for btnSave.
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

        ' Any value other than exactly "YES" leaves automatic connection off.
        If My.Settings.Connect = "YES" Then
            chkConnect.Checked = True
        Else
            chkConnect.Checked = False
        End If

        ' Any value other than "MySQL" selects the local database panel. Changing Checked fires
        ' CheckBox1_CheckedChanged only when the value actually changes.
        If My.Settings.Connection = "MySQL" Then
            Panel1.Enabled = True
            CheckBox1.Checked = True
        Else
            Panel1.Enabled = False
            CheckBox1.Checked = False
        End If
        splitProfiles()
    End Sub
    Private Sub splitProfiles()
        myArray.Clear()
        myArry.Clear()
        ' Each record has the form name@host#database$port%user^password, and records are
        ' separated by "|". Empty pieces from the leading and trailing "|" are skipped by the
        ' length check.
        Dim sp2 As String() = My.Settings.Profiles.Split("|"c)
        For Each s As String In sp2
            If s.Length > 0 Then
                myArray.Add(s.Trim())
            End If
        Next

        ' The name leads each record, so sorting the raw strings orders the profiles by name.
        myArray.Sort()
        Dim aa, hh, ii, jj, kk, ll, jjj As String
        Dim bb, cc, dd, ee, ff, gg As Integer
        For Each item As Object In myArray
            aa = item.ToString
            bb = item.ToString.Length
            ' Only the first occurrence of each marker counts, so the name, host, database, port
            ' and user must not contain @ # $ % ^. A missing marker gives -1, and Substring then
            ' throws.
            cc = item.ToString.IndexOf("@")
            dd = item.ToString.IndexOf("#")
            ee = item.ToString.IndexOf("$")
            ff = item.ToString.IndexOf("%")
            gg = item.ToString.IndexOf("^")
            ' Example: "a@b#c$1%u^p" gives cc=1, dd=3, ee=5, ff=7, gg=9 and bb=11, which yields
            ' "a", "b", "c", "1", "u" and "p".
            hh = aa.Substring(0, cc)
            ii = aa.Substring(cc + 1, dd - cc - 1)
            jj = aa.Substring(dd + 1, ee - dd - 1)
            kk = aa.Substring(ee + 1, ff - ee - 1)
            ll = aa.Substring(ff + 1, gg - ff - 1)
            jjj = aa.Substring(gg + 1, bb - gg - 1)

            Dim lst As New ListViewItem
            ' SubItems 0 to 5 hold name, host, database, port, user and password. Every other
            ' method reads them by these indexes.
            myArrayProfiles.Add(New ListViewItem(New String() {hh, ii, jj, kk, ll, jjj}))

        Next
        For dt As Integer = 0 To myArrayProfiles.Count - 1
            Dim itm As Object = myArrayProfiles(dt)
            Dim bbh As String = itm.SubItems(0).Text
            myArry.Add(bbh)
        Next
        ' The combo box is not cleared first, so this relies on being called once, from Load.
        ComboBox3.Items.AddRange(myArry.ToArray)
    End Sub
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        My.Settings.LocalDatabase = txtLocalDatabase.Text
        My.Settings.Localhost = txtLocalhost.Text
        My.Settings.Database = txtDatabase.Text
        My.Settings.Port = txtPort.Text
        My.Settings.User = txtUser.Text
        My.Settings.Password = txtPassword.Text
        ' The profile name is taken from the combo text, which may be typed rather than selected.
        My.Settings.ProfileName = ComboBox3.Text
        Dim h As String = My.Settings.Localhost
        Dim i As String = My.Settings.Database
        Dim j As String = My.Settings.Port
        Dim k As String = My.Settings.User
        Dim l As String = My.Settings.Password
        My.Settings.Save()
    End Sub

    Private Sub Button16_Click(sender As Object, e As EventArgs) Handles Button16.Click
        deleteProfile()
        MsgBox("Profile Deleted")
    End Sub
    Private Sub deleteProfile()
        Dim newArray As New ArrayList
        Dim myList As New ArrayList
        Dim oldArrayElement1, oldArrayElement2, oldArrayElement3, newArrayElement, myElement As String, myElement4 As String, dt1 As String
        Dim myInt1, myInt2, myInt3 As String
        For ite As Integer = 0 To myArrayProfiles.Count - 1
            Dim itt As Object = myArrayProfiles(ite)
            oldArrayElement1 = itt.SubItems(0).Text
            Dim itt4 As Object = myArrayProfiles(ite)
            myElement4 = itt4.SubItems(1).Text
            Dim itt2 As Object = myArrayProfiles(ite)
            oldArrayElement2 = itt2.SubItems(2).Text

            If ComboBox3.Text.ToUpper = oldArrayElement1.ToUpper Then
                ' Fields and settings are cleared only when the deleted profile's host and
                ' database match the boxes, compared case-insensitively.
                If myElement4.ToUpper = txtLocalhost.Text.ToUpper And oldArrayElement2.ToUpper = txtDatabase.Text.ToUpper Then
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
            Dim mm As Object = myArrayProfiles(m)
            myElement = mm.SubItems(0).Text

            Dim mm00 As Object = myArrayProfiles(m)
            oldArrayElement1 = mm00.SubItems(1).Text

            Dim mm01 As Object = myArrayProfiles(m)
            oldArrayElement2 = mm01.SubItems(2).Text
            Dim mm02 As Object = myArrayProfiles(m)
            myInt1 = mm02.SubItems(3).Text

            Dim mm03 As Object = myArrayProfiles(m)
            myInt2 = mm03.SubItems(4).Text
            Dim mm04 As Object = myArrayProfiles(m)
            myInt3 = mm04.SubItems(5).Text

            ' Every profile whose name matches case-insensitively is dropped, including
            ' duplicates.
            If Not ComboBox3.Text.ToUpper = myElement.ToUpper Then
                Dim newItem As New ListViewItem
                newArray.Add(New ListViewItem(New String() {myElement, oldArrayElement1, oldArrayElement2, myInt1, myInt2, myInt3}))
            End If

        Next
        myArrayProfiles.Clear()
        myArry.Clear()
        Dim arr As ICollection = newArray.ToArray(GetType(ListViewItem))
        myArrayProfiles.AddRange(arr)
        For t As Integer = 0 To myArrayProfiles.Count - 1
            Dim yy As Object = myArrayProfiles(t)
            dt1 = yy.SubItems(0).Text
            myArry.Add(dt1)
        Next
        ' ResetText runs before Items.Clear, so the combo text no longer names the deleted
        ' profile.
        ComboBox3.ResetText()
        ComboBox3.Items.Clear()
        ComboBox3.Items.AddRange(myArry.ToArray)
        For i As Integer = 0 To myArrayProfiles.Count - 1
            Dim ii As Object = myArrayProfiles(i)
            myElement = ii.SubItems(0).Text
            Dim ii00 As Object = myArrayProfiles(i)
            oldArrayElement1 = ii00.SubItems(1).Text
            Dim ii01 As Object = myArrayProfiles(i)
            oldArrayElement2 = ii01.SubItems(2).Text
            Dim ii02 As Object = myArrayProfiles(i)
            myInt1 = ii02.SubItems(3).Text
            Dim ii03 As Object = myArrayProfiles(i)
            myInt2 = ii03.SubItems(4).Text
            Dim ii04 As Object = myArrayProfiles(i)
            myInt3 = ii04.SubItems(5).Text
            myList.Add(myElement & "@" & oldArrayElement1 & "#" & oldArrayElement2 & "$" & myInt1 & "%" & myInt2 & "^" & myInt3)
        Next
        Dim uBound As Integer = 0
        Dim iCount As Integer = 0

        uBound = myList.Count
        ' A VB array declared with bound n has n+1 slots, so the last slot stays Nothing.
        ' String.Join treats it as empty, so two profiles give "|p1|p2|".
        Dim myArray2(uBound) As String

        For iCount = 0 To uBound - 1

            myArray2(iCount) = myList(iCount) & "|"
        Next iCount

        Dim result2 As String
        result2 = String.Join("", myArray2)

        My.Settings.Profiles = "|" & result2
        My.Settings.Save()

    End Sub

    Private Sub Button15_Click(sender As Object, e As EventArgs) Handles Button15.Click
        Try

            ' In VB, comparing a string with Nothing using = also matches "". Or evaluates every
            ' test, and one message box is shown per empty field.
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
                My.Settings.Save()
                MsgBox("Profile Saved")
            End If
            Return
        Catch ex As Exception
            MsgBox(ex.Message & "  " & ex.ToString())
        End Try
    End Sub
    Private Sub selectProfile()
        Dim ab, ac, ad, ae, af, ag As String
        For ic As Integer = 0 To myArrayProfiles.Count - 1
            Dim icc As Object = myArrayProfiles(ic)
            ad = icc.SubItems(0).Text
            Dim iccc As Object = myArrayProfiles(ic)
            ab = iccc.SubItems(1).Text
            Dim icccc As Object = myArrayProfiles(ic)
            ac = icccc.SubItems(2).Text
            Dim ic0000 As Object = myArrayProfiles(ic)
            af = ic0000.SubItems(3).Text
            Dim ic00000 As Object = myArrayProfiles(ic)
            ag = ic00000.SubItems(4).Text
            Dim ic000000 As Object = myArrayProfiles(ic)
            ae = ic000000.SubItems(5).Text

            ' If several profiles share a name, the last match fills the boxes.
            If ComboBox3.Text.ToUpper = ad.ToUpper Then
                txtLocalhost.Text = ab
                txtDatabase.Text = ac
                txtPort.Text = af
                txtUser.Text = ag
                txtPassword.Text = ae
            End If
        Next

    End Sub
    Private Sub addNewProfile()
        myArry.Clear()
        Dim mycount, newInt, myInt1, myInt2 As Integer, myList As New ArrayList
        Dim yy As String = txtProfileName.Text, oldArrayElement1 As String = txtLocalhost.Text, oldArrayElement2 As String = txtDatabase.Text, oldArrayElement3 As String = txtPort.Text, oldArrayElement4 As String = txtUser.Text, oldArrayElement5 As String = txtPassword.Text
        Dim newArray As New ArrayList
        Dim newItem As New ListViewItem
        ' The new profile is appended without a duplicate check and without sorting. The sorted
        ' order returns only on the next load.
        myArrayProfiles.Add(New ListViewItem(New String() {yy, oldArrayElement1, oldArrayElement2, oldArrayElement3, oldArrayElement4, oldArrayElement5}))
        For dt As Integer = 0 To myArrayProfiles.Count - 1
            Dim itm As Object = myArrayProfiles(dt)
            Dim bbh As String = itm.SubItems(0).Text
            myArry.Add(bbh)
        Next
        ComboBox3.ResetText()
        ComboBox3.Items.Clear()
        ComboBox3.Items.AddRange(myArry.ToArray)
        For ee As Integer = 0 To myArrayProfiles.Count - 1
            Dim ww As Object = myArrayProfiles(ee)
            Dim a, b, c, d, e, f As String
            a = ww.SubItems(0).Text
            Dim w0 As Object = myArrayProfiles(ee)
            b = w0.SubItems(1).Text
            Dim w1 As Object = myArrayProfiles(ee)
            c = w1.SubItems(2).Text
            Dim w2 As Object = myArrayProfiles(ee)
            d = w2.SubItems(3).Text
            Dim w3 As Object = myArrayProfiles(ee)
            e = w3.SubItems(4).Text
            Dim w4 As Object = myArrayProfiles(ee)
            f = w4.SubItems(5).Text
            myList.Add(a & "@" & b & "#" & c & "$" & d & "%" & e & "^" & f)
        Next
        newInt = 0
        mycount = 0
        newInt = myList.Count
        ' Same layout as in deleteProfile: there are newInt+1 slots, and the unused last one joins
        ' as empty.
        Dim myArray(newInt) As String
        While Not mycount > newInt - 1
            myArray(mycount) = myList.Item(mycount) & "|"
            mycount = mycount + 1
        End While
        Dim result As String
        result = String.Join("", myArray)
        My.Settings.Profiles = "|" & result
        ' The name box is cleared so the next save needs a fresh name.
        txtProfileName.Text = Nothing
    End Sub
    Private Sub chkConnect_CheckedChanged(sender As Object, e As EventArgs) Handles chkConnect.CheckedChanged
        If chkConnect.Checked Then
            ' Stored as the strings "YES" and "NO", because Load compares against "YES". Values
            ' are persisted only when Save runs.
            My.Settings.Connect = "YES"
        Else
            My.Settings.Connect = "NO"
        End If
    End Sub

    ''' <summary>
    ''' Exactly one of the two panels is enabled at a time, and Connection always records the active
    ''' choice.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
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
        selectProfile()
    End Sub
End Class
