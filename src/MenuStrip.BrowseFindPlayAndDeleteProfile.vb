' Deletes a stored connection profile, fills ListView1 from the loaded movie and TV show tables,
' and starts playback from the menu. deleteProfile rebuilds myArrayProfiles and profileNames
' without the current profile and writes them back to My.Settings.Profiles as one delimited
' string. The find methods filter the in-memory MysqlDtMovies or MysqlDtTVShow rows by cboLetter
' and, for movies, by txtFind. They build coloured ListViewItems whose Tag holds the row id, sort
' them with SortListArray, and replace ListView1's items. Button17 and the Enter key in txtFind
' choose findItem or findItemNo from My.Settings.Search, and the play handler calls playFile only
' when a connection is usable and the list has items.
Imports System.Text.RegularExpressions
Imports System.Drawing.Image
Imports MySql.Data.MySqlClient
Imports System.Data.SQLite


Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Removes the profile named by My.Settings.ProfileName from the in-memory lists and rewrites
    ''' My.Settings.Profiles from what is left. Each profile ListViewItem must carry at least six
    ''' sub-items (name, host, port, database, user, password), or the index reads below fail.
    ''' </summary>
    Private Sub deleteProfile()

        Dim profileStrings, keptProfiles As ArrayList
        keptProfiles = New ArrayList
        profileStrings = New ArrayList
        Dim h As Integer = 0
        ' The chosen profile is the current one; its name is read before the loop below clears it.
        Dim chosen As String = My.Settings.ProfileName

        ' Each pass clears the same connection settings. After the loop, Localhost, Database,
        ' Port, User, Password and ProfileName are all Nothing whenever at least one profile
        ' exists. With an empty profile list the settings keep their values.
        For i As Integer = h To myArrayProfiles.Count - 1
            Dim myprofilename As String = myArrayProfiles(i).SubItems(0).Text
            Dim myhostname As String = myArrayProfiles(i).SubItems(1).Text
            Dim myportname As String = myArrayProfiles(i).SubItems(2).Text

            My.Settings.Localhost = Nothing
            My.Settings.Database = Nothing
            My.Settings.Port = Nothing
            My.Settings.User = Nothing
            My.Settings.Password = Nothing
            My.Settings.ProfileName = Nothing
            
        Next


            ' This copies every profile but the chosen one into new ListViewItems, keeping the
            ' sub-item order name, host, port, database, user, password. The Clear below would
            ' otherwise empty the only list holding them.
            For f As Integer = 0 To myArrayProfiles.Count - 1
                Dim myprofilename As String = myArrayProfiles(f).SubItems(0).Text
                Dim myhostname As String = myArrayProfiles(f).SubItems(1).Text
                Dim myportname As String = myArrayProfiles(f).SubItems(2).Text
                Dim mydatabasename As String = myArrayProfiles(f).SubItems(3).Text
                Dim myusername As String = myArrayProfiles(f).SubItems(4).Text
                Dim mypasswordname As String = myArrayProfiles(f).SubItems(5).Text


        
                ' The name test ignores case, so every profile whose upper-cased name equals the
                ' chosen one is dropped, not only the first. For example, both "Home" and "HOME"
                ' go when "home" is chosen.
                If Not myprofilename.ToUpper = UCase(chosen) Then
                    keptProfiles.Add(New ListViewItem(New String() {myprofilename, myhostname, myportname, mydatabasename, myusername, mypasswordname}))
                End If

            Next


        ' myArrayProfiles and profileNames must be refilled together. profileNames holds just the profile
        ' names, in the same order as the profiles.
        myArrayProfiles.Clear()
        profileNames.Clear()
        ' ToArray(GetType(ListViewItem)) turns the untyped ArrayList of kept items into a
        ' ListViewItem array before it is added.
        myArrayProfiles.AddRange(keptProfiles.ToArray(GetType(ListViewItem)))


        For t As Integer = 0 To myArrayProfiles.Count - 1

            Dim profileName As String
            profileName = myArrayProfiles(t).SubItems(0).Text
            profileNames.Add(profileName)

        Next

        For g As Integer = 0 To myArrayProfiles.Count - 1

            Dim myprofilename As String = myArrayProfiles(g).SubItems(0).Text
            Dim myhostname As String = myArrayProfiles(g).SubItems(1).Text
            Dim myportname As String = myArrayProfiles(g).SubItems(2).Text
            Dim mydatabasename As String = myArrayProfiles(g).SubItems(3).Text
            Dim myusername As String = myArrayProfiles(g).SubItems(4).Text
            Dim mypasswordname As String = myArrayProfiles(g).SubItems(5).Text

            
            ' Each kept profile becomes one record with the separators @ # $ % ^ between the
            ' fields, in the fixed order name, host, port, database, user, password. A field that
            ' itself contains one of these characters is written unchanged.
            profileStrings.Add(myprofilename + "@" + myhostname + "#" + myportname + "$" + mydatabasename + "%" + myusername + "^" + mypasswordname)

        Next

        Dim profileCount As Integer = 0
        Dim profileIndex As Integer = 0


        ' profileCount equals the number of kept profiles, because profileStrings was filled from
        ' the rebuilt myArrayProfiles.
        profileCount = profileStrings.Count

        ' In VB, Dim profileParts(profileCount) makes profileCount + 1 slots. The last slot stays Nothing, and
        ' String.Join adds no text for it.
        Dim profileParts(profileCount) As String
        While profileIndex <= profileCount - 1
            ' Each record gets a trailing "|" here; the leading "|" for the first record is added
            ' when the setting is written.
            profileParts(profileIndex) = profileStrings(profileIndex) & "|"

            profileIndex += 1
        End While

        Dim profilesText As String

        profilesText = String.Join("", profileParts)

        ' With two kept profiles A and B, profileParts is {"A@...|", "B@...|", Nothing} and the
        ' result is "|A@...|B@...|". With no profiles left, the join gives an empty string and the
        ' setting becomes "|".
        My.Settings.Profiles = "|" + profilesText


    End Sub

    ''' <summary>
    ''' Deletes the current profile and then shows the confirmation once deleteProfile returns.
    ''' </summary>
    Private Sub Button16_Click(sender As System.Object, e As System.EventArgs)

        deleteProfile()

        MsgBox("Profile Deleted")

    End Sub

    ''' <summary>
    ''' A new selection in the combo box hands off to selectProfile.
    ''' </summary>
    Private Sub ComboBox3_SelectedIndexChanged(sender As System.Object, e As System.EventArgs)

        selectProfile()

    End Sub

    

    ''' <summary>
    ''' Lists movies whose sort title (c10) starts with cboLetter and whose title (c00) contains
    ''' txtFind. The list text and colour depend on My.Settings.TreeType. The result fully replaces
    ''' ListView1's items.
    ''' </summary>
    Private Sub findItemNo()

        Dim listItems As ArrayList
        listItems = New ArrayList

        Dim sortAscending As Boolean = True

        ' StartsWith with an empty cboLetter.Text is true for every row, so a blank letter lists
        ' the whole table. The match is case- and culture-sensitive. The title must also contain
        ' the text in txtFind, in any case.
        Dim matches = From row As DataRow In MysqlDtMovies.Rows _
        Where row.Item("c10").ToString().StartsWith(cboLetter.Text) _
        AndAlso row.Item("c00").ToString().ToUpper.Contains(txtFind.Text.ToUpper) _
       Select movieTitle = row.Item("c00").ToString(),
              movieTitleSort = row.Item("c10").ToString(),
              year = row.Item("c07").ToString(),
              idSet = row.Item("idSet").ToString(),
              genres = row.Item("c14").ToString(),
              idMovie = row.Item("idMovie")

        Dim movietitle1, movietitlesort1, year1 As String
        Dim idset1, genres1 As String


        '' Write results
        For Each result In matches

            movietitle1 = result.movieTitle.ToString
            movietitlesort1 = result.movieTitleSort.ToString
            year1 = result.year.ToString
            idset1 = result.idSet.ToString
            genres1 = result.genres.ToString


            Dim listItem As ListViewItem = New ListViewItem

            ' Under SETS, a movie with a non-empty idSet is dark green and starred. For example,
            ' c10 "Alien", c07 "1979" and idSet "3" give "Alien (1979) *"; with an empty idSet the
            ' text is "Alien (1979)" in black.
            If My.Settings.TreeType = "SETS" Then

                If idset1.ToString.Length > 0 Then

                    listItem.ForeColor = Color.DarkGreen
                    listItem.Text = movietitlesort1.ToString & " " & "(" & year1 & ")" & " " & "*"

                Else

                    listItem.ForeColor = System.Drawing.Color.Black
                    listItem.Text = movietitlesort1.ToString & " " & "(" & year1 & ")"

                End If

            End If

            ' Under GENRES, a movie with an empty c14 is red and shown as the sort title plus "
            ' *", and one with genres is black. When TreeType is neither SETS nor GENRES, the item
            ' text stays empty.
            If My.Settings.TreeType = "GENRES" Then

                If genres1.ToString.Length = 0 Then

                    listItem.ForeColor = System.Drawing.Color.Red
                    listItem.Text = movietitlesort1.ToString & " " & "*"

                Else

                    listItem.ForeColor = System.Drawing.Color.Black
                    listItem.Text = movietitlesort1.ToString

                End If

            End If

            ' The Tag keeps the idMovie value as read from the row, not converted to a string, so
            ' later code reading it gets that object.
            listItem.Tag = (result.idMovie)

            listItems.Add(listItem)

        Next

        ' The items are sorted by SortListArray, built with True, before they are added, so
        ' ListView1 shows them in the comparer's order rather than the table order.
        Dim comparer As New SortListArray(sortAscending)
        listItems.Sort(comparer)

        ListView1.Items.Clear()
        ListView1.Items.AddRange(listItems.ToArray(GetType(ListViewItem)))


    End Sub

    ''' <summary>
    ''' Lists TV shows whose movieTitleSort starts with cboLetter. txtFind is not consulted, and
    ''' only the GENRES tree type sets any text.
    ''' </summary>
    Private Sub findItemNoTV()

        Dim listItems As ArrayList
        listItems = New ArrayList

        Dim sortAscending As Boolean = True

        Dim matches = From row As DataRow In MysqlDtTVShow.Rows _
        Where row.Item("movieTitleSort").ToString().StartsWith(cboLetter.Text) _
       Select movieTitle = row.Item("movieTitle").ToString(),
              movieTitleSort = row.Item("movieTitleSort").ToString(),
              genres = row.Item("genres").ToString(),
              idShow = row.Item("idShow")

        Dim movietitle1, movietitlesort1 As String
        Dim genres1 As String

        '' Write results
        For Each result In matches


            movietitle1 = result.movieTitle.ToString
            movietitlesort1 = result.movieTitleSort.ToString
            genres1 = result.genres.ToString


            Dim listItem As ListViewItem = New ListViewItem

            ' A show with empty genres becomes red and starred. Under any other TreeType than
            ' GENRES the item is added with empty text.
            If My.Settings.TreeType = "GENRES" Then

                If genres1.ToString.Length = 0 Then

                    listItem.ForeColor = System.Drawing.Color.Red
                    listItem.Text = movietitlesort1.ToString & " " & "*"

                Else

                    listItem.ForeColor = System.Drawing.Color.Black
                    listItem.Text = movietitlesort1.ToString

                End If

            End If

            ' The Tag holds idShow as read from the row, which is the id to use for the selected
            ' show.
            listItem.Tag = (result.idShow)
            listItems.Add(listItem)

        Next


        Dim comparer As New SortListArray(sortAscending)
        listItems.Sort(comparer)

        ListView1.Items.Clear()
        ListView1.Items.AddRange(listItems.ToArray(GetType(ListViewItem)))


    End Sub

    ''' <summary>
    ''' Applies the same letter and title filters and the same SETS and GENRES formatting as
    ''' findItemNo. It is called when My.Settings.Search is "YES".
    ''' </summary>
    Private Sub findItem()

        Dim listItems As ArrayList
        listItems = New ArrayList

        Dim sortAscending As Boolean = True

        Dim matches = From row As DataRow In MysqlDtMovies.Rows _
        Where row.Item("c10").ToString().StartsWith(cboLetter.Text) _
        AndAlso row.Item("c00").ToString().ToUpper.Contains(txtFind.Text.ToUpper) _
        Select movieTitle = row.Item("c00").ToString(),
           movieTitleSort = row.Item("c10").ToString(),
           year = row.Item("c07").ToString(),
           idSet = row.Item("idSet").ToString(),
           genres = row.Item("c14").ToString(),
           idMovie = row.Item("idMovie")

        Dim year1 As String
        Dim idset1, genres1, movietitle1, movietitlesort1 As String


        '' Write results
        For Each result In matches

            movietitle1 = result.movieTitle.ToString
            movietitlesort1 = result.movieTitleSort.ToString
            year1 = result.year.ToString
            idset1 = result.idSet.ToString
            genres1 = result.genres.ToString


            Dim listItem As ListViewItem = New ListViewItem

            If My.Settings.TreeType = "SETS" Then

                If idset1.ToString.Length > 0 Then

                    listItem.ForeColor = System.Drawing.Color.DarkGreen
                    listItem.Text = movietitlesort1 & " " & "(" & year1 & ")" & " " & "*"

                Else

                    listItem.ForeColor = System.Drawing.Color.Black
                    listItem.Text = movietitlesort1 & " " & "(" & year1 & ")"

                End If

            End If

            If My.Settings.TreeType = "GENRES" Then

                If genres1.ToString.Length = 0 Then

                    listItem.ForeColor = System.Drawing.Color.Red
                    listItem.Text = movietitlesort1 & " " & "*"

                Else

                    listItem.ForeColor = System.Drawing.Color.Black
                    listItem.Text = movietitlesort1

                End If

            End If

            listItem.Tag = (result.idMovie)

            listItems.Add(listItem)

        Next

        Dim comparer As New SortListArray(sortAscending)
        listItems.Sort(comparer)

        ListView1.Items.Clear()
        ListView1.Items.AddRange(listItems.ToArray(GetType(ListViewItem)))

    End Sub

    ''' <summary>
    ''' Applies the same letter-only filter and GENRES formatting as findItemNoTV, and also tags
    ''' each item with idShow.
    ''' </summary>
    Private Sub findItemTV()

        Dim listItems As ArrayList
        listItems = New ArrayList

        Dim sortAscending As Boolean = True

        Dim matches = From row As DataRow In MysqlDtTVShow.Rows _
        Where row.Item("movieTitleSort").ToString().StartsWith(cboLetter.Text) _
        Select movieTitle = row.Item("movieTitle").ToString(),
           movieTitleSort = row.Item("movieTitleSort").ToString(),
           genres = row.Item("genres").ToString(),
           idShow = row.Item("idShow")


        Dim genres1 As String
        Dim movietitle1, movietitlesort1 As String


        '' Write results
        For Each result In matches

            movietitle1 = result.movieTitle.ToString
            movietitlesort1 = result.movieTitleSort.ToString
            genres1 = result.genres.ToString


            Dim listItem As ListViewItem = New ListViewItem

            If My.Settings.TreeType = "GENRES" Then

                If genres1.ToString.Length = 0 Then

                    listItem.ForeColor = System.Drawing.Color.Red
                    listItem.Text = movietitlesort1 & " " & "*"

                Else

                    listItem.ForeColor = System.Drawing.Color.Black
                    listItem.Text = movietitlesort1

                End If

            End If

            listItem.Tag = (result.idShow)

            listItems.Add(listItem)

        Next

        Dim comparer As New SortListArray(sortAscending)
        listItems.Sort(comparer)


        ListView1.Items.Clear()
        ListView1.Items.AddRange(listItems.ToArray(GetType(ListViewItem)))

    End Sub

    ''' <summary>
    ''' Scans every movie row and lists only those whose c10 sort title is empty and whose title
    ''' with year contains txtFind. For these rows the displayed text is the c00 title with the
    ''' year.
    ''' </summary>
    Private Sub findItem1()

        Dim listItems As ArrayList

        listItems = New ArrayList
        Dim sortAscending As Boolean = True

        Dim movieId, genres1, movieTitleSort1, movieTitle1, movieYear1, idset1 As String

        If MysqlDtMovies.Rows.Count() <> 0 Then

            For i As Integer = 0 To MysqlDtMovies.Rows.Count - 1

                movieYear1 = MysqlDtMovies.Rows(i)("c07").ToString()
                idset1 = MysqlDtMovies.Rows(i)("idSet").ToString()
                movieTitleSort1 = MysqlDtMovies.Rows(i)("c10").ToString & " " & "(" & movieYear1 & ")"
                movieTitle1 = MysqlDtMovies.Rows(i)("c00").ToString & " " & "(" & movieYear1 & ")"
                movieId = MysqlDtMovies.Rows(i)("idMovie").ToString()

                ' The year is already part of movieTitle1, so the search also matches it. For
                ' example, txtFind "1979" keeps "Alien (1979)".
                If movieTitle1.ToUpper.Contains(txtFind.Text.ToUpper) Then

                    Dim listItem As ListViewItem = New ListViewItem

                    ' In VB a string compared with Nothing equals the empty string, so this branch
                    ' takes rows whose c10 is empty.
                    If MysqlDtMovies.Rows(i)("c10").ToString = Nothing Then

                        If My.Settings.TreeType = "SETS" Then

                            If idset1.ToString.Length > 0 Then

                                listItem.ForeColor = Color.DarkGreen
                                listItem.Text = listItem.Text & " " & "*"

                            Else

                                listItem.ForeColor = System.Drawing.Color.Black

                            End If

                            ' The item text is set to the title with year here, whatever the SETS
                            ' colour test above chose.
                            listItem.Text = movieTitle1

                        Else

                            listItem.Text = movieTitle1

                        End If


                        ' Unlike findItem, the Tag here holds idMovie converted to a string.
                        listItem.Tag = movieId
                        listItems.Add(listItem)

                    End If

                End If

            Next

        End If


        ' The collected items are sorted by SortListArray, built with True, and then replace
        ' ListView1's contents, as in the other find methods.
        Dim comparer As New SortListArray(sortAscending)
        listItems.Sort(comparer)

        ListView1.Items.Clear()
        ListView1.Items.AddRange(listItems.ToArray(GetType(ListViewItem)))

    End Sub


    ''' <summary>
    ''' Runs a movie search that ignores the letter filter. Other groups and Search values than
    ''' "YES" or "NO" leave the list unchanged.
    ''' </summary>
    Private Sub Button17_Click(sender As Object, e As EventArgs) Handles Button17.Click


        Try

            ' Drawing is suspended while the list is rebuilt. ResumeDrawing sits in Finally so the
            ' form draws again even when a search throws.
            SuspendDrawing(Me)

            ' Emptying cboLetter makes the StartsWith filter match every row, so only txtFind
            ' narrows the result.
            cboLetter.Text = Nothing

            If My.Settings.Group = "MOVIES" Then

                If My.Settings.Search = "YES" Then

                    findItem()

                End If

                If My.Settings.Search = "NO" Then

                    findItemNo()

                End If


            End If

        Catch ex As Exception
            MsgBox(ex.Message & "  " & ex.ToString)
        Finally
            ResumeDrawing(Me)
        End Try


    End Sub

    ''' <summary>
    ''' An exception from the search is shown in a message box instead of escaping the key handler;
    ''' drawing is not suspended on this path.
    ''' </summary>
    Private Sub txtFind_KeyDown(sender As Object, e As KeyEventArgs) Handles txtFind.KeyDown

        Try

            ' Only Enter starts a refresh, and cboLetter keeps its current value, so the letter
            ' filter still applies. As with Button17, only the MOVIES group is handled.
            If e.KeyCode = Keys.Enter And My.Settings.Group = "MOVIES" Then

                    If My.Settings.Search = "YES" Then

                        findItem()

                    End If

                    If My.Settings.Search = "NO" Then

                        findItemNo()

                    End If

            End If

        Catch ex As Exception
            MsgBox(ex.Message & "   " & ex.ToString)

        End Try

    End Sub


   
    ''' <summary>
    ''' Empties ListView1 before fillListView_Frodo refills it.
    ''' </summary>
    Private Sub Button18_Click(sender As System.Object, e As System.EventArgs)

  
        ListView1.Items.Clear()

        fillListView_Frodo()


    End Sub


   
    ''' <summary>
    ''' Shared by both Play menu items. It calls playFile only when ListView1 has items and the
    ''' connection for My.Settings.Connection can be used.
    ''' </summary>
    Private Sub PlayToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PlayToolStripMenuItem.Click, PlayToolStripMenuItem1.Click


        Try

            If My.Settings.Connection = "MySQL" Then

                ' For MySQL, a closed connection is not reopened here, so nothing plays until
                ' MysqlConn is open.
                If Not MysqlConn.State = ConnectionState.Closed And ListView1.Items.Count > 0 Then

                    playFile()

                End If

            End If

            If My.Settings.Connection = "SQLite" Then

                If Not SQLconnect.State = ConnectionState.Closed And ListView1.Items.Count > 0 Then

                    playFile()

                End If

                ' For SQLite, a closed connection is opened just for playFile and closed
                ' afterwards. Because the open-state test runs first, an open connection leads to
                ' playFile only once and stays open.
                If SQLconnect.State = ConnectionState.Closed And ListView1.Items.Count > 0 Then
                    SQLconnect.Open()
                    playFile()

                    SQLconnect.Close()

                End If

            End If

        Catch ex As Exception
            MsgBox(ex.Message & "  " & ex.ToString)
        End Try
      

    End Sub

End Class
