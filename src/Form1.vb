' Shows rows from two sources in a form: a local Access Contacts table read through OleDb and the
' MySQL setlinkmovie table. Each source is filled into its own DataTable by a data adapter paired
' with a command builder. Each table has an integer row index that the navigation buttons move and
' that a Show method reads to fill two text boxes. The connect buttons (Button1, Button11) must
' run before the buttons that read their tables. MySQL rows are also listed into a ListView, a
' ListBox and a TreeView.
Imports System.Data.OleDb
Imports MySql.Data
Imports MySql.Data.MySqlClient

Public Class Form1
    Dim m_cnADONetConnection As New OleDbConnection
    Dim m_daDataAdapter As OleDbDataAdapter
    Dim m_cbCommandBuilder As OleDbCommandBuilder
    ''' <summary>
    ''' Holds the Contacts rows once Button1 fills it; m_rowPosition below indexes into these rows.
    ''' </summary>
    Dim m_dtContacts As New DataTable
    Dim m_rowPosition As Integer = 0

    Dim MysqlConn As New MySqlConnection
    Dim MysqlAdapter As MySqlDataAdapter
    Dim MysqlBuilder As MySqlCommandBuilder
    ''' <summary>
    ''' Holds setlinkmovie rows in memory; MysqlRowPosition indexes the row that
    ''' ShowCurrentRecordMySQL displays and that Button8 edits.
    ''' </summary>
    Dim MysqlDtSetlinkmovie As New DataTable
    Dim MysqlRowPosition As Integer = 0

    ''' <summary>
    ''' Builds the connection string from fixed parts, opens the connection and loads every
    ''' setlinkmovie row. Only MySqlException is caught and shown; any other exception propagates to
    ''' the caller.
    ''' </summary>
    Private Sub connectMySQL()
        Dim server As String = "dbhost.example"

        Dim database As String = "xbmc_video60"
        Dim port As String = "3306"
        Dim uid As String = "xbmc"
        Dim password As String = "<password>"


        Try
            MysqlConn.ConnectionString = "Server = " & server & "; Database = " & database & "; Uid = " & uid & "; Pwd = " & password & "; Port = " & port

            MysqlConn.Open()

            MysqlAdapter = New MySqlDataAdapter("SELECT * FROM setlinkmovie", MysqlConn)

            ' The builder attaches to the adapter so that a later Update can generate any insert,
            ' update or delete command the adapter lacks.
            MysqlBuilder = New MySqlCommandBuilder(MysqlAdapter)

            MysqlAdapter.Fill(MysqlDtSetlinkmovie)
            MsgBox("Connection to Database has been opened.")

        Catch ex As MySqlException
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        m_cnADONetConnection.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=C:\temp\contacts.mdb"
        m_cnADONetConnection.Open()

        m_daDataAdapter = New OleDbDataAdapter("Select * From Contacts", m_cnADONetConnection)
        m_cbCommandBuilder = New OleDbCommandBuilder(m_daDataAdapter)
        ' Loads every Contacts row so that ShowCurrentRecord and Button10 can index them.
        m_daDataAdapter.Fill(m_dtContacts)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        m_cnADONetConnection.Close()
        m_cnADONetConnection.Dispose()
    End Sub


    Private Sub ShowCurrentRecordMySQL()

        ' An empty table clears both boxes instead of indexing a row that does not exist.
        If MysqlDtSetlinkmovie.Rows.Count = 0 Then
            txtContactName.Text = ""
            txtState.Text = ""
        Else
            ' The contact text boxes are reused here to show idSet and idMovie.
            txtContactName.Text = MysqlDtSetlinkmovie.Rows(MysqlRowPosition)("idSet").ToString
            txtState.Text = MysqlDtSetlinkmovie.Rows(MysqlRowPosition)("idMovie").ToString
        End If

    End Sub

    Private Sub ShowCurrentRecord()

        If m_dtContacts.Rows.Count = 0 Then
            txtContactName.Text = ""
            txtState.Text = ""
        Else
            txtContactName.Text = m_dtContacts.Rows(m_rowPosition)("ContactName").ToString
            txtState.Text = m_dtContacts.Rows(m_rowPosition)("State").ToString
        End If

    End Sub
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ShowCurrentRecord()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        MysqlRowPosition = 0
        ShowCurrentRecordMySQL()
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        ' The guard keeps the index at 0 or above, so Previous on the first row does nothing.
        If MysqlRowPosition > 0 Then
            MysqlRowPosition -= 1
            ShowCurrentRecordMySQL()
        End If
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        ' With 3 rows the valid indexes are 0 to 2; at index 2 the test 2 < 2 fails and the
        ' position stays put.
        If MysqlRowPosition < MysqlDtSetlinkmovie.Rows.Count - 1 Then
            MysqlRowPosition += 1
            ShowCurrentRecordMySQL()
        End If
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        ' Without this check an empty table would set the position to -1.
        If MysqlDtSetlinkmovie.Rows.Count > 0 Then
            MysqlRowPosition = MysqlDtSetlinkmovie.Rows.Count - 1
            ShowCurrentRecordMySQL()
        End If

    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        If MysqlDtSetlinkmovie.Rows.Count = 0 Then Exit Sub
        ' Changes the current row only in the DataTable, which marks it Modified.
        MysqlDtSetlinkmovie.Rows(MysqlRowPosition)("idSet") = txtIDSet.Text
        MysqlDtSetlinkmovie.Rows(MysqlRowPosition)("idMovie") = txtIDMovie.Text


        ' Parameters take the values of each inserted row from its columns, not the text boxes.
        MysqlAdapter.InsertCommand = New MySqlCommand("INSERT INTO setlinkmovie (idSet, idMovie) VALUES(@idSet, @idMovie)", MysqlConn)
        MysqlAdapter.InsertCommand.Parameters.Add("@idSet", MySqlDbType.Int32, 0, "idSet")
        MysqlAdapter.InsertCommand.Parameters.Add("@idMovie", MySqlDbType.Int32, 0, "idMovie")


    End Sub

    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        ' CInt throws on text that is not a number, so nothing is added in that case.
        Dim idSet As Integer = CInt(txtIDSet.Text)
        Dim idMovie As Integer = CInt(txtIDMovie.Text)

        Dim drMysql As DataRow = MysqlDtSetlinkmovie.NewRow()
        drMysql("idSet") = idSet
        drMysql("idMovie") = idMovie
        MysqlDtSetlinkmovie.Rows.Add(drMysql)
        ' The new row is in the Added state, so Update sends it through the adapter's insert
        ' command.
        MysqlAdapter.Update(MysqlDtSetlinkmovie)

        ' New rows go at the end, so with 4 earlier rows the new one has index 4, which equals
        ' Count - 1.
        MysqlRowPosition = MysqlDtSetlinkmovie.Rows.Count - 1
        ShowCurrentRecordMySQL()

        idSet = 0
        idMovie = 0

    End Sub

    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        If m_dtContacts.Rows.Count = 0 Then Exit Sub

        ' Delete marks the row Deleted. Update then sends a DELETE for it and, on success, removes
        ' it from the table.
        m_dtContacts.Rows(m_rowPosition).Delete()
        m_daDataAdapter.Update(m_dtContacts)

        ' show new current record.
        m_rowPosition = 0
        ShowCurrentRecord()
    End Sub
    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click
        connectMySQL()
    End Sub

    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button12.Click
        'close connection to the mysqldatabase
        MysqlConn.Close()
        MysqlConn.Dispose()
        MsgBox("Database closed")
    End Sub

    Private Sub fillListView()
        ' Only ListView1 is cleared here. ListBox1 and TreeView1 keep their earlier entries, and
        ' each call adds another Movies root.
        ListView1.Items.Clear()
        Dim linkItem As ListViewItem
        Dim idMovie As String
        Dim idSet As String


        ShowCurrentRecordMySQL()
        Dim listViewResult As New ArrayList()

        Dim newNode As TreeNode
        newNode = TreeView1.Nodes.Add("Movies")

        ' Each row gives a two-column ListViewItem, a ListBox entry and a child node whose text is
        ' idSet and whose Tag is idMovie.
        For a As Integer = 0 To MysqlDtSetlinkmovie.Rows.Count - 1
            idSet = MysqlDtSetlinkmovie.Rows(a)("idSet").ToString
            idMovie = MysqlDtSetlinkmovie.Rows(a)("idMovie").ToString

            linkItem = New ListViewItem(New String() {idSet, idMovie})
            listViewResult.Add(linkItem)
            ListBox1.Items.Add(MysqlDtSetlinkmovie.Rows(a)("idSet").ToString())
            newNode.Nodes.Add(idSet).Tag = idMovie

        Next
        TreeView1.ExpandAll()
        ' The items are collected first and added in one AddRange call instead of one Add per row.
        ListView1.Items.AddRange(DirectCast(listViewResult.ToArray(GetType(ListViewItem)), ListViewItem()))
    End Sub

    ''' <summary>
    ''' Does the same as fillListView, inline.
    ''' </summary>
    Private Sub Button13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button13.Click

        Dim linkItem As ListViewItem
        Dim idMovie As String
        Dim idSet As String
        ListView1.Items.Clear()
        ShowCurrentRecordMySQL()
        Dim listViewResult As New ArrayList()

        Dim newNode As TreeNode
        newNode = TreeView1.Nodes.Add("Movies")

        For a As Integer = 0 To MysqlDtSetlinkmovie.Rows.Count - 1
            idSet = MysqlDtSetlinkmovie.Rows(a)("idSet").ToString
            idMovie = MysqlDtSetlinkmovie.Rows(a)("idMovie").ToString

            linkItem = New ListViewItem(New String() {idSet, idMovie})
            listViewResult.Add(linkItem)
            ListBox1.Items.Add(MysqlDtSetlinkmovie.Rows(a)("idSet").ToString())
            newNode.Nodes.Add(idSet).Tag = idMovie

        Next
        TreeView1.ExpandAll()
        ListView1.Items.AddRange(DirectCast(listViewResult.ToArray(GetType(ListViewItem)), ListViewItem()))
    End Sub

    Private Sub TreeView1_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect

        If TreeView1.SelectedNode IsNot Nothing Then
            ' Child nodes carry idMovie as their Tag. The Movies root has no Tag, so CStr returns
            ' Nothing for it.
            Dim tagAsString As String = CStr(TreeView1.SelectedNode.Tag)
            MsgBox(tagAsString)
        End If

    End Sub

    Private Sub Button14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button14.Click
        ' The DELETE goes straight to the database with a fixed idMovie value and does not go
        ' through the DataTable.
        CreateMySqlCommand("DELETE FROM setlinkmovie WHERE idMovie = 1135", MysqlConn)
        ListView1.Items.Clear()
        ' Clearing before Fill makes the table hold only what the database now returns. Fill opens
        ' and closes the connection itself when it is closed.
        MysqlDtSetlinkmovie.Clear()

        MysqlAdapter.Fill(MysqlDtSetlinkmovie)
        ' The table may now be shorter, so show the first record again.
        MysqlRowPosition = 0
        fillListView()
        MsgBox("done")
    End Sub

    ''' <summary>
    ''' Opens the given connection when it is closed and closes it after every command.
    ''' </summary>
    Sub CreateMySqlCommand(ByVal myExecuteQuery As String, ByVal myConnection As MySqlConnection)
        ' The affected-row count from ExecuteNonQuery is discarded. If the command throws, the
        ' Close below is skipped and the connection stays open.
        Dim myCommand As New MySqlCommand(myExecuteQuery, myConnection)
        If myConnection.State = ConnectionState.Closed Then myConnection.Open()
        myCommand.ExecuteNonQuery()
        myConnection.Close()
    End Sub

End Class
