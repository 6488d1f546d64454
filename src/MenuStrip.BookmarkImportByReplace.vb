Imports System.IO
Imports System.Data.OleDb
Imports System.Data
Imports System.Collections
Imports System.Xml
Imports MySql.Data.MySqlClient


Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form


''' <summary>
''' Reads the bookmark XML, resolves each entry to an idFile, replaces its bookmark rows and updates
''' play count and last played in the files table.
''' </summary>
Private Sub importBookmarks0() 'Final Bookmark Import Procedure
    Dim bookmarkItems As New ArrayList 'Create an ArrayList variable that holds the bookmarks read from the XML file
    Dim xmlDoc As New XmlDocument 'Create XMLDocument to receive XML Nodes
    Dim parentNode As XmlNode 'Create ParentNode to receive parent-child objects

    xmlDoc.Load("C:\bookmarks_2013.07.10_10.08.06.xml") 'This is the XML file that will be read from
    Label1.Text = "Please Wait...Reading XML file"
    ' The work runs on the UI thread without pumping messages, so Update forces the label to
    ' repaint before the next long step.
    Label1.Update()

    ' The XPath is relative to the document, so the root element must be "bookmarks" with "item"
    ' children.
    Dim bList As XmlNodeList = xmlDoc.SelectNodes("bookmarks/item") 'Get all nodes from the Bookmarks.xml file
    For Each parentNode In bList 'Add nodes to the list
        Dim name As String
        ' A missing child element leaves that field as Nothing instead of throwing.
        If parentNode.SelectSingleNode("name") Is Nothing = False Then
            name = parentNode.SelectSingleNode("name").InnerText
        Else
            name = Nothing
        End If

        Dim path As String
        If parentNode.SelectSingleNode("path") Is Nothing = False Then
            path = parentNode.SelectSingleNode("path").InnerText
        Else
            path = Nothing
        End If

        Dim timeinseconds As String
        If parentNode.SelectSingleNode("timeinseconds") Is Nothing = False Then
            timeinseconds = parentNode.SelectSingleNode("timeinseconds").InnerText
        Else
            timeinseconds = Nothing
        End If

        Dim totaltimeinseconds As String
        If parentNode.SelectSingleNode("totaltimeinseconds") Is Nothing = False Then
            totaltimeinseconds = parentNode.SelectSingleNode("totaltimeinseconds").InnerText
        Else
            totaltimeinseconds = Nothing
        End If

        Dim player As String
        If parentNode.SelectSingleNode("player") Is Nothing = False Then
            player = parentNode.SelectSingleNode("player").InnerText
        Else
            player = Nothing
        End If

        Dim type As String
        If parentNode.SelectSingleNode("type") Is Nothing = False Then
            type = parentNode.SelectSingleNode("type").InnerText
        Else
            type = Nothing
        End If

        Dim playCount As String
        If parentNode.SelectSingleNode("playCount") Is Nothing = False Then
            playCount = parentNode.SelectSingleNode("playCount").InnerText
        Else
            playCount = Nothing
        End If

        Dim lastPlayed As String
        If parentNode.SelectSingleNode("lastPlayed") Is Nothing = False Then
            lastPlayed = parentNode.SelectSingleNode("lastPlayed").InnerText
        Else
            lastPlayed = Nothing
        End If

        ' SubItems layout: 0 name, 1 path, 2 timeinseconds, 3 totaltimeinseconds, 4 player, 5
        ' type, 6 idFile and 7 idPath (filled by later passes), 9 playCount, 10 lastPlayed.
        bookmarkItems.Add(New ListViewItem(New String() {name, path, timeinseconds, totaltimeinseconds, player, type, Nothing, Nothing, Nothing, playCount, lastPlayed}))


    Next

    Label1.Text = "Please Wait...Searching for File ID"
    Label1.Update()
    For g As Integer = 0 To bookmarkItems.Count - 1 'For strings without "VIDEO_TS.IFO", searches through files table
        Dim entryFilename As String = bookmarkItems(g).SubItems(0).Text 'for file path name
        If entryFilename.Contains("VIDEO_TS.IFO") = False Then 'If there is no VIDEO_TS.IFO
            If (MysqlDtFiles.Rows.Count = 0) = False Then
                ' No early exit, so if several rows share the name, the last one's idFile is kept.
                For r As Integer = 0 To (MysqlDtFiles.Rows.Count - 1) 'Then the bookmark path and the DB file path will exactly match
                    Dim dbFilename As String = MysqlDtFiles.Rows(r).Item("strFilename").ToString 'Assign variable to DB file path (strFilename)
                    Dim file_ID As String = MysqlDtFiles.Rows(r).Item("idFile").ToString 'fileId that will be added to the bookmark idFile field
                    If entryFilename = dbFilename Then ' If they match then update the IdFile field in the bookmark table
                        bookmarkItems(g).SubItems(6).Text = file_ID
                    End If
                Next
            End If
        End If
    Next

    Label1.Text = "Please Wait...Searching for DVD File ID"
    Label1.Update()
    For g As Integer = 0 To bookmarkItems.Count - 1 'For strings with "VIDEO_TS.IFO", searches through path table
        Dim entryFilename As String = bookmarkItems(g).SubItems(0).Text 'for file path name
        Dim entryPath As String = bookmarkItems(g).SubItems(1).Text 'for path
        If entryFilename.LastIndexOf("VIDEO_TS.IFO") <> -1 Then
            Dim strLen As Integer = entryPath.Length
            Dim iPos As Integer = entryPath.IndexOf("/VIDEO_TS")
            Dim str As String = entryPath.Substring(0, iPos)
            Dim iPos2 As Integer = str.LastIndexOf("/")
            ' For "/Movies/Alien/VIDEO_TS/VIDEO_TS.IFO", str is "/Movies/Alien" and str2 is
            ' "Alien/VIDEO_TS/", the end of the DVD's folder path, which is searched for inside strPath.
            Dim str2 As String = str.Substring(iPos2 + 1) & "/VIDEO_TS/"
            If (MysqlDtPath.Rows.Count = 0) = False Then
                For x As Integer = 0 To (MysqlDtPath.Rows.Count - 1) 'Then the DB path will contain the bookmark's DVD folder
                    Dim mysql_Path As String = MysqlDtPath.Rows(x).Item("strPath").ToString 'Assign variable to DB path (strPath)
                    Dim path_ID As String = MysqlDtPath.Rows(x).Item("idPath").ToString 'pathId that will be added to the bookmark idPath field
                    ' This is a substring test, so the last path row containing str2 sets idPath.
                    If mysql_Path.Contains(str2) = True Then ' If they match then update the IdPath field of the bookmark
                        bookmarkItems(g).SubItems(7).Text = path_ID
                    End If
                Next
            End If
        End If
    Next

    Label1.Text = "Please Wait...Searching for Path ID"
    Label1.Update()
    ' This pass runs after the exact file match, so for DVD entries an idFile found through idPath
    ' replaces whatever the first pass set.
    For y As Integer = 0 To bookmarkItems.Count - 1 'For boomark paths with exact path
        Dim entryFilename As String = bookmarkItems(y).SubItems(0).Text 'for file path name
        Dim entryIdPath As String = bookmarkItems(y).SubItems(7).Text 'for idpath
        ' VB string comparison treats Nothing and "" alike, so entries without an idPath skip this
        ' pass.
        If entryIdPath <> Nothing Then
            If (MysqlDtFiles.Rows.Count = 0) = False Then
                ' Every matching row overwrites slot 6, so the last files row with this idPath
                ' wins.
                For t As Integer = 0 To (MysqlDtFiles.Rows.Count - 1) 'Then the bookmark idPath will match the DB file idPath field exactly
                    Dim fileIdPath As String = MysqlDtFiles.Rows(t).Item("idPath").ToString 'Assign variable to DB file path ID (idPath)
                    Dim file_ID As String = MysqlDtFiles.Rows(t).Item("idFile").ToString 'fileId that will be added to the bookmark idFile field
                    If entryIdPath = fileIdPath Then ' If they match then update the IdFile field of the bookmark
                        bookmarkItems(y).SubItems(6).Text = file_ID
                    Else
                        bookmarkItems(y).SubItems(6).Text = bookmarkItems(y).SubItems(6).Text
                    End If
                Next
            End If
        End If
    Next


    Dim bookmarkRows As New ArrayList 'Bookmarks with a file ID and a player that will be written to the bookmark table

    For u As Integer = 0 To bookmarkItems.Count - 1
        Dim mfile As String = bookmarkItems(u).SubItems(6).Text
        Dim mtime As String = bookmarkItems(u).SubItems(2).Text
        Dim mtotal As String = bookmarkItems(u).SubItems(3).Text
        Dim mplayer As String = bookmarkItems(u).SubItems(4).Text
        Dim mtype As String = bookmarkItems(u).SubItems(5).Text

        ' Only bookmarks with both a player and a resolved idFile are written to the bookmark
        ' table.
        If mplayer <> Nothing Then
            If mfile <> Nothing Then
                bookmarkRows.Add(New ListViewItem(New String() {mfile, mtime, mtotal, mplayer, mtype}))
            End If
        End If
    Next

    Dim watchedRows As New ArrayList 'The second array will be for the watched status (play count and last played)

    For u As Integer = 0 To bookmarkItems.Count - 1
        Dim watchedFile As String = bookmarkItems(u).SubItems(6).Text
        Dim watchedPlayCount As String = bookmarkItems(u).SubItems(9).Text
        Dim watchedLastPlayed As String = bookmarkItems(u).SubItems(10).Text
        ' Watched status is kept only when lastPlayed has a value.
        If watchedLastPlayed <> Nothing Then
            watchedRows.Add(New ListViewItem(New String() {watchedFile, watchedPlayCount, watchedLastPlayed}))
        End If
    Next
    Label1.Text = "Please Wait...Updating bookmarks"
    Label1.Update()
    ' All deletes run before any insert. If they were interleaved, a second bookmark for the same
    ' idFile would delete the row just inserted for the first one.
    For u As Integer = 0 To bookmarkRows.Count - 1


        Dim fbfile As String = bookmarkRows(u).SubItems(0).Text
        Dim fbtime As String = bookmarkRows(u).SubItems(1).Text
        Dim fbtotal As String = bookmarkRows(u).SubItems(2).Text
        Dim fbplayer As String = bookmarkRows(u).SubItems(3).Text
        Dim fbtype As String = bookmarkRows(u).SubItems(4).Text

        ' The delete is skipped when the loaded bookmark table has no rows, since there is nothing
        ' to replace.
        If (MysqlDtBookmark.Rows.Count = 0) = False Then 'if there is no rows in table then don't delete
            Dim commandb1 As New MySqlCommand("DELETE FROM bookmark WHERE idFile = ?idFile", MysqlConn) 'Delete existing duplicate entry if it exists
            commandb1.Parameters.AddWithValue("?idFile", fbfile)
            commandb1.ExecuteNonQuery()
        End If
    Next
    For u As Integer = 0 To bookmarkRows.Count - 1


        Dim fbfile As String = bookmarkRows(u).SubItems(0).Text
        Dim fbtime As String = bookmarkRows(u).SubItems(1).Text
        Dim fbtotal As String = bookmarkRows(u).SubItems(2).Text
        Dim fbplayer As String = bookmarkRows(u).SubItems(3).Text
        Dim fbtype As String = bookmarkRows(u).SubItems(4).Text

                Dim command2 As New MySqlCommand("INSERT INTO bookmark (idFile,timeInSeconds,totalTimeInSeconds,player,type) VALUES (?idFile, ?timeInSeconds,?totalTimeInSeconds,?player,?type)", MysqlConn)


        command2.Parameters.AddWithValue("?idFile", fbfile)
        command2.Parameters.AddWithValue("?timeInSeconds", fbtime)
        command2.Parameters.AddWithValue("?totalTimeInSeconds", fbtotal)
        command2.Parameters.AddWithValue("?player", fbplayer)
        command2.Parameters.AddWithValue("?type", fbtype)
        command2.ExecuteNonQuery()
        fbfile = Nothing
        fbtime = Nothing
        fbtotal = Nothing
        fbplayer = Nothing
        fbtype = Nothing
    Next
    Label1.Text = "Please Wait...Updating watched status"
    Label1.Update()
    For t As Integer = 0 To watchedRows.Count - 1

        Dim wfile As String = watchedRows(t).SubItems(0).Text
        Dim playCount As String = watchedRows(t).SubItems(1).Text
        Dim lastPlayed As String = watchedRows(t).SubItems(2).Text
        ' The update runs only when the loaded files table has rows.
        If (MysqlDtFiles.Rows.Count = 0) = False Then
            Dim commandb1 As New MySqlCommand("UPDATE files SET playCount =?playCount ,lastPlayed = ?lastPlayed WHERE idFile = ?idFile", MysqlConn)
            commandb1.Parameters.AddWithValue("?idFile", wfile)
            commandb1.Parameters.AddWithValue("?playCount", playCount)
            commandb1.Parameters.AddWithValue("?lastPlayed", lastPlayed)
            commandb1.ExecuteNonQuery()
        End If

    Next
    bookmarkItems.Clear()
    bookmarkRows.Clear()
    watchedRows.Clear()
    Label1.Text = "Job Completed"
    Label1.Update()
    MsgBox("done")



End Sub


End Class
