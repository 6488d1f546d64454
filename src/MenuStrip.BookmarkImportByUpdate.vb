Imports System.IO
Imports MySql.Data.MySqlClient
Imports System.Xml

Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form


    'declare the connection 

    Private Sub importBookmarks() 'allows user to import bookmarks from previously grabbed Xml file. reads xml then searches for path and file ids then enters in to database
        Dim entryFilename As String
        Dim xmlid As String
        Dim dbIdFile As String
        Dim xmlpath As String
        Dim totalTimeInSeconds As String
        Dim timeInSeconds As String
        Dim player As String
        Dim type As String
        Dim playCount As String
        Dim lastPlayed As String
        Dim bookmarkItems As New ArrayList
        Dim doc As New XmlDocument
        doc.Load("C:\bookmarks_2013.07.9_11.14.18.xml")
        Label1.Text = "Please Wait...Reading XML file"
        ' The import runs on the UI thread, so Update forces the label to repaint before the long
        ' loops.
        Label1.Update()
        Dim namenodes As XmlNodeList = doc.SelectNodes("bookmarks/item")
        For Each node As XmlNode In namenodes
            ' Every item needs all eight child elements, because SelectSingleNode returns Nothing
            ' for a missing one and InnerText then throws.
            Dim name As String = node.SelectSingleNode("name").InnerText
            Dim path As String = node.SelectSingleNode("path").InnerText
            Dim timeInSeconds1 As String = node.SelectSingleNode("timeinseconds").InnerText
            Dim totalTimeInSeconds1 As String = node.SelectSingleNode("totaltimeinseconds").InnerText
            Dim player1 As String = node.SelectSingleNode("player").InnerText
            Dim type1 As String = node.SelectSingleNode("type").InnerText
            Dim playCount1 As String = node.SelectSingleNode("playCount").InnerText
            Dim lastPlayed1 As String = node.SelectSingleNode("lastPlayed").InnerText
            ' Slot layout: 0 name, 1 path, 2 time, 3 total time, 4 player, 5 type, 6 idFile, 7
            ' idPath, 9 playCount, 10 lastPlayed. Slots 6 and 7 start blank and are filled by the
            ' search passes below.
            bookmarkItems.Add(New ListViewItem(New String() {name, path, timeInSeconds1, totalTimeInSeconds1, player1, type1, Nothing, Nothing, Nothing, playCount1, lastPlayed1}))
        Next

        Label1.Text = "Please Wait...Searching for File ID"
        Label1.Update()
        For i As Integer = 0 To bookmarkItems.Count - 1
            entryFilename = bookmarkItems(i).SubItems(0).Text
            ' Entries that are not DVDs are matched by exact file name. DVD entries are resolved
            ' by path in the next two passes.
            If Not entryFilename.Contains("VIDEO_TS.IFO") Then
                If Not MysqlDtFiles.Rows.Count = 0 Then  'gets temp files from the xml list and compares them to database so we can change the xml to contain fileid. also does the same thing for path id and dvd file id.
                    For b As Integer = 0 To MysqlDtFiles.Rows.Count - 1
                        xmlid = MysqlDtFiles.Rows(b)("strFilename").ToString
                        dbIdFile = MysqlDtFiles.Rows(b)("idFile").ToString
                        If entryFilename = xmlid Then
                            bookmarkItems(i).SubItems(6).Text = dbIdFile ' change subitem depending on what needs to be imported. in this case changes id subitem where match is found

                        End If
                    Next
                End If
            End If
        Next

        Label1.Text = "Please Wait...Searching for DVD File ID" ' need to search for path ids but dvd paths do not contain same ending their paths end as VIDEO_TS dumb i know but gets the path and VIDEO_TS and finds last / from the end of path ex C:/movies/SCIFI/ gets later so no need to search for VIDEO_TS AVSEQ.
        Label1.Update()
        For i As Integer = 0 To bookmarkItems.Count - 1
            entryFilename = bookmarkItems(i).SubItems(0).Text
            xmlpath = bookmarkItems(i).SubItems(1).Text
            If Not entryFilename.LastIndexOf("VIDEO_TS.IFO") = -1 Then
                Dim lengthofpath As Integer
                Dim endpath As Integer
                Dim cutstring As String
                Dim cutstringlength As Integer
                Dim actualpath As String
                lengthofpath = xmlpath.Length
                endpath = xmlpath.IndexOf("/VIDEO_TS")
                cutstring = xmlpath.Substring(0, endpath)
                cutstringlength = cutstring.LastIndexOf("/")
                ' Worked example: "C:/movies/Film/VIDEO_TS/VIDEO_TS.IFO" has "/VIDEO_TS" at index
                ' 14, so cutstring is "C:/movies/Film", its last "/" is at 9, and actualpath becomes
                ' "Film/VIDEO_TS/", without the file name that folder paths lack. A DVD path without
                ' "/VIDEO_TS" makes IndexOf return -1, and Substring then throws.
                actualpath = cutstring.Substring(cutstringlength + 1) & "/VIDEO_TS/"
                If Not MysqlDtPath.Rows.Count = 0 Then
                    For a As Integer = 0 To MysqlDtPath.Rows.Count - 1
                        Dim pathcheck As String
                        Dim idpath2 As String
                        pathcheck = MysqlDtPath.Rows(a)("strPath").ToString
                        idpath2 = MysqlDtPath.Rows(a)("idPath").ToString
                        ' The match is a substring test and the loop never exits early, so the
                        ' last matching row wins. The same holds at the file name and path id
                        ' matches.
                        If pathcheck.Contains(actualpath) Then
                            bookmarkItems(i).SubItems(7).Text = idpath2
                        End If
                    Next

                End If
            End If
        Next

        Label1.Text = "Please Wait...Searching for Path ID"
        Label1.Update()
        ' This pass must run after the DVD pass, because it reads the idPath stored in slot 7 and
        ' writes the matching idFile into slot 6, replacing any file name match.
        For i As Integer = 0 To bookmarkItems.Count - 1
            entryFilename = bookmarkItems(i).SubItems(0).Text
            xmlpath = bookmarkItems(i).SubItems(7).Text
            ' In VB, comparing a string with Nothing treats Nothing as "", so blank ids are
            ' skipped here too.
            If Not xmlpath = Nothing Then
                If Not MysqlDtFiles.Rows.Count = 0 Then
                    For c As Integer = 0 To MysqlDtFiles.Rows.Count - 1
                        Dim pathid As String
                        Dim filepathid As String

                        pathid = MysqlDtFiles.Rows(c)("idPath").ToString
                        filepathid = MysqlDtFiles.Rows(c)("idFile").ToString

                        If xmlpath = pathid Then
                            bookmarkItems(i).SubItems(6).Text = filepathid
                        End If

                    Next
                End If
            End If
        Next

        'For DVD work need to search for path not file. if path match is found then file is pathid for that specific dvd file in same path

        Label1.Text = "Please Wait...Updating bookmarks"
        Label1.Update()
        For i As Integer = 0 To bookmarkItems.Count - 1 'goes through files
            xmlid = bookmarkItems(i).SubItems(6).Text
            timeInSeconds = bookmarkItems(i).SubItems(2).Text
            totalTimeInSeconds = bookmarkItems(i).SubItems(3).Text
            player = bookmarkItems(i).SubItems(4).Text
            type = bookmarkItems(i).SubItems(5).Text


            ' Each bookmark row with this idFile runs the UPDATE again, and every run updates all
            ' rows with that idFile.
            For z As Integer = 0 To MysqlDtBookmark.Rows.Count - 1  'updates bookmarks
                xmlpath = MysqlDtBookmark.Rows(z)("idFile").ToString
                If xmlpath = xmlid Then
                    Dim updaterow As New MySqlCommand("UPDATE bookmark SET timeInSeconds =?timeInSeconds ,totalTimeInSeconds = ?totalTimeInSeconds,player = ?player,type = ?type WHERE idFile = ?idFile", MysqlConn)
                    updaterow.Parameters.AddWithValue("?idFile", xmlpath)
                    updaterow.Parameters.AddWithValue("?timeInSeconds", timeInSeconds)
                    updaterow.Parameters.AddWithValue("?totalTimeInSeconds", totalTimeInSeconds)
                    updaterow.Parameters.AddWithValue("?player", player)
                    updaterow.Parameters.AddWithValue("?type", type)
                    updaterow.ExecuteNonQuery()

                End If
            Next

            ' A bookmark is inserted only when no bookmark row has its idFile (those were updated
            ' above), also into an empty bookmark table. Once a row is inserted, the fields are
            ' cleared.
            If Not MysqlDtBookmark.Rows.Cast(Of DataRow).Any(Function(r) r("idFile").ToString = xmlid) Then
                    ' Only items with a resolved id and a player value are inserted.
                    If xmlid IsNot Nothing AndAlso (xmlid.Length > 0 And Not player = Nothing) Then
                        Dim insertrow As New MySqlCommand("INSERT INTO bookmark (idFile,timeInSeconds,totalTimeInSeconds,player,type) VALUES (?idFile, ?timeInSeconds,?totalTimeInSeconds,?player,?type)", MysqlConn)
                        insertrow.Parameters.AddWithValue("?idFile", xmlid)
                        insertrow.Parameters.AddWithValue("?timeInSeconds", timeInSeconds)
                        insertrow.Parameters.AddWithValue("?totalTimeInSeconds", totalTimeInSeconds)
                        insertrow.Parameters.AddWithValue("?player", player)
                        insertrow.Parameters.AddWithValue("?type", type)
                        insertrow.ExecuteNonQuery()
                        xmlid = Nothing
                        timeInSeconds = Nothing
                        totalTimeInSeconds = Nothing
                        player = Nothing
                        type = Nothing
                    End If
            End If

        Next


        'update movie watched status
        Label1.Text = "Please Wait...Updating watched status"
        Label1.Update()
        For i As Integer = 0 To bookmarkItems.Count - 1
            xmlid = bookmarkItems(i).SubItems(6).Text
            playCount = bookmarkItems(i).SubItems(9).Text
            lastPlayed = bookmarkItems(i).SubItems(10).Text
            ' A blank playCount skips the item.
            If Not playCount = Nothing Then
                For z As Integer = 0 To MysqlDtFiles.Rows.Count - 1
                    xmlpath = MysqlDtFiles.Rows(z)("idFile").ToString
                    If xmlid = xmlpath Then
                        Dim updaterow As New MySqlCommand("UPDATE files SET playCount =?playCount ,lastPlayed = ?lastPlayed WHERE idFile = ?idFile", MysqlConn)
                        updaterow.Parameters.AddWithValue("?idFile", xmlid)
                        updaterow.Parameters.AddWithValue("?playCount", playCount)
                        updaterow.Parameters.AddWithValue("?lastPlayed", lastPlayed)
                        updaterow.ExecuteNonQuery()
                    End If
                Next
            End If
        Next
        MsgBox("done")

    End Sub

End Class
