' Exports media bookmarks held in three in-memory DataTables (MysqlDtBookmark, MysqlDtFiles and
' MysqlDtPath) to XML files in the user's documents folder. Both export routines join bookmark
' rows to file rows on idFile by nested linear scans, then join those to path rows on idPath. Each
' joined row is collected as a ListViewItem whose sub-item positions act as columns. ExportDB_0
' also merges play counts and last-played times from file rows, appends watched files that have no
' bookmark, and names its output by timestamp. ExportDB_1 writes a smaller layout to a fixed name.
' The tables are only read here, so they must be filled before either routine runs.
Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs four passes and then writes the XML. First bookmarks are joined to files, then path
    ''' names are filled in, then watched file rows are collected and named, and finally watch data
    ''' is merged into bookmarks before unmatched watched files are appended. All of it runs on the
    ''' UI thread, so the form does not respond until the message box shows.
    ''' </summary>
    Private Sub ExportDB_0()
        Dim xDec As XDeclaration
        Dim xDoc As XDocument
        Dim idFile, idPathBookmark, timeInSecondBookmark, totalTimeInSecondBookmark, playerBookmark, typeBookmark, idPathWatched As String
        ' The items are stored in an untyped ArrayList, so calls like
        ' bookmarkItems(it).SubItems(0) are late-bound on Object and compile only with Option
        ' Strict off.
        Dim bookmarkItems As New ArrayList

        Label1.Text = "Please wait...Finding Path ID"
        ' Update repaints the label at once; without it the status text would not appear while the
        ' following loops hold the UI thread.
        Label1.Update()

        ' The Count guards only skip work on empty tables, since a For loop to Count - 1 would
        ' already run zero times.
        If Not MysqlDtBookmark.Rows.Count = 0 Then
            For i As Integer = 0 To MysqlDtBookmark.Rows.Count - 1
                Dim filename, idFileFiles, idPath As String
                idFile = MysqlDtBookmark.Rows(i).Item("idFile").ToString()
                timeInSecondBookmark = MysqlDtBookmark.Rows(i).Item("timeInSeconds").ToString()
                totalTimeInSecondBookmark = MysqlDtBookmark.Rows(i).Item("totalTimeInSeconds").ToString()
                playerBookmark = MysqlDtBookmark.Rows(i).Item("player").ToString()
                typeBookmark = MysqlDtBookmark.Rows(i).Item("type").ToString()
                If Not MysqlDtFiles.Rows.Count = 0 Then
                    For t As Integer = 0 To MysqlDtFiles.Rows.Count - 1
                        idFileFiles = MysqlDtFiles.Rows(t).Item("idFile").ToString()
                        idPath = MysqlDtFiles.Rows(t).Item("idPath").ToString()
                        filename = MysqlDtFiles.Rows(t).Item("strFilename").ToString()
                        ' Ids are compared as the text from ToString, so this is exact string
                        ' equality. A bookmark whose idFile has no file row produces no item and
                        ' is left out of the export. If two file rows share an idFile, the
                        ' bookmark produces two items.
                        If idFile = idFileFiles Then
                            ' Ten-slot layout read by position everywhere below: 0 idPath, 1
                            ' filename, 2 timeInSeconds, 3 totalTimeInSeconds, 4 player, 5 type, 6
                            ' path name, 7 idFile, 8 playCount, 9 lastPlayed. Slots 6, 8 and 9
                            ' start empty and are filled by later passes.
                            bookmarkItems.Add(New ListViewItem(New String() {idPath, filename, timeInSecondBookmark, totalTimeInSecondBookmark, playerBookmark, typeBookmark, Nothing, idFile, Nothing, Nothing}))
                        End If

                    Next
                End If
                idFileFiles = Nothing
                idPath = Nothing
                filename = Nothing
                idFile = Nothing
                timeInSecondBookmark = Nothing
                totalTimeInSecondBookmark = Nothing
                playerBookmark = Nothing
                typeBookmark = Nothing
            Next
        End If

        Label1.Text = "Please wait...Finding Path Name"
        Label1.Update()

        For it As Integer = 0 To bookmarkItems.Count - 1
            Dim strPath, idPath As String
            ' Each item's path id is found by scanning every path row, so the cost is items times
            ' path rows. No Exit For follows a match, so if several path rows share an idPath the
            ' last one's strPath wins; with no match, slot 6 stays unset.
            idPathBookmark = bookmarkItems(it).SubItems(0).Text

            If Not MysqlDtPath.Rows.Count = 0 Then
                For po As Integer = 0 To MysqlDtPath.Rows.Count - 1
                    idPath = MysqlDtPath.Rows(po).Item("idPath").ToString()
                    strPath = MysqlDtPath.Rows(po).Item("strPath").ToString()
                    If idPathBookmark = idPath Then
                        bookmarkItems(it).SubItems(6).Text = strPath
                    End If
                Next
            End If
            idPath = Nothing
            strPath = Nothing
            idPathBookmark = Nothing
        Next

        Label1.Text = "Please wait...Finding Watched Status"
        Label1.Update()

        Dim watchedItems As New ArrayList
        If Not MysqlDtFiles.Rows.Count = 0 Then
            For k As Integer = 0 To MysqlDtFiles.Rows.Count - 1
                Dim filename, idFileWatched, idPath, playCount, lastPlayed As String
                idFileWatched = MysqlDtFiles.Rows(k).Item("idFile").ToString()
                idPath = MysqlDtFiles.Rows(k).Item("idPath").ToString()
                filename = MysqlDtFiles.Rows(k).Item("strFilename").ToString()
                playCount = MysqlDtFiles.Rows(k).Item("playCount").ToString()
                lastPlayed = MysqlDtFiles.Rows(k).Item("lastPlayed").ToString()
                ' Comparing a String with Nothing in VB treats Nothing as an empty string, so rows
                ' whose playCount is DBNull (whose ToString is empty) or empty are skipped, while
                ' a count of "0" is kept.
                If Not playCount = Nothing Then
                    ' Watched items use their own six-slot layout: 0 idFile, 1 idPath, 2 filename,
                    ' 3 playCount, 4 lastPlayed, 5 path name filled by the next pass.
                    watchedItems.Add(New ListViewItem(New String() {idFileWatched, idPath, filename, playCount, lastPlayed, Nothing}))
                End If
                idFileWatched = Nothing
                idPath = Nothing
                filename = Nothing
                playCount = Nothing
                lastPlayed = Nothing
            Next
        End If

        Label1.Text = "Please wait...Finding Path Name for Watched Items"
        Label1.Update()

        For q As Integer = 0 To watchedItems.Count - 1
            Dim strPathName, idPathName As String
            idPathWatched = watchedItems(q).SubItems(1).Text

            If Not MysqlDtPath.Rows.Count = 0 Then
                For w As Integer = 0 To MysqlDtPath.Rows.Count - 1
                    idPathName = MysqlDtPath.Rows(w).Item("idPath").ToString()
                    strPathName = MysqlDtPath.Rows(w).Item("strPath").ToString()
                    If idPathWatched = idPathName Then
                        ' Same last-match-wins lookup as the bookmark pass, but it writes into
                        ' slot 5 of the watched layout.
                        watchedItems(q).SubItems(5).Text = strPathName
                    End If
                Next
            End If
            idPathName = Nothing
            strPathName = Nothing
            idPathWatched = Nothing
        Next

        Label1.Text = "Please wait...Creating XML file"
        Label1.Update()

        For r As Integer = 0 To bookmarkItems.Count - 1
            Dim idFileBookmarkTarget, idFileWatchedTarget, idPathWatchedTarget, strPathFilenameWatchedTarget, strPathNameWatchedTarget, playCountWatchedTarget, lastPlayedWatchedTarget As String
            idFileBookmarkTarget = bookmarkItems(r).SubItems(7).Text
            For l As Integer = 0 To watchedItems.Count - 1
                idFileWatchedTarget = watchedItems(l).SubItems(0).Text
                idPathWatchedTarget = watchedItems(l).SubItems(1).Text
                strPathFilenameWatchedTarget = watchedItems(l).SubItems(2).Text
                playCountWatchedTarget = watchedItems(l).SubItems(3).Text
                lastPlayedWatchedTarget = watchedItems(l).SubItems(4).Text
                strPathNameWatchedTarget = watchedItems(l).SubItems(5).Text
                ' When a watched file matches a bookmark by idFile, its count and last-played time
                ' are copied into bookmark slots 8 and 9. Its playCount is then cleared, which
                ' marks it as used for the append pass that follows.
                If idFileBookmarkTarget = idFileWatchedTarget Then
                    bookmarkItems(r).SubItems(8).Text = playCountWatchedTarget
                    bookmarkItems(r).SubItems(9).Text = lastPlayedWatchedTarget
                    watchedItems(l).SubItems(3).Text = Nothing
                End If
            Next
            idFileWatchedTarget = Nothing
            idPathWatchedTarget = Nothing
            strPathFilenameWatchedTarget = Nothing
            playCountWatchedTarget = Nothing
            lastPlayedWatchedTarget = Nothing
            strPathNameWatchedTarget = Nothing
            idFileBookmarkTarget = Nothing
        Next

        For e As Integer = 0 To watchedItems.Count - 1
            Dim idFileItem, idPathItem, filenameItem, playCountItem, lastPlayedItem, strPathItem As String
            idFileItem = watchedItems(e).SubItems(0).Text
            idPathItem = watchedItems(e).SubItems(1).Text
            filenameItem = watchedItems(e).SubItems(2).Text
            playCountItem = watchedItems(e).SubItems(3).Text
            lastPlayedItem = watchedItems(e).SubItems(4).Text
            strPathItem = watchedItems(e).SubItems(5).Text

            ' Only watched items left uncleared by the merge reach this point, so a watched file
            ' already attached to a bookmark is not exported a second time. Appended rows are
            ' mapped into the ten-slot bookmark layout with no time, total time, player or type,
            ' so the XML writer handles both kinds alike.
            If Not playCountItem = Nothing Then
                bookmarkItems.Add(New ListViewItem(New String() {idPathItem, filenameItem, Nothing, Nothing, Nothing, Nothing, strPathItem, idFileItem, playCountItem, lastPlayedItem}))
            End If

            idFileItem = Nothing
            idPathItem = Nothing
            filenameItem = Nothing
            playCountItem = Nothing
            lastPlayedItem = Nothing
            strPathItem = Nothing
        Next

        ' Create XML declaration
        xDec = New XDeclaration("1.0", "utf-8", "yes")

        ' Create bookmarks element
        xDoc = New XDocument(xDec, New XElement("bookmarks", From a As Object In bookmarkItems
                                                             Select New XElement("Path",
                                                                            New XAttribute("LastPlayedWatched", CType(a, ListViewItem).SubItems(9).Text),
                                                                            New XAttribute("playCountWatched", CType(a, ListViewItem).SubItems(8).Text),
                                                                             New XElement("idPath", CType(a, ListViewItem).SubItems(0).Text),
                                                                             New XElement("timeInSeconds", CType(a, ListViewItem).SubItems(2).Text),
                                                                             New XElement("totalTimeInSeconds", CType(a, ListViewItem).SubItems(3).Text),
                                                                             New XElement("player", CType(a, ListViewItem).SubItems(4).Text),
                                                                             New XElement("Filename", CType(a, ListViewItem).SubItems(1).Text),
                                                                             New XElement("PathName", CType(a, ListViewItem).SubItems(6).Text),
                                                                             New XElement("playCount", CType(a, ListViewItem).SubItems(8).Text),
                                                                             New XElement("idFile", CType(a, ListViewItem).SubItems(7).Text),
                                                                             New XElement("type", CType(a, ListViewItem).SubItems(5).Text))))

        Dim now As DateTime = DateTime.Now
        ' The pattern gives a year.month.day_hour.minute.second name. Because d is not
        ' zero-padded, month 3 appears as 03 but day 5 appears as 5, so a name for day 10 sorts
        ' before one for day 5 when listed as text.
        Dim format As String = "yyyy.MM.d_HH.mm.ss" ' add whatever format you want to this string
        ' The name only changes once per second, so two exports in the same second write to the
        ' same file. If Save throws, the method stops before the "done" message. The file goes to
        ' the user's documents folder, which a user without administrator rights can write.
        xDoc.Save(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "bookmarks_" + now.ToString(format) + ".xml"))

        MsgBox("done")

    End Sub
    ''' <summary>
    ''' Performs only the first two passes of ExportDB_0, joining bookmarks to files and then to
    ''' path names. It writes a seven-field layout without idFile or watch data. Element names
    ''' differ from ExportDB_0: idPath is an attribute, the filename goes in idFilename, and
    ''' totalTime, Player and Type are spelled differently, so the two outputs do not share a
    ''' schema.
    ''' </summary>
    Private Sub ExportDB_1()
        Dim xDec As XDeclaration
        Dim xDoc As XDocument
        Dim idFile, idPathBookmark, timeInSecondBookmark, totalTimeInSecondBookmark, playerBookmark, typeBookmark As String
        Dim bookmarkItems As New ArrayList


        If Not MysqlDtBookmark.Rows.Count = 0 Then
            For i As Integer = 0 To MysqlDtBookmark.Rows.Count - 1
                idFile = MysqlDtBookmark.Rows(i).Item("idFile").ToString()
                timeInSecondBookmark = MysqlDtBookmark.Rows(i).Item("timeInSeconds").ToString()
                totalTimeInSecondBookmark = MysqlDtBookmark.Rows(i).Item("totalTimeInSeconds").ToString()
                playerBookmark = MysqlDtBookmark.Rows(i).Item("player").ToString()
                typeBookmark = MysqlDtBookmark.Rows(i).Item("type").ToString()
                If Not MysqlDtFiles.Rows.Count = 0 Then
                    For t As Integer = 0 To MysqlDtFiles.Rows.Count - 1
                        Dim filename, idFileFiles, idPath As String
                        idFileFiles = MysqlDtFiles.Rows(t).Item("idFile").ToString()
                        idPath = MysqlDtFiles.Rows(t).Item("idPath").ToString()
                        filename = MysqlDtFiles.Rows(t).Item("strFilename").ToString()
                        If idFile = idFileFiles Then
                            ' Seven slots: 0 idPath, 1 filename, 2 timeInSeconds, 3
                            ' totalTimeInSeconds, 4 player, 5 type, 6 path name filled by the next
                            ' loop. The join rules are the same as in ExportDB_0: unmatched
                            ' bookmarks are dropped and duplicate file ids yield duplicate items.
                            bookmarkItems.Add(New ListViewItem(New String() {idPath, filename, timeInSecondBookmark, totalTimeInSecondBookmark, playerBookmark, typeBookmark, Nothing}))
                        End If

                    Next
                End If
            Next
        End If

        For it As Integer = 0 To bookmarkItems.Count - 1
            ' As in ExportDB_0, every path row is scanned and the last row with a matching idPath
            ' sets slot 6.
            idPathBookmark = bookmarkItems(it).SubItems(0).Text

            If Not MysqlDtPath.Rows.Count = 0 Then
                For po As Integer = 0 To MysqlDtPath.Rows.Count - 1
                    Dim strPath, idPath As String
                    idPath = MysqlDtPath.Rows(po).Item("idPath").ToString()
                    strPath = MysqlDtPath.Rows(po).Item("strPath").ToString()
                    If idPathBookmark = idPath Then
                        bookmarkItems(it).SubItems(6).Text = strPath
                    End If
                Next
            End If
        Next

        ' Create XML declaration
        xDec = New XDeclaration("1.0", "utf-8", "yes")

        ' Create bookmarks element
        xDoc = New XDocument(xDec, New XElement("bookmarks", From a As Object In bookmarkItems
                                                             Select New XElement("Path",
                                                                            New XAttribute("idPath", CType(a, ListViewItem).SubItems(0).Text),
                                                                              New XElement("idFilename", CType(a, ListViewItem).SubItems(1).Text),
                                                                              New XElement("timeInSeconds", CType(a, ListViewItem).SubItems(2).Text),
                                                                              New XElement("totalTime", CType(a, ListViewItem).SubItems(3).Text),
                                                                              New XElement("Player", CType(a, ListViewItem).SubItems(4).Text),
                                                                              New XElement("Type", CType(a, ListViewItem).SubItems(5).Text),
                                                                              New XElement("PathName", CType(a, ListViewItem).SubItems(6).Text))))

        ' A fixed file name in the user's documents folder, so each run replaces the previous output.
        xDoc.Save(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "bookmarksTEST.xml"))

        ' Shown only after Save returns; an exception from Save ends the method before this line.
        MsgBox("done")

    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        ' The click is passed straight to importBookmarks0, and neither sender nor the event data
        ' is forwarded.
        importBookmarks0()
    End Sub


End Class
