Imports MySql.Data.MySqlClient
Imports System.IO
Imports System.Drawing
Imports System.Xml
Imports System.Data.SQLite
Imports System.Drawing.Image
Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form

    Dim MysqlDtEpisode As DataTable
    Dim MysqlDtActors As DataTable
    Dim MysqlDtActorLinkMovie As DataTable
    Dim imgDtTextures As DataTable

    ''' <summary>
    ''' Reads C:\bookmarks.xml and resolves each bookmark to a file id, then to a movie or episode
    ''' id, and reports each result in a message box. The MySQL tables must already be loaded.
    ''' </summary>
    Private Sub importBookmarks1()
        Dim posix As String

        Dim toCheck As String
        Dim infoID1 As String
        Dim posixID As String
        Dim ID As String
        Dim bookMarklist As New ArrayList
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim m As Integer
        Dim n As Integer


        ''load xml file and put items into a list
        Dim htmlDoc As New XmlDocument
        htmlDoc.Load("C:\bookmarks.xml")
        ' Each item must have all six child elements. A missing one makes SelectSingleNode return
        ' Nothing, and reading InnerText then throws.
        Dim linkNodes As XmlNodeList = htmlDoc.SelectNodes("bookmarks/item")
        For Each linkNode As XmlNode In linkNodes
            Dim PosixFile As String = linkNode.SelectSingleNode("name").InnerText
            Dim videoPath As String = linkNode.SelectSingleNode("path").InnerText
            Dim videoStartTime As String = linkNode.SelectSingleNode("timeinseconds").InnerText
            Dim SQLvideoStopTime As String = linkNode.SelectSingleNode("totaltimeinseconds").InnerText
            Dim PlayerName As String = linkNode.SelectSingleNode("player").InnerText
            Dim videoType As String = linkNode.SelectSingleNode("type").InnerText
            ' Column layout: 0 name, 1 path, 2 start seconds, 3 total seconds, 4 player, 5 type, 6
            ' idFile, 7 idPath, 8 idMovie or idEpisode. The last three are filled by the passes
            ' below.
            bookMarklist.Add(New ListViewItem(New String() {PosixFile, videoPath, videoStartTime, SQLvideoStopTime, PlayerName, videoType, Nothing, Nothing, Nothing}))


        Next


        For i = 0 To bookMarklist.Count - 1


            toCheck = bookMarklist(i).SubItems(0).Text
            ' DVD bookmarks are skipped here because their file is found through the folder in the
            ' next two passes.
            If Not toCheck.Contains("VIDEO_TS.IFO") Then

                If Not MysqlDtFiles.Rows.Count = 0 Then
                    For j = 0 To MysqlDtFiles.Rows.Count - 1

                        posix = MysqlDtFiles.Rows(j)("strFilename").ToString
                        ID = MysqlDtFiles.Rows(j)("idFile").ToString
                        ' The loop does not stop at a hit, so if names repeat, the last matching
                        ' row wins.
                        If toCheck = posix Then
                            bookMarklist(i).SubItems(6).Text = ID

                        End If


                    Next
                End If

            End If

        Next


        For k = 0 To bookMarklist.Count - 1

            toCheck = bookMarklist(k).SubItems(0).Text
            Dim videoPath1 As String = bookMarklist(k).SubItems(1).Text

            ' The path must contain "/VIDEO_TS", otherwise vtsl is -1 and Substring throws.
            ' Example: "/dvd/Movie/VIDEO_TS/VIDEO_TS.IFO" gives ppm 4 and trimmedtoshow
            ' "Movie/VIDEO_TS/", the end of the DVD's folder path without the file name.
            If toCheck.LastIndexOf("VIDEO_TS.IFO") <> -1 Then
                Dim ll As Integer = videoPath1.Length
                Dim vtsl As Integer = videoPath1.IndexOf("/VIDEO_TS")
                Dim trimmedpath As String = videoPath1.Substring(0, vtsl)
                Dim ppm As Integer = trimmedpath.LastIndexOf("/")
                Dim trimmedtoshow As String = trimmedpath.Substring(ppm + 1) & "/VIDEO_TS/"

                If Not MysqlDtPath.Rows.Count = 0 Then
                    For m = 0 To MysqlDtPath.Rows.Count - 1
                        posix = MysqlDtPath.Rows(m)("strPath").ToString
                        posixID = MysqlDtPath.Rows(m)("idPath").ToString

                        ' This is a substring match, not equality, and a later matching path
                        ' overwrites an earlier one.
                        If posix.Contains(trimmedtoshow) Then
                            bookMarklist(k).SubItems(7).Text = posixID

                        End If

                    Next


                End If


            End If

        Next

        For n = 0 To bookMarklist.Count - 1

            toCheck = bookMarklist(n).SubItems(0).Text
            infoID1 = bookMarklist(n).SubItems(7).Text

            ' In a VB string comparison an empty string equals Nothing, so only bookmarks that
            ' received an idPath pass.
            If infoID1 <> Nothing Then
                If Not MysqlDtFiles.Rows.Count = 0 Then
                    For q = 0 To MysqlDtFiles.Rows.Count - 1
                        posixID = MysqlDtFiles.Rows(q)("idPath").ToString
                        ID = MysqlDtFiles.Rows(q)("idFile").ToString
                        If infoID1 = posixID Then
                            bookMarklist(n).SubItems(6).Text = ID

                        End If

                    Next
                End If



            End If

        Next

        For n = 0 To bookMarklist.Count - 1


            infoID1 = bookMarklist(n).SubItems(6).Text


            If Not MysqlDtMovies.Rows.Count = 0 Then
                For q = 0 To MysqlDtMovies.Rows.Count - 1

                    posixID = MysqlDtMovies.Rows(q)("idFile").ToString
                    ID = MysqlDtMovies.Rows(q)("idMovie").ToString
                    If infoID1 = posixID Then
                        bookMarklist(n).SubItems(8).Text = ID

                    End If

                Next
            End If

        Next

        ' This pass runs after the movie pass, so an episode match overwrites a movie id in column
        ' 8.
        For n = 0 To bookMarklist.Count - 1


            infoID1 = bookMarklist(n).SubItems(6).Text


            If Not MysqlDtEpisode.Rows.Count = 0 Then
                For q = 0 To MysqlDtEpisode.Rows.Count - 1

                    posixID = MysqlDtEpisode.Rows(q)("idFile").ToString
                    ID = MysqlDtEpisode.Rows(q)("idEpisode").ToString
                    If infoID1 = posixID Then
                        bookMarklist(n).SubItems(8).Text = ID

                    End If

                Next
            End If

        Next

        For n = 0 To bookMarklist.Count - 1


            MsgBox(bookMarklist(n).SubItems(6).Text & "===" & bookMarklist(n).SubItems(8).Text & "===" & bookMarklist(n).SubItems(0).Text)
        Next
        MsgBox("done")



    End Sub


    ''' <summary>
    ''' Fills the detail labels and the cover for each selected movie. The ListView Tag must hold
    ''' the idMovie.
    ''' </summary>
    Private Sub getMovieInfo()
        ' The c00, c11 and c22 columns are read as title, runtime in seconds and file path;
        ' play count and last played come from the movie's files row.
        Dim ms = From dtMovies As DataRow In MysqlDtMovies.Rows
                 Join dtFiles As DataRow In MysqlDtFiles.Rows On dtMovies("idFile").ToString Equals dtFiles("idFile").ToString
                 Select idMovie = dtMovies("idMovie"), _
                 playcount = dtFiles("playCount").ToString, _
                 lastPlayed = dtFiles("lastPlayed").ToString, _
                 idFile = dtMovies("idFile"), _
                 strTitle = dtMovies("c00"), _
                 runtime = dtMovies("c11").ToString, _
                 strPath = dtMovies("c22"), _
                 idSet = dtMovies("idSet")
        Dim actors = From dtActors As DataRow In MysqlDtActors.Rows
                     Select idActor = dtActors("idActor"), strActor = dtActors("strActor")
        Dim actorLinks = From dtActorLink As DataRow In MysqlDtActorLinkMovie.Rows
                         Select idMovie = dtActorLink("idMovie"), idActor = dtActorLink("idActor")
        Dim textures = From dtTexture As DataRow In imgDtTextures.Rows
                       Select url = dtTexture("url"), cachedurl = dtTexture("cachedurl")
        Dim sets = From dtSets As DataRow In MysqlDtSets.Rows
                   Select idSet = dtSets("idSet"), strSet = dtSets("strSet")
        ' This is an inner join, so movies whose idSet has no set row are dropped, and rs14 is
        ' then Nothing.
        Dim movieSets = From dtMovies In ms
                        Join dtSets In sets On dtMovies.idSet Equals dtSets.idSet
                        Select dtMovies.idMovie, dtSets.strSet

        Dim SelItems = Me.ListView1.SelectedItems

        For Each itm In SelItems
            Dim j As String = itm.tag 'get the MAIN from the listview so we can use it to find it's covers and art
            ' Every field is cleared first so values from a previously selected movie don't stay
            ' visible when data is missing.
            PictureBox1.Image = Nothing
            Label14.Text = Nothing
            Label13.Text = Nothing
            Label12.Text = Nothing
            Label3.Text = Nothing
            Label4.Text = Nothing
            Label9.Text = Nothing
            Label2.Text = Nothing
            Label5.Text = Nothing
            Label9.Text = Nothing
            Label6.Text = Nothing
            Label16.Text = Nothing
            Label6.Text = "Cast"
            Label10.Text = "Director"
            Label8.Text = "Genres"
            Label15.Text = "Set"

            Dim rs4 = From dtActorLink In actorLinks _
                  Where dtActorLink.idMovie = j _
                  Select New With {.idActor = dtActorLink.idActor}

            Dim rs5 = From itmActorLink In rs4 _
                      Join dtActor In actors On itmActorLink.idActor _
                      Equals dtActor.idActor _
                      Select dtActor.strActor
            ' With no actors this gives an empty string.
            Dim rs8 = String.Join(" / ", rs5)

            If rs8 Is Nothing Then
                Me.Label9.Text = Nothing
            Else
                Me.Label9.Text = rs8
            End If

            ' SingleOrDefault throws if two movie rows share the same idMovie.
            Dim rs1 = (From ms1 In ms
                       Where ms1.idMovie = j
                       Select ms1.idMovie).SingleOrDefault

            If rs1 Is Nothing Then
                Me.Label14.Text = Nothing
            Else
                Me.Label14.Text = rs1
            End If

            Dim rs2 = (From ms1 In ms
                       Where ms1.idMovie = j
                       Select ms1.lastPlayed).SingleOrDefault
            If rs2 Is Nothing Then
                Me.Label13.Text = Nothing
            Else
                Me.Label13.Text = rs2
            End If

            Dim rs3 = (From ms1 In ms
                       Where ms1.idMovie = j
                       Select ms1.playcount).SingleOrDefault

            If rs3 Is Nothing Then
                Me.Label12.Text = Nothing
            Else
                Me.Label12.Text = rs3
            End If

            Dim tt = (From ms1 In ms
                      Where ms1.idMovie = j
                      Select ms1.runtime).SingleOrDefault

            Dim hours As Integer = 60 ^ 2
            Dim minutes As Integer = 60
            ' Runtime is in seconds and is rounded, not truncated. 5400 shows "90 minutes", and
            ' 5490 (91.5) rounds to even and shows "92 minutes".
            Dim Minutesleft As Integer = CInt(Val(tt) / minutes)
            Dim hoursLeft As Integer = Minutesleft / 60
            Dim minutesShow As Integer = hoursLeft * 60
            Dim SecondsShow As Integer = Minutesleft - minutesShow


            If tt = Nothing Then
                Label3.Text = Nothing
            Else
                Me.Label3.Text = Minutesleft & " minutes"
            End If

            Dim rs10 = (From ms2 In ms
                        Where ms2.idMovie = j
                        Select ms2.playcount).SingleOrDefault


            If rs10 Is Nothing Then
                Me.Label4.Text = Nothing
            Else
                Me.Label4.Text = rs10.ToString
            End If

            Dim rs11 = (From ms2 In ms
                        Where ms2.idMovie = j
                        Select ms2.idSet).SingleOrDefault


            If rs11 Is Nothing Then
                Me.Label2.Text = Nothing
            Else
                Me.Label2.Text = rs11.ToString
            End If

            Dim rs12 = (From ms2 In ms
                        Where ms2.idMovie = j
                        Select ms2.idFile).SingleOrDefault


            If rs12 Is Nothing Then
                Me.Label5.Text = Nothing
            Else
                Me.Label5.Text = rs12.ToString
            End If

            Dim folder As String = (From ms2 In ms
                                    Where ms2.idMovie = j
                                    Select ms2.strPath).SingleOrDefault
            Label1.Text = folder
            ' Update repaints the path label before the thumbnail lookup below.
            Label1.Update()

            ' The path needs at least two "/" or "\" characters, otherwise a Substring call gets -1
            ' and throws. Example: "/movies/Alien (1979)/Alien.mkv" gives folderPath "/movies/Alien
            ' (1979)" and FullFolderName "/movies/Alien (1979)/Alien (1979).tbn".
            Dim lastSlashPosition = folder.LastIndexOfAny("/\".ToCharArray)
            Dim folderPath As String = folder.Substring(0, lastSlashPosition)
            Dim folderlength As Integer = folderPath.Length
            Dim SecondlastSlashPosition = folderPath.LastIndexOfAny("/\".ToCharArray)

            Dim Movinggfolder As String = folderPath.Substring(SecondlastSlashPosition, folderlength - SecondlastSlashPosition).Trim()
            Dim FullFolderName As String = folderPath + Movinggfolder + ".tbn"

            For Each texture In textures
                If texture.url.ToString().Contains(FullFolderName) Then
                    ' Single throws unless exactly one texture url contains FullFolderName.
                    Dim imgSTR As String = (From tx In textures
                                            Where tx.url.ToString().Contains(FullFolderName)
                                            Select tx.cachedurl).Single

                    If imgSTR.Length > 0 Then
                        Dim ApplicationDataFolder As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
                        ' The cached url uses "/" and is turned into a path under the Thumbnails
                        ' folder of the media center's userdata.
                        Dim MainFolder As String = Path.Combine(xbmcUserdataFolder(), "Thumbnails", imgSTR.ToString().Replace("/", Path.DirectorySeparatorChar))

                        ' If the cached file is missing, the picture stays cleared.
                        If File.Exists(MainFolder) Then
                            AutosizeImage(MainFolder, Me.PictureBox1, PictureBoxSizeMode.CenterImage)
                        End If

                    Else
                        PictureBox1.Image = Nothing
                    End If
                End If
            Next

            Dim rs14 = (From ms1 In movieSets
                        Where ms1.idMovie = j
                        Select ms1.strSet).SingleOrDefault

            If rs14 Is Nothing Then
                Me.Label16.Text = Nothing
            Else
                Me.Label16.Text = rs14.ToString
            End If

        Next
    End Sub 'get movie info from mysql table and put it in the top right screen.

End Class
