' Handles the form's maintenance buttons and menu items, and keeps the saved connection profiles.
' The button handlers run fixed SQL over MysqlConn, which must already be open, or join rows of
' MysqlDtFiles to MysqlDtPath by idPath. splitProfiles turns the delimited My.Settings.Profiles
' string into ListViewItems and names. addNewProfile appends the current connection settings and
' writes every profile back in the same delimited form. The three ArrayList fields are shared by
' these routines and are never created here, so they must exist before either profile routine
' runs.
Imports MySql.Data.MySqlClient
Imports System.IO
Imports System.IO.Path

Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Holds one ListViewItem per profile, with six subitems. splitProfiles and addNewProfile both
    ''' append to it, but neither clears it, so entries pile up across calls.
    ''' </summary>
    Private myArrayProfiles As ArrayList
    ''' <summary>
    ''' Holds the raw, trimmed profile records taken from the settings string, sorted before they
    ''' are parsed.
    ''' </summary>
    Private profileRecords As ArrayList
    ''' <summary>
    ''' Holds the profile names only, rebuilt from myArrayProfiles by each profile routine.
    ''' </summary>
    Private profileNames As ArrayList

    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog

    ''' <summary>
    ''' Builds a list of files rows that have a play count. A second pass then fills each row's last
    ''' slot with the folder path whose idPath matches.
    ''' </summary>
    Private Sub Button10_Click(sender As Object, e As EventArgs) Handles Button10.Click
        Dim myLinkList As New ArrayList

        If MysqlDtFiles.Rows.Count <> 0 Then
            For FilesRowCounter As Integer = 0 To MysqlDtFiles.Rows.Count - 1
                Dim idFile As String = MysqlDtFiles.Rows(FilesRowCounter).Item("idFile").ToString
                Dim idPath As String = MysqlDtFiles.Rows(FilesRowCounter).Item("idPath").ToString
                Dim strFilename As String = MysqlDtFiles.Rows(FilesRowCounter).Item("strFilename").ToString
                Dim playCount As String = MysqlDtFiles.Rows(FilesRowCounter).Item("playCount").ToString
                Dim lastPlayed As String = MysqlDtFiles.Rows(FilesRowCounter).Item("lastPlayed").ToString
                ' VB compares a String with Nothing as if it were "". DBNull.ToString also gives
                ' "", so rows with no play count are skipped.
                If playCount <> Nothing Then
                    ' Slot 5 starts as Nothing and is filled from the path table in the next loop.
                    myLinkList.Add(New ListViewItem(New String() {idFile, idPath, strFilename, playCount, lastPlayed, Nothing}))

                End If

            Next

        End If
        For arraycounter As Integer = 0 To myLinkList.Count - 1

            ' ArrayList returns Object, so SubItems is resolved through late binding at run time.
            Dim idPathStr As String = myLinkList(arraycounter).SubItems(1).Text

            If MysqlDtPath.Rows.Count <> 0 Then
                ' Every kept file is compared with every path row. If several path rows share an
                ' idPath, the last one read wins. For example, a file with idPath "3" gets the
                ' strPath of the path row whose idPath is "3".
                For pathCounter As Integer = 0 To MysqlDtPath.Rows.Count - 1
                    Dim idPath As String = MysqlDtPath.Rows(pathCounter).Item("idPath").ToString
                    Dim strPath As String = MysqlDtPath.Rows(pathCounter).Item("strPath").ToString

                    If idPathStr = idPath Then

                        myLinkList(arraycounter).SubItems(5).Text = strPath


                    End If
                Next
            End If
        Next



    End Sub

    ''' <summary>
    ''' Writes fixed values into the bookmark rows whose idFile is 879. Each value is passed as a
    ''' string through "?name" parameters. The message appears only if ExecuteNonQuery returns
    ''' without throwing.
    ''' </summary>
    Private Sub Button11_Click(sender As Object, e As EventArgs) Handles Button11.Click

        Dim updateBookmarkCmd As New MySqlCommand("UPDATE bookmark SET timeInSeconds =?timeInSeconds ,totalTimeInSeconds = ?totalTimeInSeconds,player = ?player,type = ?type WHERE idFile = ?idFile", MysqlConn)
        updateBookmarkCmd.Parameters.AddWithValue("?idFile", "879")
        updateBookmarkCmd.Parameters.AddWithValue("?timeInSeconds", "10")
        updateBookmarkCmd.Parameters.AddWithValue("?totalTimeInSeconds", "10")
        updateBookmarkCmd.Parameters.AddWithValue("?player", "AA10")
        updateBookmarkCmd.Parameters.AddWithValue("?type", "10")
        updateBookmarkCmd.ExecuteNonQuery()

        MsgBox("done")

    End Sub
    Private Sub Button12_Click(sender As Object, e As EventArgs) Handles Button12.Click

        ' Each call hands CreateMySqlCommand a DELETE with no WHERE clause, so every row of each
        ' listed table is targeted, one table after another.
        CreateMySqlCommand("DELETE FROM actorlinkepisode", MysqlConn)
        CreateMySqlCommand("DELETE FROM actorlinkmovie", MysqlConn)
        CreateMySqlCommand("DELETE FROM actorlinktvshow", MysqlConn)
        CreateMySqlCommand("DELETE FROM actors", MysqlConn)
        CreateMySqlCommand("DELETE FROM artistlinkmusicvideo", MysqlConn)
        CreateMySqlCommand("DELETE FROM bookmark", MysqlConn)
        CreateMySqlCommand("DELETE FROM country", MysqlConn)
        CreateMySqlCommand("DELETE FROM countrylinkmovie", MysqlConn)
        CreateMySqlCommand("DELETE FROM directorlinkepisode", MysqlConn)
        CreateMySqlCommand("DELETE FROM directorlinkmusicvideo", MysqlConn)
        CreateMySqlCommand("DELETE FROM directorlinktvshow", MysqlConn)
        CreateMySqlCommand("DELETE FROM episode", MysqlConn)
        CreateMySqlCommand("DELETE FROM files", MysqlConn)
        CreateMySqlCommand("DELETE FROM genre", MysqlConn)
        CreateMySqlCommand("DELETE FROM genrelinkmovie", MysqlConn)
        CreateMySqlCommand("DELETE FROM genrelinkmusicvideo", MysqlConn)
        CreateMySqlCommand("DELETE FROM genrelinktvshow", MysqlConn)
        CreateMySqlCommand("DELETE FROM movie", MysqlConn)
        CreateMySqlCommand("DELETE FROM movielinktvshow", MysqlConn)
        CreateMySqlCommand("DELETE FROM musicvideo", MysqlConn)
        CreateMySqlCommand("DELETE FROM path", MysqlConn)
        CreateMySqlCommand("DELETE FROM setlinkmovie", MysqlConn)
        CreateMySqlCommand("DELETE FROM sets", MysqlConn)
        CreateMySqlCommand("DELETE FROM settings", MysqlConn)
        CreateMySqlCommand("DELETE FROM stacktimes", MysqlConn)
        CreateMySqlCommand("DELETE FROM streamdetails", MysqlConn)
        CreateMySqlCommand("DELETE FROM studio", MysqlConn)
        CreateMySqlCommand("DELETE FROM studiolinkmovie", MysqlConn)
        CreateMySqlCommand("DELETE FROM studiolinkmusicvideo", MysqlConn)
        CreateMySqlCommand("DELETE FROM studiolinktvshow", MysqlConn)
        CreateMySqlCommand("DELETE FROM tvshow", MysqlConn)
        CreateMySqlCommand("DELETE FROM tvshowlinkepisode", MysqlConn)
        CreateMySqlCommand("DELETE FROM tvshowlinkpath", MysqlConn)
        CreateMySqlCommand("DELETE FROM writerlinkepisode", MysqlConn)
        CreateMySqlCommand("DELETE FROM directorlinkmovie", MysqlConn)
        CreateMySqlCommand("DELETE FROM writerlinkmovie", MysqlConn)
        MsgBox("done")
    End Sub
    Private Sub Button13_Click(sender As Object, e As EventArgs) Handles Button13.Click

        ' Removes all bookmarks, then sets playCount and lastPlayed on every files row, since the
        ' UPDATE has no WHERE clause.
        CreateMySqlCommand("DELETE FROM bookmark", MysqlConn)
        Dim resetPlayStatusCmd As New MySqlCommand("UPDATE files SET playCount =?playCount ,lastPlayed = ?lastPlayed", MysqlConn)
        resetPlayStatusCmd.Parameters.AddWithValue("?playCount", vbNullString)
        resetPlayStatusCmd.Parameters.AddWithValue("?lastPlayed", vbNullString)
        resetPlayStatusCmd.ExecuteNonQuery()

        MsgBox("done")

    End Sub
    Private Sub AboutToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles AboutToolStripMenuItem1.Click

        Dim aboutForm As New frmAbout
        aboutForm.Show()
    End Sub
    ''' <summary>
    ''' The connection is closed and disposed before the lists and tables are cleared. A disposed
    ''' MysqlConn cannot be opened again.
    ''' </summary>
    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click

        MysqlConn.Close()
        MysqlConn.Dispose()
        ListView1.Items.Clear()
        TreeView1.Nodes.Clear()
        MysqlDtMovies.Rows.Clear()
        MysqlDtSets.Rows.Clear()
        MysqlDtSetlinkmovie.Rows.Clear()
        txtNewSet.Enabled = True

        Me.Close()
    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only if attached with AddHandler.
    ''' </summary>
    Private Sub Button14_Click(sender As Object, e As EventArgs)
        chooseBackupFile()

    End Sub
    Private Sub chooseBackupFile()

        OpenFileDialog1.Title = "Please Select a File"

        ' An empty BackupDestination makes the dialog start at the root of drive C.
        If My.Settings.BackupDestination.Length > 0 Then
            OpenFileDialog1.InitialDirectory = My.Settings.BackupDestination

        Else

            OpenFileDialog1.InitialDirectory = "C:\"
        End If

        ' Clearing FileName stops the dialog from offering the previous choice.
        OpenFileDialog1.FileName = vbNullString
        ' A cancelled dialog keeps the backup chosen before.
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            mySourceFile.Text = OpenFileDialog1.FileName
            ' The chosen path goes to BackupRestore, not BackupDestination. Save keeps it across
            ' restarts.
            My.Settings.BackupRestore = mySourceFile.Text
            My.Settings.Save()
        End If
    End Sub
    ''' <summary>
    ''' FileOk fires before ShowDialog returns OK. The chosen file is opened and closed at once, and
    ''' nothing is read from it.
    ''' </summary>
    Private Sub OpenFileDialog1_FileOk(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        Dim myStream As Stream
        myStream = OpenFileDialog1.OpenFile()
        myStream.Close()
    End Sub
    Private Sub Label2_Click(sender As Object, e As EventArgs)

    End Sub


    ''' <summary>
    ''' The later assignments overwrite the earlier ones, so both settings always end as "MySQL".
    ''' The selected item is never consulted.
    ''' </summary>
    Private Sub ComboBox2_SelectedIndexChanged(sender As Object, e As EventArgs)

        My.Settings.Connection = "SQLite"
        My.Settings.LastConnection = "SQLite"
        My.Settings.Connection = "MySQL"
        My.Settings.LastConnection = "MySQL"

    End Sub
    ''' <summary>
    ''' Each record has the form name@path#user$password%database^port. For
    ''' "home@localhost#root$pw%xbmc^3306", the separators sit at 4, 14, 19, 22 and 27 in a length
    ''' of 32. That gives "home", "localhost", "root", "pw", "xbmc" and "3306".
    ''' </summary>
    Private Sub splitProfiles()
        profileRecords.Clear()
        profileNames.Clear()

        Dim profilesSetting As String = My.Settings.Profiles
        Dim splitArray() As String
        ' Leading, trailing and doubled pipes yield empty segments, which the Length check drops.
        ' A segment made only of spaces becomes "" after Trim and is still kept.
        splitArray = profilesSetting.Split("|"c)
        For Each t As String In splitArray
            If t.Length > 0 Then
                profileRecords.Add(t.Trim)
            End If
        Next
        ' The default comparer orders whole records. Because the name comes first, profiles end up
        ' ordered by name.
        profileRecords.Sort()

        For Each item In profileRecords
            Dim profileName As String = ""
            Dim mypath As String = ""
            Dim myuser As String = ""
            Dim mypassword As String = ""
            Dim mydatabase As String = ""
            Dim myport As String = ""

            Dim profileLine As String = item.ToString
            Dim lineLength As Int32 = item.ToString.Length
            ' IndexOf finds the first match, so a value containing a separator character shifts
            ' later fields. A missing separator gives -1, and Substring then throws
            ' ArgumentOutOfRangeException.
            Dim nameEnd As Int32 = item.ToString.IndexOf("@")
            Dim pathEnd As Int32 = item.ToString.IndexOf("#")
            Dim userEnd As Int32 = item.ToString.IndexOf("$")
            Dim passwordEnd As Int32 = item.ToString.IndexOf("%")
            Dim databaseEnd As Int32 = item.ToString.IndexOf("^")

            profileName = profileLine.Substring(0, nameEnd)
            mypath = profileLine.Substring(nameEnd + 1, pathEnd - nameEnd - 1)
            myuser = profileLine.Substring(pathEnd + 1, userEnd - pathEnd - 1)
            mypassword = profileLine.Substring(userEnd + 1, passwordEnd - userEnd - 1)
            mydatabase = profileLine.Substring(passwordEnd + 1, databaseEnd - passwordEnd - 1)
            myport = profileLine.Substring(databaseEnd + 1, lineLength - databaseEnd - 1)
            myArrayProfiles.Add(New ListViewItem(New String() {profileName, mypath, myuser, mypassword, mydatabase, myport}))

        Next
        ' profileNames receives the profile names in the same order as myArrayProfiles.
        For pv As Integer = 0 To myArrayProfiles.Count - 1
            Dim pname As String = myArrayProfiles(pv).SubItems(0).Text
            profileNames.Add(pname)
        Next

    End Sub
    ''' <summary>
    ''' Walks every profile and reads its six subitems in the slot order that splitProfiles writes.
    ''' </summary>
    Private Sub selectProfile()


        For i As Integer = 0 To myArrayProfiles.Count - 1
            Dim profileName As String = myArrayProfiles(i).SubItems(0).Text
            Dim path As String = myArrayProfiles(i).SubItems(1).Text
            Dim user As String = myArrayProfiles(i).SubItems(2).Text
            Dim password As String = myArrayProfiles(i).SubItems(3).Text
            Dim database As String = myArrayProfiles(i).SubItems(4).Text
            Dim port As String = myArrayProfiles(i).SubItems(5).Text

        Next

    End Sub
    ''' <summary>
    ''' Appends the current settings as a new profile and rewrites My.Settings.Profiles from every
    ''' entry in myArrayProfiles.
    ''' </summary>
    Private Sub addNewProfile()
        ' profileNames is rebuilt below from all profiles, including the one just added.
        profileNames.Clear()

        Dim profileName As String = My.Settings.ProfileName
        Dim mypath As String = My.Settings.Localhost
        Dim myuser As String = My.Settings.User
        Dim mypassword As String = My.Settings.Password
        Dim mydatabase As String = My.Settings.Database
        Dim myport As String = My.Settings.Port
        Dim profileLines As New ArrayList
        Dim joinedLines As String
        Dim terminatedLines() As String
        Dim arrayCounter As Integer

        Dim lineCount As Integer
        ' The current settings, in the order frmSettings stores and reads them: name, host,
        ' database, port, user, password.
        myArrayProfiles.Add(New ListViewItem(New String() {profileName, mypath, mydatabase, myport, myuser, mypassword}))

        For pv As Integer = 0 To myArrayProfiles.Count - 1
            Dim pname As String = myArrayProfiles(pv).SubItems(0).Text
            profileNames.Add(pname)


        Next

        ' Slots 1 to 5 are written between the separators # $ % ^ in turn, the positions
        ' splitProfiles parses them from.
        For cnt As Integer = 0 To myArrayProfiles.Count - 1
            profileName = myArrayProfiles(cnt).SubItems(0).Text
            mypath = myArrayProfiles(cnt).SubItems(1).Text
            myuser = myArrayProfiles(cnt).SubItems(2).Text
            mypassword = myArrayProfiles(cnt).SubItems(3).Text
            mydatabase = myArrayProfiles(cnt).SubItems(4).Text
            myport = myArrayProfiles(cnt).SubItems(5).Text

            profileLines.Add(profileName & "@" & mypath & "#" & myuser & "$" & mypassword & "%" & mydatabase & "^" & myport)

        Next
        lineCount = 0
        arrayCounter = 0
        lineCount = profileLines.Count
        ' ReDim makes lineCount + 1 slots, so the last one stays Nothing. String.Join treats it as an
        ' empty string.
        ReDim terminatedLines(lineCount)
        ' Each record gets a trailing "|", so records stay apart when joined with an empty
        ' separator.
        While arrayCounter <= lineCount - 1

            terminatedLines(arrayCounter) = profileLines(arrayCounter) & "|"
            arrayCounter += 1
        End While
        joinedLines = String.Join("", terminatedLines)
        ' For two profiles the result is "|a@...^pw1|b@...^pw2|". The empty segments at either
        ' end are dropped by splitProfiles.
        My.Settings.Profiles = "|" & joinedLines
    End Sub


End Class
