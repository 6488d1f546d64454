' Part of the MenuStrip form that links bookmark entries read from an XML file to media library
' ids, and shows details for the movies selected in ListView1. Both methods read form-level
' DataTables, which must be filled before either method runs. importBookmarks1 holds each bookmark
' in a ListViewItem and fills its spare subitems in five passes. The passes map a file name to an
' idFile, a DVD folder to an idPath and then an idFile, and an idFile to a movie or episode id.
' getMovieInfo builds LINQ joins over the same tables, then for each selected item fills the
' labels, the thumbnail and the set name.
Imports MySql.Data.MySqlClient
Imports System.IO
Imports System.Drawing
Imports System.Xml
Imports System.Data.SQLite
Imports System.Drawing.Image
Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Form-level tables read by the two methods below, together with the files, path, movies and
    ''' sets tables. They are filled outside these methods, so they must be loaded first; otherwise
    ''' reading Rows on Nothing throws.
    ''' </summary>
    Dim MysqlDtEpisode As DataTable
    Dim MysqlDtActors As DataTable
    Dim MysqlDtActorLinkMovie As DataTable
    ''' <summary>
    ''' Rows need url and cachedurl columns. getMovieInfo matches url against a movie's .tbn path
    ''' and uses cachedurl to find the cached image file.
    ''' </summary>
    Dim imgDtTextures As DataTable

    ''' <summary>
    ''' Resolves each bookmark to library ids in five passes that must run in this order, because
    ''' each pass reads subitems an earlier one filled: 6 is idFile, 7 is idPath, 8 is the movie or
    ''' episode id. The results are only shown in message boxes.
    ''' </summary>
    Private Sub importBookmarks1()
        Dim storedName As String

        Dim bookmarkFile As String
        Dim bookmarkId As String
        Dim matchId As String
        Dim foundId As String
        Dim bookmarks As New ArrayList
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim m As Integer
        Dim n As Integer


        ''load xml file and put items into a list
        Dim xmlDoc As New XmlDocument
        ' The path is fixed, and Load throws if the file is missing or is not well-formed XML.
        xmlDoc.Load("C:\bookmarks.xml")
        Dim itemNodes As XmlNodeList = xmlDoc.SelectNodes("bookmarks/item")
        For Each itemNode As XmlNode In itemNodes
            ' SelectSingleNode returns Nothing for a missing child, so each item needs all six
            ' elements or InnerText throws.
            Dim fileName As String = itemNode.SelectSingleNode("name").InnerText
            Dim videoPath As String = itemNode.SelectSingleNode("path").InnerText
            Dim videoStartTime As String = itemNode.SelectSingleNode("timeinseconds").InnerText
            Dim videoTotalTime As String = itemNode.SelectSingleNode("totaltimeinseconds").InnerText
            Dim PlayerName As String = itemNode.SelectSingleNode("player").InnerText
            Dim videoType As String = itemNode.SelectSingleNode("type").InnerText
            ' Subitems 6 to 8 start empty and are filled by the passes below.
            bookmarks.Add(New ListViewItem(New String() {fileName, videoPath, videoStartTime, videoTotalTime, PlayerName, videoType, Nothing, Nothing, Nothing}))


        Next


        For i = 0 To bookmarks.Count - 1


            bookmarkFile = bookmarks(i).SubItems(0).Text
            ' Pass 1: DVD bookmarks are skipped here, since their file name doesn't identify the
            ' disc. The others must match strFilename exactly, and if several rows match, the last
            ' row's idFile wins.
            If Not bookmarkFile.Contains("VIDEO_TS.IFO") Then

                If Not MysqlDtFiles.Rows.Count = 0 Then
                    For j = 0 To MysqlDtFiles.Rows.Count - 1

                        storedName = MysqlDtFiles.Rows(j)("strFilename").ToString
                        foundId = MysqlDtFiles.Rows(j)("idFile").ToString
                        If bookmarkFile = storedName Then
                            bookmarks(i).SubItems(6).Text = foundId

                        End If


                    Next
                End If

            End If

        Next


        ' Pass 2: only DVD bookmarks get an idPath, found by a substring match on the folder tail.
        ' A later path row that contains the same tail overwrites an earlier match.
        For k = 0 To bookmarks.Count - 1

            bookmarkFile = bookmarks(k).SubItems(0).Text
            Dim bookmarkPath As String = bookmarks(k).SubItems(1).Text

            ' The path must contain "/VIDEO_TS", otherwise videoTsIndex is -1 and Substring throws.
            ' Example: "/dvd/Movie/VIDEO_TS/VIDEO_TS.IFO" gives lastSlash 4 and dvdFolderTail
            ' "Movie/VIDEO_TS/", the end of the DVD's folder path without the file name.
            If bookmarkFile.LastIndexOf("VIDEO_TS.IFO") <> -1 Then
                Dim videoTsIndex As Integer = bookmarkPath.IndexOf("/VIDEO_TS")
                Dim dvdFolderPath As String = bookmarkPath.Substring(0, videoTsIndex)
                Dim lastSlash As Integer = dvdFolderPath.LastIndexOf("/")
                Dim dvdFolderTail As String = dvdFolderPath.Substring(lastSlash + 1) & "/VIDEO_TS/"

                If Not MysqlDtPath.Rows.Count = 0 Then
                    For m = 0 To MysqlDtPath.Rows.Count - 1
                        storedName = MysqlDtPath.Rows(m)("strPath").ToString
                        matchId = MysqlDtPath.Rows(m)("idPath").ToString

                        If storedName.Contains(dvdFolderTail) Then
                            bookmarks(k).SubItems(7).Text = matchId

                        End If

                    Next


                End If


            End If

        Next

        ' Pass 3: VB string comparison treats Nothing and an empty string alike, so only bookmarks
        ' given an idPath in pass 2 enter here. Any file row under that path sets the idFile, and
        ' the last such row wins.
        For n = 0 To bookmarks.Count - 1

            bookmarkFile = bookmarks(n).SubItems(0).Text
            bookmarkId = bookmarks(n).SubItems(7).Text

            If bookmarkId <> Nothing Then
                If Not MysqlDtFiles.Rows.Count = 0 Then
                    For q = 0 To MysqlDtFiles.Rows.Count - 1
                        matchId = MysqlDtFiles.Rows(q)("idPath").ToString
                        foundId = MysqlDtFiles.Rows(q)("idFile").ToString
                        If bookmarkId = matchId Then
                            bookmarks(n).SubItems(6).Text = foundId

                        End If

                    Next
                End If



            End If

        Next

        For n = 0 To bookmarks.Count - 1


            bookmarkId = bookmarks(n).SubItems(6).Text


            If Not MysqlDtMovies.Rows.Count = 0 Then
                For q = 0 To MysqlDtMovies.Rows.Count - 1

                    matchId = MysqlDtMovies.Rows(q)("idFile").ToString
                    foundId = MysqlDtMovies.Rows(q)("idMovie").ToString
                    If bookmarkId = matchId Then
                        bookmarks(n).SubItems(8).Text = foundId

                    End If

                Next
            End If

        Next

        ' Pass 5 writes into the same subitem as pass 4 and runs after it, so if an idFile appears
        ' in both tables, the episode id replaces the movie id.
        For n = 0 To bookmarks.Count - 1


            bookmarkId = bookmarks(n).SubItems(6).Text


            If Not MysqlDtEpisode.Rows.Count = 0 Then
                For q = 0 To MysqlDtEpisode.Rows.Count - 1

                    matchId = MysqlDtEpisode.Rows(q)("idFile").ToString
                    foundId = MysqlDtEpisode.Rows(q)("idEpisode").ToString
                    If bookmarkId = matchId Then
                        bookmarks(n).SubItems(8).Text = foundId

                    End If

                Next
            End If

        Next

        For n = 0 To bookmarks.Count - 1


            ' Shows the idFile, the movie or episode id and the name for each bookmark; nothing is
            ' written back to any table.
            MsgBox(bookmarks(n).SubItems(6).Text & "===" & bookmarks(n).SubItems(8).Text & "===" & bookmarks(n).SubItems(0).Text)
        Next
        MsgBox("done")



    End Sub


    ''' <summary>
    ''' Fills the detail labels, the picture and the set name for each item selected in ListView1.
    ''' The queries are built once, but they are deferred, so they rerun over the DataTables each
    ''' time the loop enumerates them.
    ''' </summary>
    Private Sub getMovieInfo()
        ' The c00, c11 and c22 columns are read as title, runtime in seconds and file path;
        ' play count and last played come from the movie's files row.
        Dim moviesWithFiles = From dtMovies As DataRow In MysqlDtMovies.Rows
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
        ' This is an inner join, so movies whose idSet has no set row are dropped, and setName is
        ' then Nothing.
        Dim movieSets = From dtMovies In moviesWithFiles
                        Join dtSets In sets On dtMovies.idSet Equals dtSets.idSet
                        Select dtMovies.idMovie, dtSets.strSet

        ' With several items selected, each pass overwrites the same labels, so the details of the
        ' last selected item stay on screen.
        Dim SelItems = Me.ListView1.SelectedItems

        For Each itm In SelItems
            ' The Tag is compared with idMovie values from the tables, so it must hold the movie's
            ' idMovie.
            Dim movieId As String = itm.tag 'get the MAIN from the listview so we can use it to find it's covers and art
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

            ' Cast: the link rows for this movie, joined to actor names, in the order of the link
            ' table.
            Dim actorIds = From dtActorLink In actorLinks _
                  Where dtActorLink.idMovie = movieId _
                  Select New With {.idActor = dtActorLink.idActor}

            Dim actorNames = From itmActorLink In actorIds _
                      Join dtActor In actors On itmActorLink.idActor _
                      Equals dtActor.idActor _
                      Select dtActor.strActor
            ' Names are joined with " / ", for example "A / B"; a movie with no actors gives an
            ' empty string.
            Dim castText = String.Join(" / ", actorNames)

            If castText Is Nothing Then
                Me.Label9.Text = Nothing
            Else
                Me.Label9.Text = castText
            End If

            ' Each lookup below filters the joined movie and file rows by this id. SingleOrDefault
            ' gives Nothing when the movie has no file row, and throws if more than one joined row
            ' matches.
            Dim idMovieValue = (From movie In moviesWithFiles
                       Where movie.idMovie = movieId
                       Select movie.idMovie).SingleOrDefault

            If idMovieValue Is Nothing Then
                Me.Label14.Text = Nothing
            Else
                Me.Label14.Text = idMovieValue
            End If

            Dim lastPlayedValue = (From movie In moviesWithFiles
                       Where movie.idMovie = movieId
                       Select movie.lastPlayed).SingleOrDefault
            If lastPlayedValue Is Nothing Then
                Me.Label13.Text = Nothing
            Else
                Me.Label13.Text = lastPlayedValue
            End If

            Dim playCountValue = (From movie In moviesWithFiles
                       Where movie.idMovie = movieId
                       Select movie.playcount).SingleOrDefault

            If playCountValue Is Nothing Then
                Me.Label12.Text = Nothing
            Else
                Me.Label12.Text = playCountValue
            End If

            Dim runtimeSeconds = (From movie In moviesWithFiles
                      Where movie.idMovie = movieId
                      Select movie.runtime).SingleOrDefault

            Dim secondsPerMinute As Integer = 60
            ' Val reads the leading digits, and CInt rounds halves to even: "5400" gives 90,
            ' "5430" gives 90.5 and then 90, and "5490" gives 91.5 and then 92.
            Dim runtimeMinutes As Integer = CInt(Val(runtimeSeconds) / secondsPerMinute)


            ' A Nothing or empty runtime leaves the label blank instead of showing "0 minutes".
            If runtimeSeconds = Nothing Then
                Label3.Text = Nothing
            Else
                Me.Label3.Text = runtimeMinutes & " minutes"
            End If

            ' The same play count as Label12, shown again in Label4.
            Dim playCountAgain = (From movie In moviesWithFiles
                        Where movie.idMovie = movieId
                        Select movie.playcount).SingleOrDefault


            If playCountAgain Is Nothing Then
                Me.Label4.Text = Nothing
            Else
                Me.Label4.Text = playCountAgain.ToString
            End If

            Dim idSetValue = (From movie In moviesWithFiles
                        Where movie.idMovie = movieId
                        Select movie.idSet).SingleOrDefault


            If idSetValue Is Nothing Then
                Me.Label2.Text = Nothing
            Else
                Me.Label2.Text = idSetValue.ToString
            End If

            Dim idFileValue = (From movie In moviesWithFiles
                        Where movie.idMovie = movieId
                        Select movie.idFile).SingleOrDefault


            If idFileValue Is Nothing Then
                Me.Label5.Text = Nothing
            Else
                Me.Label5.Text = idFileValue.ToString
            End If

            Dim moviePath As String = (From movie In moviesWithFiles
                                    Where movie.idMovie = movieId
                                    Select movie.strPath).SingleOrDefault
            ' Update repaints the label at once, before the thumbnail work below.
            Label1.Text = moviePath
            Label1.Update()

            ' The path needs at least two "/" or "\" characters, otherwise a Substring call gets -1
            ' and throws. Example: "/movies/Alien (1979)/Alien.mkv" gives folderPath "/movies/Alien
            ' (1979)" and thumbnailPath "/movies/Alien (1979)/Alien (1979).tbn".
            Dim lastSlashPosition = moviePath.LastIndexOfAny("/\".ToCharArray)
            Dim folderPath As String = moviePath.Substring(0, lastSlashPosition)
            Dim folderlength As Integer = folderPath.Length
            Dim SecondlastSlashPosition = folderPath.LastIndexOfAny("/\".ToCharArray)

            ' Substring keeps the leading separator, as in "/Alien (1979)", so appending it to
            ' folderPath gives the folder plus file name without adding another separator.
            Dim movieFolderName As String = folderPath.Substring(SecondlastSlashPosition, folderlength - SecondlastSlashPosition).Trim()
            Dim thumbnailPath As String = folderPath + movieFolderName + ".tbn"

            ' Every texture whose url contains the .tbn path triggers the lookup and loads the
            ' image again.
            For Each texture In textures
                If texture.url.ToString().Contains(thumbnailPath) Then
                    ' Single throws unless exactly one texture url contains thumbnailPath.
                    Dim cachedFile As String = (From tx In textures
                                            Where tx.url.ToString().Contains(thumbnailPath)
                                            Select tx.cachedurl).Single

                    ' An empty cached url clears the picture. A cached file that doesn't exist
                    ' leaves the picture as it was cleared at the top of the loop.
                    If cachedFile.Length > 0 Then
                        ' The cached url uses "/" and is turned into a path under the Thumbnails
                        ' folder of the media center's userdata.
                        Dim thumbnailFile As String = Path.Combine(xbmcUserdataFolder(), "Thumbnails", cachedFile.ToString().Replace("/", Path.DirectorySeparatorChar))

                        If File.Exists(thumbnailFile) Then
                            AutosizeImage(thumbnailFile, Me.PictureBox1, PictureBoxSizeMode.CenterImage)
                        End If

                    Else
                        PictureBox1.Image = Nothing
                    End If
                End If
            Next

            ' Uses the inner-joined set list, so a movie without a matching set row gets Nothing
            ' and an empty label.
            Dim setName = (From movieSet In movieSets
                        Where movieSet.idMovie = movieId
                        Select movieSet.strSet).SingleOrDefault

            If setName Is Nothing Then
                Me.Label16.Text = Nothing
            Else
                Me.Label16.Text = setName.ToString
            End If

        Next
    End Sub 'get movie info from mysql table and put it in the top right screen.

End Class
