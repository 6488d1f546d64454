<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MenuStrip
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtFind As System.Windows.Forms.TextBox
    Friend WithEvents cboMain As System.Windows.Forms.ComboBox

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ConnectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DisconnectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PlayToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton8 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton7 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton6 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.cboLetter = New System.Windows.Forms.ToolStripComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cboMain = New System.Windows.Forms.ComboBox()
        Me.txtFind = New System.Windows.Forms.TextBox()
        Me.Button17 = New System.Windows.Forms.Button()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ShowInfoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PlayToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.txtNewSet = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button21 = New System.Windows.Forms.Button()
        Me.Button22 = New System.Windows.Forms.Button()
        Me.TreeView1 = New System.Windows.Forms.TreeView()
        Me.cxTree = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtDestination = New System.Windows.Forms.TextBox()
        Me.Button18 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button23 = New System.Windows.Forms.Button()
        Me.Button24 = New System.Windows.Forms.Button()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.mySourceFile = New System.Windows.Forms.TextBox()
        Me.Button19 = New System.Windows.Forms.Button()
        Me.Button14 = New System.Windows.Forms.Button()
        Me.Button15 = New System.Windows.Forms.Button()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Button25 = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Button16 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.Button13 = New System.Windows.Forms.Button()
        Me.Button12 = New System.Windows.Forms.Button()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.Button11 = New System.Windows.Forms.Button()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.Button27 = New System.Windows.Forms.Button()
        Me.Button26 = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.OpenFileDialog2 = New System.Windows.Forms.OpenFileDialog()
        Me.MenuStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConnectToolStripMenuItem, Me.DisconnectToolStripMenuItem, Me.SettingsToolStripMenuItem, Me.PlayToolStripMenuItem1, Me.AboutToolStripMenuItem1, Me.ExitToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1104, 24)
        Me.ConnectToolStripMenuItem.Name = "ConnectToolStripMenuItem"
        Me.ConnectToolStripMenuItem.Text = "Connect"
        Me.DisconnectToolStripMenuItem.Name = "DisconnectToolStripMenuItem"
        Me.DisconnectToolStripMenuItem.Text = "Disconnect"
        Me.SettingsToolStripMenuItem.Name = "SettingsToolStripMenuItem"
        Me.SettingsToolStripMenuItem.Text = "Settings"
        Me.PlayToolStripMenuItem1.Name = "PlayToolStripMenuItem1"
        Me.PlayToolStripMenuItem1.Text = "Play"
        Me.AboutToolStripMenuItem1.Name = "AboutToolStripMenuItem1"
        Me.AboutToolStripMenuItem1.Text = "About"
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton1, Me.ToolStripButton2})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 26)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Text = "Movies / Sets"
        Me.ToolStripButton2.Name = "ToolStripButton2"
        Me.ToolStripButton2.Text = "TV Shows"
        '
        'ToolStrip2
        '
        Me.ToolStrip2.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton8, Me.ToolStripSeparator3, Me.ToolStripButton7, Me.ToolStripSeparator4, Me.ToolStripButton6, Me.ToolStripSeparator5, Me.cboLetter})
        Me.ToolStrip2.Location = New System.Drawing.Point(200, 26)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStripButton8.Name = "ToolStripButton8"
        Me.ToolStripButton8.Text = "Genres"
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripButton7.Name = "ToolStripButton7"
        Me.ToolStripButton7.Text = "Latest"
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripButton6.Name = "ToolStripButton6"
        Me.ToolStripButton6.Text = "Reset"
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.cboLetter.Items.AddRange(New Object() {"A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z"})
        Me.cboLetter.Name = "cboLetter"
        Me.cboLetter.Size = New System.Drawing.Size(60, 25)
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 58)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(350, 20)
        '
        'cboMain
        '
        Me.cboMain.Location = New System.Drawing.Point(12, 82)
        Me.cboMain.Name = "cboMain"
        Me.cboMain.Size = New System.Drawing.Size(350, 21)
        '
        'txtFind
        '
        Me.txtFind.Location = New System.Drawing.Point(12, 108)
        Me.txtFind.Name = "txtFind"
        Me.txtFind.Size = New System.Drawing.Size(260, 20)
        '
        'Button17
        '
        Me.Button17.Location = New System.Drawing.Point(278, 106)
        Me.Button17.Name = "Button17"
        Me.Button17.Size = New System.Drawing.Size(84, 23)
        Me.Button17.Text = "Show all"
        '
        'ListView1
        '
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.ListView1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.ListView1.FullRowSelect = True
        Me.ListView1.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ListView1.HideSelection = False
        Me.ListView1.Location = New System.Drawing.Point(12, 134)
        Me.ListView1.MultiSelect = True
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(350, 476)
        Me.ListView1.View = System.Windows.Forms.View.Details
        Me.ColumnHeader1.Text = "Title"
        Me.ColumnHeader1.Width = 325
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShowInfoToolStripMenuItem, Me.PlayToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ShowInfoToolStripMenuItem.Name = "ShowInfoToolStripMenuItem"
        Me.ShowInfoToolStripMenuItem.Text = "Show Info"
        Me.PlayToolStripMenuItem.Name = "PlayToolStripMenuItem"
        Me.PlayToolStripMenuItem.Text = "Play"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.txtNewSet)
        Me.Panel3.Controls.Add(Me.Button1)
        Me.Panel3.Controls.Add(Me.Button3)
        Me.Panel3.Controls.Add(Me.Button21)
        Me.Panel3.Controls.Add(Me.Button22)
        Me.Panel3.Location = New System.Drawing.Point(375, 55)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(400, 75)
        Me.txtNewSet.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.txtNewSet.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.txtNewSet.Location = New System.Drawing.Point(0, 4)
        Me.txtNewSet.Name = "txtNewSet"
        Me.txtNewSet.Size = New System.Drawing.Size(230, 20)
        Me.Button1.Location = New System.Drawing.Point(236, 2)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.Text = "Add"
        Me.Button3.Location = New System.Drawing.Point(317, 2)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(75, 23)
        Me.Button3.Text = "Delete"
        Me.Button21.Location = New System.Drawing.Point(0, 40)
        Me.Button21.Name = "Button21"
        Me.Button21.Size = New System.Drawing.Size(100, 23)
        Me.Button21.Text = "Sets"
        Me.Button22.Location = New System.Drawing.Point(106, 40)
        Me.Button22.Name = "Button22"
        Me.Button22.Size = New System.Drawing.Size(100, 23)
        Me.Button22.Text = "Movies"
        '
        'TreeView1
        '
        Me.TreeView1.ContextMenuStrip = Me.cxTree
        Me.TreeView1.HideSelection = False
        Me.TreeView1.Location = New System.Drawing.Point(375, 134)
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.Size = New System.Drawing.Size(400, 476)
        Me.cxTree.Name = "cxTree"
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.Label17)
        Me.Panel4.Controls.Add(Me.txtDestination)
        Me.Panel4.Controls.Add(Me.Button18)
        Me.Panel4.Controls.Add(Me.Button4)
        Me.Panel4.Controls.Add(Me.Button23)
        Me.Panel4.Controls.Add(Me.Button24)
        Me.Panel4.Location = New System.Drawing.Point(375, 134)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(400, 150)
        Me.Label17.Location = New System.Drawing.Point(6, 8)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(380, 18)
        Me.Label17.Text = "Backup folder"
        Me.txtDestination.Location = New System.Drawing.Point(6, 30)
        Me.txtDestination.Name = "txtDestination"
        Me.txtDestination.Size = New System.Drawing.Size(290, 20)
        Me.txtDestination.Visible = False
        Me.Button18.Location = New System.Drawing.Point(302, 28)
        Me.Button18.Name = "Button18"
        Me.Button18.Size = New System.Drawing.Size(90, 23)
        Me.Button18.Text = "Choose folder"
        Me.Button18.Visible = False
        Me.Button4.Location = New System.Drawing.Point(6, 62)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(120, 23)
        Me.Button4.Text = "Back up"
        Me.Button23.Location = New System.Drawing.Point(132, 62)
        Me.Button23.Name = "Button23"
        Me.Button23.Size = New System.Drawing.Size(120, 23)
        Me.Button23.Text = "Back up now"
        Me.Button24.Location = New System.Drawing.Point(6, 100)
        Me.Button24.Name = "Button24"
        Me.Button24.Size = New System.Drawing.Size(120, 23)
        Me.Button24.Text = "Back to list"
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.Label18)
        Me.Panel5.Controls.Add(Me.mySourceFile)
        Me.Panel5.Controls.Add(Me.Button19)
        Me.Panel5.Controls.Add(Me.Button14)
        Me.Panel5.Controls.Add(Me.Button15)
        Me.Panel5.Location = New System.Drawing.Point(375, 290)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(400, 120)
        Me.Panel5.Visible = False
        Me.Label18.Location = New System.Drawing.Point(6, 8)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(380, 18)
        Me.Label18.Text = "Backup to restore"
        Me.mySourceFile.Location = New System.Drawing.Point(6, 30)
        Me.mySourceFile.Name = "mySourceFile"
        Me.mySourceFile.Size = New System.Drawing.Size(290, 20)
        Me.Button19.Location = New System.Drawing.Point(302, 28)
        Me.Button19.Name = "Button19"
        Me.Button19.Size = New System.Drawing.Size(90, 23)
        Me.Button19.Text = "Choose backup"
        Me.Button14.Location = New System.Drawing.Point(6, 62)
        Me.Button14.Name = "Button14"
        Me.Button14.Size = New System.Drawing.Size(120, 23)
        Me.Button14.Text = "Match backup"
        Me.Button15.Location = New System.Drawing.Point(132, 62)
        Me.Button15.Name = "Button15"
        Me.Button15.Size = New System.Drawing.Size(160, 23)
        Me.Button15.Text = "Import into local file"
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.Label19)
        Me.Panel6.Controls.Add(Me.ProgressBar1)
        Me.Panel6.Controls.Add(Me.Button25)
        Me.Panel6.Location = New System.Drawing.Point(375, 416)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(400, 120)
        Me.Panel6.Visible = False
        Me.Label19.Location = New System.Drawing.Point(6, 8)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(380, 18)
        Me.ProgressBar1.Location = New System.Drawing.Point(6, 32)
        Me.ProgressBar1.Maximum = 20
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(386, 20)
        Me.Button25.Location = New System.Drawing.Point(6, 62)
        Me.Button25.Name = "Button25"
        Me.Button25.Size = New System.Drawing.Size(120, 23)
        Me.Button25.Text = "Full restore"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.Label12)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.Label10)
        Me.Panel1.Controls.Add(Me.Label14)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.Label13)
        Me.Panel1.Controls.Add(Me.Label15)
        Me.Panel1.Controls.Add(Me.Label16)
        Me.Panel1.Location = New System.Drawing.Point(788, 55)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(304, 555)
        Me.PictureBox1.Location = New System.Drawing.Point(4, 4)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(130, 180)
        Me.Label2.Location = New System.Drawing.Point(140, 4)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(160, 18)
        Me.Label3.Location = New System.Drawing.Point(140, 26)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(160, 18)
        Me.Label4.Location = New System.Drawing.Point(140, 48)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(160, 18)
        Me.Label5.Location = New System.Drawing.Point(140, 70)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(160, 18)
        Me.Label12.Location = New System.Drawing.Point(140, 92)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(160, 90)
        Me.Label6.Location = New System.Drawing.Point(4, 190)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(296, 18)
        Me.Label9.Location = New System.Drawing.Point(4, 210)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(296, 80)
        Me.Label10.Location = New System.Drawing.Point(4, 294)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(296, 18)
        Me.Label14.Location = New System.Drawing.Point(4, 314)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(296, 36)
        Me.Label8.Location = New System.Drawing.Point(4, 354)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(296, 18)
        Me.Label13.Location = New System.Drawing.Point(4, 374)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(296, 36)
        Me.Label15.Location = New System.Drawing.Point(4, 414)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(296, 18)
        Me.Label16.Location = New System.Drawing.Point(4, 434)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(296, 116)
        '
        'Panel2
        '
        Me.Panel2.Controls.AddRange(New System.Windows.Forms.Control() {Me.Button16, Me.Button6, Me.Button2, Me.Button7, Me.Button8, Me.Button13, Me.Button12, Me.Button10, Me.Button11, Me.Button9, Me.Button27, Me.Button26})
        Me.Panel2.Location = New System.Drawing.Point(12, 618)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(1080, 64)
        Me.Button16.Location = New System.Drawing.Point(0, 4)
        Me.Button16.Name = "Button16"
        Me.Button16.Size = New System.Drawing.Size(170, 23)
        Me.Button16.Text = "Backup / Restore"
        Me.Button6.Location = New System.Drawing.Point(176, 4)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(170, 23)
        Me.Button6.Text = "Convert to UTF-8"
        Me.Button2.Location = New System.Drawing.Point(352, 4)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(170, 23)
        Me.Button2.Text = "TV columns to UTF-8"
        Me.Button7.Location = New System.Drawing.Point(528, 4)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(170, 23)
        Me.Button7.Text = "Export bookmarks"
        Me.Button8.Location = New System.Drawing.Point(704, 4)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(170, 23)
        Me.Button8.Text = "Import bookmarks"
        Me.Button13.Location = New System.Drawing.Point(880, 4)
        Me.Button13.Name = "Button13"
        Me.Button13.Size = New System.Drawing.Size(170, 23)
        Me.Button13.Text = "Mark all unwatched"
        Me.Button12.Location = New System.Drawing.Point(0, 34)
        Me.Button12.Name = "Button12"
        Me.Button12.Size = New System.Drawing.Size(170, 23)
        Me.Button12.Text = "Empty the library"
        Me.Button10.Location = New System.Drawing.Point(176, 34)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(170, 23)
        Me.Button10.Text = "Scan watched files"
        Me.Button11.Location = New System.Drawing.Point(352, 34)
        Me.Button11.Name = "Button11"
        Me.Button11.Size = New System.Drawing.Size(170, 23)
        Me.Button11.Text = "Update bookmarks"
        Me.Button9.Location = New System.Drawing.Point(528, 34)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(170, 23)
        Me.Button9.Text = "Load fixed SQLite file"
        Me.Button27.Location = New System.Drawing.Point(704, 34)
        Me.Button27.Name = "Button27"
        Me.Button27.Size = New System.Drawing.Size(170, 23)
        Me.Button27.Text = "File info"
        Me.Button26.Location = New System.Drawing.Point(880, 34)
        Me.Button26.Name = "Button26"
        Me.Button26.Size = New System.Drawing.Size(170, 23)
        Me.Button26.Text = "Suspend drawing"
        '
        'OpenFileDialog1, OpenFileDialog2
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        Me.OpenFileDialog2.FileName = "OpenFileDialog2"
        '
        'MenuStrip
        '
        Me.ClientSize = New System.Drawing.Size(1104, 690)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.Panel6)
        Me.Controls.Add(Me.TreeView1)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.Button17)
        Me.Controls.Add(Me.txtFind)
        Me.Controls.Add(Me.cboMain)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ToolStrip2)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "MenuStrip"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Video Library Editor"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ConnectToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DisconnectToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PlayToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents Button17 As System.Windows.Forms.Button
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ShowInfoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PlayToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Button24 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents Button11 As System.Windows.Forms.Button
    Friend WithEvents Button12 As System.Windows.Forms.Button
    Friend WithEvents Button13 As System.Windows.Forms.Button
End Class
