' Exports bookmarks and play history held in three DataTables to an XML file. ExportDB joins
' bookmark rows to file rows by idFile and resolves each folder id to its path through the path
' table. It then merges in play count and last-played time from files that have been played, and
' adds played files that carry no bookmark. The three tables are shared form fields and must be
' filled before ExportDB runs. Each merged entry is a ListViewItem used as a ten-slot row of
' strings, which the final query turns into one filename element.
Imports MySql.Data.MySqlClient
Imports System.Xml
Imports System.Xml.Linq
Imports MySQLDatabase_Final1.CommonFunctions

Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The file table supplies the columns idFile, idPath, strFilename, playCount and lastPlayed;
    ''' the other two tables are read below. ExportDB reads these tables but does not change them.
    ''' </summary>
    Dim MysqlDtFiles As DataTable
    Dim MysqlDtPath As DataTable
    Dim MysqlDtBookmark As DataTable

    Private Sub ExportDB()
        ' Slots are 0 idPath, 1 filename, 2 timeInSeconds, 3 totalTimeInSeconds, 4 player, 5 type,
        ' 6 strPath, 7 idFile, 8 playCount and 9 lastPlayed; slots 6, 8 and 9 start empty and are
        ' filled by the later passes.
        Dim bookmarkItems As New ArrayList
        If MysqlDtBookmark.Rows.Count <> 0 Then
            For myCount = 0 To MysqlDtBookmark.Rows.Count - 1
                Dim idFileDtBookmark As String = MysqlDtBookmark.Rows.Item(myCount)("idFile").ToString
                Dim timeInSecondsDtBookmark As String = MysqlDtBookmark.Rows.Item(myCount)("timeInSeconds").ToString
                Dim totalTimeInSecondsBookmark As String = MysqlDtBookmark.Rows.Item(myCount)("totalTimeInSeconds").ToString
                Dim playerDtBookmark As String = MysqlDtBookmark.Rows.Item(myCount)("player").ToString
                Dim typeDtBookmark As String = MysqlDtBookmark.Rows.Item(myCount)("type").ToString
                If MysqlDtFiles.Rows.Count <> 0 Then
                    For myCount2 = 0 To MysqlDtFiles.Rows.Count - 1
                        Dim idFileDtFiles As String = MysqlDtFiles.Rows.Item(myCount2)("idFile").ToString
                        Dim idPathDtFiles As String = MysqlDtFiles.Rows.Item(myCount2)("idPath").ToString
                        Dim strFilenameDtFiles As String = MysqlDtFiles.Rows.Item(myCount2)("strFilename").ToString
                        ' This nested scan works as a join. A bookmark with no matching file row
                        ' yields no entry, and each matching file row yields one entry, so several
                        ' bookmarks on one file give several entries.
                        If idFileDtBookmark = idFileDtFiles Then
                            bookmarkItems.Add(New ListViewItem(New String() {idPathDtFiles, strFilenameDtFiles, timeInSecondsDtBookmark, totalTimeInSecondsBookmark, playerDtBookmark, typeDtBookmark, Nothing, idFileDtBookmark, Nothing, Nothing}))
                        End If
                    Next
                End If
            Next
        End If
        For x As Integer = 0 To bookmarkItems.Count - 1
            Dim itemIdPath As String = bookmarkItems.Item(x).SubItems(0).Text
            If MysqlDtPath.Rows.Count <> 0 Then
                For count = 0 To MysqlDtPath.Rows.Count - 1
                    Dim idPath As String = MysqlDtPath.Rows.Item(count)("idPath").ToString
                    Dim strPath2 As String = MysqlDtPath.Rows.Item(count)("strPath").ToString
                    ' The scan does not stop at a match, so if two path rows share an idPath the
                    ' last one wins; if there is no match, slot 6 stays empty.
                    If itemIdPath = idPath Then
                        bookmarkItems.Item(x).SubItems(6).Text = strPath2
                    End If
                Next
            End If
        Next
        Dim watchedItems As New ArrayList

        If MysqlDtFiles.Rows.Count <> 0 Then
            For myCount = 0 To MysqlDtFiles.Rows.Count - 1
                Dim idFileDtFiles As String = MysqlDtFiles.Rows.Item(myCount)("idFile").ToString
                Dim idPathDtFiles As String = MysqlDtFiles.Rows.Item(myCount)("idPath").ToString
                Dim strFilenameDtFiles As String = MysqlDtFiles.Rows.Item(myCount)("strFilename").ToString
                Dim playCountDtFiles As String = MysqlDtFiles.Rows.Item(myCount)("playCount").ToString
                Dim lastPlayedDtFiles As String = MysqlDtFiles.Rows.Item(myCount)("lastPlayed").ToString
                ' VB compares a string with Nothing as it would with an empty string, and
                ' DBNull.ToString returns an empty string, so files whose playCount is null are
                ' left out.
                If playCountDtFiles <> Nothing Then
                    ' Slots are 0 idFile, 1 idPath, 2 filename, 3 playCount, 4 lastPlayed and 5
                    ' strPath, which is filled below.
                    watchedItems.Add(New ListViewItem(New String() {idFileDtFiles, idPathDtFiles, strFilenameDtFiles, playCountDtFiles, lastPlayedDtFiles, Nothing}))
                End If
            Next
        End If

        For x As Integer = 0 To watchedItems.Count - 1
            Dim idPath As String = watchedItems.Item(x).SubItems(1).Text
            If MysqlDtPath.Rows.Count <> 0 Then
                For count = 0 To MysqlDtPath.Rows.Count - 1
                    Dim idPath2 As String = MysqlDtPath.Rows.Item(count)("idPath").ToString
                    Dim strPath2 As String = MysqlDtPath.Rows.Item(count)("strPath").ToString
                    If idPath = idPath2 Then
                        watchedItems.Item(x).SubItems(5).Text = strPath2
                    End If
                Next
            End If
        Next

        ' A VB For loop reads its upper bound once, so entries appended inside this loop are not
        ' revisited by it. It runs once even with no bookmarks, so that watched files are still
        ' appended, each once: on the first pass, when no entry has its idFile yet.
        For count = 0 To Math.Max(bookmarkItems.Count, 1) - 1
            ' With no bookmarks there is no entry to read, so idFile1 is Nothing and the pass
            ' serves to append watched files.
            Dim idFile1 As String = If(bookmarkItems.Count = 0, Nothing, bookmarkItems.Item(count).SubItems(7).Text)
            For count2 = 0 To watchedItems.Count - 1
                Dim idFile2 As String = watchedItems.Item(count2).SubItems(0).Text
                Dim idPath2 As String = watchedItems.Item(count2).SubItems(1).Text
                Dim strFilename2 As String = watchedItems.Item(count2).SubItems(2).Text
                Dim playCount As String = watchedItems.Item(count2).SubItems(3).Text
                Dim lastPlayed As String = watchedItems.Item(count2).SubItems(4).Text
                Dim strPath As String = watchedItems.Item(count2).SubItems(5).Text
                If idFile1 = idFile2 Then
                    ' Every bookmark entry for the same file receives the play data, since the
                    ' outer loop visits each one.
                    bookmarkItems.Item(count).SubItems(8).Text = playCount
                    bookmarkItems.Item(count).SubItems(9).Text = lastPlayed
                ElseIf count = 0 AndAlso Not bookmarkItems.Cast(Of ListViewItem).Any(Function(i) i.SubItems(7).Text = idFile2) Then
                    bookmarkItems.Add(New ListViewItem(New String() {idPath2, strFilename2, Nothing, Nothing, Nothing, Nothing, strPath, idFile2, playCount, lastPlayed}))
                End If
            Next
        Next

        ' Builds a root bookmarks element with one filename element per entry, taking its
        ' attributes from slots 6, 1, 9, 8 and 0, plus a single bookmark child built from slots 2
        ' to 5.
        Dim XDocNew As New XDocument(New XDeclaration("1.0", "utf-8", "yes"),
              New XElement("bookmarks",
                        From item In bookmarkItems
                        Select New XElement("filename",
                        New XAttribute("path", item.SubItems.Item(6).Text),
                        New XAttribute("filename", item.SubItems.Item(1).Text),
                        New XAttribute("LastPlayed", item.SubItems.Item(9).Text),
                        New XAttribute("playCount", item.SubItems.Item(8).Text),
                        New XAttribute("folder", item.SubItems.Item(0).Text),
                        New XElement("bookmark",
                                    New XAttribute("timeInSeconds", item.SubItems.Item(2).Text),
                                    New XAttribute("totalTimeInSeconds", item.SubItems.Item(3).Text),
                                    New XAttribute("player", item.SubItems.Item(4).Text),
                                    New XAttribute("type", item.SubItems.Item(5).Text)
                    ))))

        ' The name has one-second resolution, so two exports in the same second share a file name
        ' and the later Save replaces the earlier file. The file goes to the user's documents
        ' folder, which a user without administrator rights can write (the drive root is denied).
        Dim dt As DateTime = DateTime.Now
        ' Month, hour, minute and second are zero-padded but the day is not, so the fifth day of a
        ' month appears as .5_ in the name.
        Dim format As String = "yyyy.MM.d_HH.mm.ss"
        XDocNew.Save(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "bookmarks_" & dt.ToString(format) & ".xml"))
        MsgBox("done")
    End Sub

End Class
