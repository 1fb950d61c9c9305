<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.DiscoverTimer = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.sysTray = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.cms1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RestoreToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.SettingsTab = New System.Windows.Forms.TabPage()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.SaveToTextBox = New System.Windows.Forms.TextBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.intervalLabel = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TrackBar1 = New System.Windows.Forms.TrackBar()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.musicIsLinear = New System.Windows.Forms.RadioButton()
        Me.musicIsShuffle = New System.Windows.Forms.RadioButton()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.MessagesIsLinear = New System.Windows.Forms.RadioButton()
        Me.MessagesIsShuffle = New System.Windows.Forms.RadioButton()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.MailboxPasswordTextBox = New System.Windows.Forms.TextBox()
        Me.MailboxNumberTextBox = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.NBXAddressTextBox = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ControlTab = New System.Windows.Forms.TabPage()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.AutoDiscoverCheckBox = New System.Windows.Forms.CheckBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.messageVolTrack = New System.Windows.Forms.TrackBar()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.musicVolumeTrack = New System.Windows.Forms.TrackBar()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.musicList = New System.Windows.Forms.ListBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.messageList = New System.Windows.Forms.ListBox()
        Me.MessagesCMS = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RenameCMSItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.DownMusicButton = New System.Windows.Forms.Button()
        Me.UpMusicButton = New System.Windows.Forms.Button()
        Me.StopButton = New System.Windows.Forms.Button()
        Me.AddMusicButton = New System.Windows.Forms.Button()
        Me.PlayButton = New System.Windows.Forms.Button()
        Me.RemoveMusicButton = New System.Windows.Forms.Button()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.DiscoverMessages = New System.Windows.Forms.Button()
        Me.PreviewButton = New System.Windows.Forms.Button()
        Me.DownMessageButton = New System.Windows.Forms.Button()
        Me.UpMessageButton = New System.Windows.Forms.Button()
        Me.RemoveMessageButton = New System.Windows.Forms.Button()
        Me.AddMessageButton = New System.Windows.Forms.Button()
        Me.ScriptTab = New System.Windows.Forms.TabPage()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.EnterScriptSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowHelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RegisterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.messageTimer = New System.Windows.Forms.Timer(Me.components)
        Me.StatusTextBox = New System.Windows.Forms.TextBox()
        Me.MessagePlayingLabel = New System.Windows.Forms.Label()
        Me.downloadProgress = New System.Windows.Forms.ProgressBar()
        Me.wmp = New AxWMPLib.AxWindowsMediaPlayer()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.cms1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.SettingsTab.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox7.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.ControlTab.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.messageVolTrack, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.musicVolumeTrack, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.MessagesCMS.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.ScriptTab.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.wmp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DiscoverTimer
        '
        Me.DiscoverTimer.Enabled = True
        Me.DiscoverTimer.Interval = 60000
        '
        'Timer2
        '
        Me.Timer2.Interval = 200
        '
        'sysTray
        '
        Me.sysTray.ContextMenuStrip = Me.cms1
        Me.sysTray.Icon = CType(resources.GetObject("sysTray.Icon"), System.Drawing.Icon)
        Me.sysTray.Text = "Braronia Music On Hold"
        Me.sysTray.Visible = True
        '
        'cms1
        '
        Me.cms1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitToolStripMenuItem, Me.RestoreToolStripMenuItem})
        Me.cms1.Name = "cms1"
        Me.cms1.Size = New System.Drawing.Size(124, 48)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(123, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'RestoreToolStripMenuItem
        '
        Me.RestoreToolStripMenuItem.Name = "RestoreToolStripMenuItem"
        Me.RestoreToolStripMenuItem.Size = New System.Drawing.Size(123, 22)
        Me.RestoreToolStripMenuItem.Text = "Restore"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.SettingsTab)
        Me.TabControl1.Controls.Add(Me.ControlTab)
        Me.TabControl1.Controls.Add(Me.ScriptTab)
        Me.TabControl1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl1.Location = New System.Drawing.Point(0, 27)
        Me.TabControl1.Multiline = True
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(552, 274)
        Me.TabControl1.TabIndex = 11
        '
        'SettingsTab
        '
        Me.SettingsTab.Controls.Add(Me.GroupBox8)
        Me.SettingsTab.Controls.Add(Me.GroupBox6)
        Me.SettingsTab.Controls.Add(Me.GroupBox5)
        Me.SettingsTab.Location = New System.Drawing.Point(4, 22)
        Me.SettingsTab.Name = "SettingsTab"
        Me.SettingsTab.Padding = New System.Windows.Forms.Padding(3)
        Me.SettingsTab.Size = New System.Drawing.Size(544, 248)
        Me.SettingsTab.TabIndex = 1
        Me.SettingsTab.Text = "Settings"
        Me.SettingsTab.UseVisualStyleBackColor = True
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.SaveToTextBox)
        Me.GroupBox8.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox8.Location = New System.Drawing.Point(8, 184)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(448, 50)
        Me.GroupBox8.TabIndex = 2
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "File Storage Location"
        '
        'SaveToTextBox
        '
        Me.SaveToTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SaveToTextBox.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "messageStore", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.SaveToTextBox.Location = New System.Drawing.Point(11, 20)
        Me.SaveToTextBox.Name = "SaveToTextBox"
        Me.SaveToTextBox.Size = New System.Drawing.Size(428, 21)
        Me.SaveToTextBox.TabIndex = 1
        Me.SaveToTextBox.Text = My.MySettings.Default.messageStore
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.Label12)
        Me.GroupBox6.Controls.Add(Me.intervalLabel)
        Me.GroupBox6.Controls.Add(Me.Label10)
        Me.GroupBox6.Controls.Add(Me.TrackBar1)
        Me.GroupBox6.Controls.Add(Me.Label9)
        Me.GroupBox6.Controls.Add(Me.GroupBox7)
        Me.GroupBox6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox6.Location = New System.Drawing.Point(251, 3)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(205, 175)
        Me.GroupBox6.TabIndex = 1
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Audio Settings"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(146, 104)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(50, 13)
        Me.Label12.TabIndex = 5
        Me.Label12.Text = "seconds."
        '
        'intervalLabel
        '
        Me.intervalLabel.AutoSize = True
        Me.intervalLabel.Location = New System.Drawing.Point(121, 104)
        Me.intervalLabel.Name = "intervalLabel"
        Me.intervalLabel.Size = New System.Drawing.Size(19, 13)
        Me.intervalLabel.TabIndex = 4
        Me.intervalLabel.Text = "30"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(128, 104)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(0, 13)
        Me.Label10.TabIndex = 3
        '
        'TrackBar1
        '
        Me.TrackBar1.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "messageInterval", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.TrackBar1.LargeChange = 20
        Me.TrackBar1.Location = New System.Drawing.Point(13, 124)
        Me.TrackBar1.Maximum = 120
        Me.TrackBar1.Minimum = 10
        Me.TrackBar1.Name = "TrackBar1"
        Me.TrackBar1.Size = New System.Drawing.Size(183, 42)
        Me.TrackBar1.SmallChange = 5
        Me.TrackBar1.TabIndex = 2
        Me.TrackBar1.TickFrequency = 5
        Me.TrackBar1.Value = My.MySettings.Default.messageInterval
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(10, 104)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(112, 13)
        Me.Label9.TabIndex = 1
        Me.Label9.Tag = ""
        Me.Label9.Text = "Play a message every"
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.Panel2)
        Me.GroupBox7.Controls.Add(Me.Panel1)
        Me.GroupBox7.Controls.Add(Me.Label8)
        Me.GroupBox7.Controls.Add(Me.Label7)
        Me.GroupBox7.Controls.Add(Me.Label6)
        Me.GroupBox7.Controls.Add(Me.Label5)
        Me.GroupBox7.Location = New System.Drawing.Point(6, 17)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(190, 78)
        Me.GroupBox7.TabIndex = 0
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Play Modes"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.musicIsLinear)
        Me.Panel2.Controls.Add(Me.musicIsShuffle)
        Me.Panel2.Location = New System.Drawing.Point(103, 32)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(79, 17)
        Me.Panel2.TabIndex = 1
        '
        'musicIsLinear
        '
        Me.musicIsLinear.AutoSize = True
        Me.musicIsLinear.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.musicIsLinear.Location = New System.Drawing.Point(57, 3)
        Me.musicIsLinear.Name = "musicIsLinear"
        Me.musicIsLinear.Size = New System.Drawing.Size(13, 12)
        Me.musicIsLinear.TabIndex = 5
        Me.musicIsLinear.TabStop = True
        Me.musicIsLinear.UseVisualStyleBackColor = True
        '
        'musicIsShuffle
        '
        Me.musicIsShuffle.AutoSize = True
        Me.musicIsShuffle.Checked = My.MySettings.Default.musicShuffle
        Me.musicIsShuffle.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "musicShuffle", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.musicIsShuffle.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.musicIsShuffle.Location = New System.Drawing.Point(12, 3)
        Me.musicIsShuffle.Name = "musicIsShuffle"
        Me.musicIsShuffle.Size = New System.Drawing.Size(13, 12)
        Me.musicIsShuffle.TabIndex = 4
        Me.musicIsShuffle.TabStop = True
        Me.musicIsShuffle.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.MessagesIsLinear)
        Me.Panel1.Controls.Add(Me.MessagesIsShuffle)
        Me.Panel1.Location = New System.Drawing.Point(103, 55)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(79, 17)
        Me.Panel1.TabIndex = 8
        '
        'MessagesIsLinear
        '
        Me.MessagesIsLinear.AutoSize = True
        Me.MessagesIsLinear.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.MessagesIsLinear.Location = New System.Drawing.Point(56, 3)
        Me.MessagesIsLinear.Name = "MessagesIsLinear"
        Me.MessagesIsLinear.Size = New System.Drawing.Size(13, 12)
        Me.MessagesIsLinear.TabIndex = 7
        Me.MessagesIsLinear.UseVisualStyleBackColor = True
        '
        'MessagesIsShuffle
        '
        Me.MessagesIsShuffle.AutoSize = True
        Me.MessagesIsShuffle.Checked = My.MySettings.Default.messageShuffle
        Me.MessagesIsShuffle.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "messageShuffle", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.MessagesIsShuffle.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.MessagesIsShuffle.Location = New System.Drawing.Point(11, 3)
        Me.MessagesIsShuffle.Name = "MessagesIsShuffle"
        Me.MessagesIsShuffle.Size = New System.Drawing.Size(13, 12)
        Me.MessagesIsShuffle.TabIndex = 6
        Me.MessagesIsShuffle.TabStop = True
        Me.MessagesIsShuffle.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(146, 17)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(36, 13)
        Me.Label8.TabIndex = 3
        Me.Label8.Text = "Linear"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(99, 17)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(41, 13)
        Me.Label7.TabIndex = 2
        Me.Label7.Text = "Shuffle"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 59)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(54, 13)
        Me.Label6.TabIndex = 1
        Me.Label6.Text = "Messages"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 35)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(92, 13)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Background Music"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.MailboxPasswordTextBox)
        Me.GroupBox5.Controls.Add(Me.MailboxNumberTextBox)
        Me.GroupBox5.Controls.Add(Me.Label4)
        Me.GroupBox5.Controls.Add(Me.Label3)
        Me.GroupBox5.Controls.Add(Me.Label2)
        Me.GroupBox5.Controls.Add(Me.NBXAddressTextBox)
        Me.GroupBox5.Controls.Add(Me.Label1)
        Me.GroupBox5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox5.Location = New System.Drawing.Point(6, 3)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(235, 175)
        Me.GroupBox5.TabIndex = 0
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "NBX Settings"
        '
        'MailboxPasswordTextBox
        '
        Me.MailboxPasswordTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MailboxPasswordTextBox.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "password", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.MailboxPasswordTextBox.Location = New System.Drawing.Point(109, 79)
        Me.MailboxPasswordTextBox.Name = "MailboxPasswordTextBox"
        Me.MailboxPasswordTextBox.Size = New System.Drawing.Size(112, 21)
        Me.MailboxPasswordTextBox.TabIndex = 6
        Me.MailboxPasswordTextBox.Text = My.MySettings.Default.password
        '
        'MailboxNumberTextBox
        '
        Me.MailboxNumberTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MailboxNumberTextBox.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "extension", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.MailboxNumberTextBox.Location = New System.Drawing.Point(109, 49)
        Me.MailboxNumberTextBox.Name = "MailboxNumberTextBox"
        Me.MailboxNumberTextBox.Size = New System.Drawing.Size(112, 21)
        Me.MailboxNumberTextBox.TabIndex = 5
        Me.MailboxNumberTextBox.Text = My.MySettings.Default.extension
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(10, 108)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(204, 64)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "You will need to create a phantom voicemail box on your NBX. After doing so, set i" & _
            "t up. Then, enter the mailbox extension and the password here."
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(10, 82)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(92, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Mailbox Password"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 52)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(93, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Mailbox Extension"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'NBXAddressTextBox
        '
        Me.NBXAddressTextBox.AutoCompleteCustomSource.AddRange(New String() {"192.168.1.190"})
        Me.NBXAddressTextBox.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.NBXAddressTextBox.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.NBXAddressTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.NBXAddressTextBox.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "nbxIp", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.NBXAddressTextBox.Location = New System.Drawing.Point(109, 17)
        Me.NBXAddressTextBox.Name = "NBXAddressTextBox"
        Me.NBXAddressTextBox.Size = New System.Drawing.Size(112, 21)
        Me.NBXAddressTextBox.TabIndex = 1
        Me.NBXAddressTextBox.Text = My.MySettings.Default.nbxIp
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(71, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "NBX  Address"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ControlTab
        '
        Me.ControlTab.Controls.Add(Me.GroupBox9)
        Me.ControlTab.Controls.Add(Me.GroupBox1)
        Me.ControlTab.Controls.Add(Me.GroupBox2)
        Me.ControlTab.Controls.Add(Me.GroupBox3)
        Me.ControlTab.Controls.Add(Me.GroupBox4)
        Me.ControlTab.Location = New System.Drawing.Point(4, 22)
        Me.ControlTab.Name = "ControlTab"
        Me.ControlTab.Padding = New System.Windows.Forms.Padding(3)
        Me.ControlTab.Size = New System.Drawing.Size(544, 248)
        Me.ControlTab.TabIndex = 0
        Me.ControlTab.Text = "Controls"
        Me.ControlTab.UseVisualStyleBackColor = True
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.AutoDiscoverCheckBox)
        Me.GroupBox9.Controls.Add(Me.PictureBox1)
        Me.GroupBox9.Controls.Add(Me.messageVolTrack)
        Me.GroupBox9.Controls.Add(Me.Label13)
        Me.GroupBox9.Controls.Add(Me.Label11)
        Me.GroupBox9.Controls.Add(Me.musicVolumeTrack)
        Me.GroupBox9.Location = New System.Drawing.Point(6, 185)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(534, 58)
        Me.GroupBox9.TabIndex = 12
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "Volume"
        '
        'AutoDiscoverCheckBox
        '
        Me.AutoDiscoverCheckBox.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.AutoDiscoverCheckBox.Location = New System.Drawing.Point(290, 10)
        Me.AutoDiscoverCheckBox.Name = "AutoDiscoverCheckBox"
        Me.AutoDiscoverCheckBox.Size = New System.Drawing.Size(102, 44)
        Me.AutoDiscoverCheckBox.TabIndex = 5
        Me.AutoDiscoverCheckBox.Text = "Auto Discover new messages"
        Me.AutoDiscoverCheckBox.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.BackgroundImage = CType(resources.GetObject("PictureBox1.BackgroundImage"), System.Drawing.Image)
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PictureBox1.Location = New System.Drawing.Point(399, 10)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(126, 42)
        Me.PictureBox1.TabIndex = 15
        Me.PictureBox1.TabStop = False
        '
        'messageVolTrack
        '
        Me.messageVolTrack.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "messageVolume", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.messageVolTrack.LargeChange = 20
        Me.messageVolTrack.Location = New System.Drawing.Point(200, 10)
        Me.messageVolTrack.Maximum = 100
        Me.messageVolTrack.Name = "messageVolTrack"
        Me.messageVolTrack.Size = New System.Drawing.Size(72, 42)
        Me.messageVolTrack.SmallChange = 2
        Me.messageVolTrack.TabIndex = 14
        Me.messageVolTrack.TickFrequency = 10
        Me.messageVolTrack.Value = My.MySettings.Default.messageVolume
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(131, 17)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(63, 13)
        Me.Label13.TabIndex = 13
        Me.Label13.Text = "Messages"
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(8, 17)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(39, 17)
        Me.Label11.TabIndex = 12
        Me.Label11.Text = "Music"
        '
        'musicVolumeTrack
        '
        Me.musicVolumeTrack.BackColor = System.Drawing.SystemColors.ControlLight
        Me.musicVolumeTrack.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "musicVolume", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.musicVolumeTrack.LargeChange = 20
        Me.musicVolumeTrack.Location = New System.Drawing.Point(53, 10)
        Me.musicVolumeTrack.Maximum = 100
        Me.musicVolumeTrack.Name = "musicVolumeTrack"
        Me.musicVolumeTrack.Size = New System.Drawing.Size(72, 42)
        Me.musicVolumeTrack.SmallChange = 20
        Me.musicVolumeTrack.TabIndex = 11
        Me.musicVolumeTrack.TickFrequency = 10
        Me.musicVolumeTrack.Value = My.MySettings.Default.musicVolume
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.musicList)
        Me.GroupBox1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(322, 84)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Background Music"
        '
        'musicList
        '
        Me.musicList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.musicList.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.musicList.FormattingEnabled = True
        Me.musicList.Location = New System.Drawing.Point(11, 20)
        Me.musicList.Name = "musicList"
        Me.musicList.Size = New System.Drawing.Size(303, 54)
        Me.musicList.TabIndex = 0
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.wmp)
        Me.GroupBox2.Controls.Add(Me.messageList)
        Me.GroupBox2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(6, 96)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(322, 84)
        Me.GroupBox2.TabIndex = 8
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Messages"
        '
        'messageList
        '
        Me.messageList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.messageList.ContextMenuStrip = Me.MessagesCMS
        Me.messageList.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.messageList.FormattingEnabled = True
        Me.messageList.Location = New System.Drawing.Point(9, 19)
        Me.messageList.Name = "messageList"
        Me.messageList.Size = New System.Drawing.Size(303, 54)
        Me.messageList.TabIndex = 6
        '
        'MessagesCMS
        '
        Me.MessagesCMS.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RenameCMSItem})
        Me.MessagesCMS.Name = "MessagesCMS"
        Me.MessagesCMS.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.MessagesCMS.Size = New System.Drawing.Size(125, 26)
        '
        'RenameCMSItem
        '
        Me.RenameCMSItem.Name = "RenameCMSItem"
        Me.RenameCMSItem.Size = New System.Drawing.Size(124, 22)
        Me.RenameCMSItem.Text = "Rename"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.DownMusicButton)
        Me.GroupBox3.Controls.Add(Me.UpMusicButton)
        Me.GroupBox3.Controls.Add(Me.StopButton)
        Me.GroupBox3.Controls.Add(Me.AddMusicButton)
        Me.GroupBox3.Controls.Add(Me.PlayButton)
        Me.GroupBox3.Controls.Add(Me.RemoveMusicButton)
        Me.GroupBox3.Location = New System.Drawing.Point(333, 6)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(208, 83)
        Me.GroupBox3.TabIndex = 9
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Music Controls"
        '
        'DownMusicButton
        '
        Me.DownMusicButton.Enabled = False
        Me.DownMusicButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.DownMusicButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DownMusicButton.Location = New System.Drawing.Point(72, 49)
        Me.DownMusicButton.Name = "DownMusicButton"
        Me.DownMusicButton.Size = New System.Drawing.Size(60, 25)
        Me.DownMusicButton.TabIndex = 6
        Me.DownMusicButton.Text = "Down"
        Me.DownMusicButton.UseVisualStyleBackColor = True
        '
        'UpMusicButton
        '
        Me.UpMusicButton.Enabled = False
        Me.UpMusicButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.UpMusicButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UpMusicButton.Location = New System.Drawing.Point(72, 19)
        Me.UpMusicButton.Name = "UpMusicButton"
        Me.UpMusicButton.Size = New System.Drawing.Size(60, 25)
        Me.UpMusicButton.TabIndex = 5
        Me.UpMusicButton.Text = "Up"
        Me.UpMusicButton.UseVisualStyleBackColor = True
        '
        'StopButton
        '
        Me.StopButton.Enabled = False
        Me.StopButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Red
        Me.StopButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.StopButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StopButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.StopButton.Location = New System.Drawing.Point(138, 49)
        Me.StopButton.Name = "StopButton"
        Me.StopButton.Size = New System.Drawing.Size(60, 25)
        Me.StopButton.TabIndex = 3
        Me.StopButton.TabStop = False
        Me.StopButton.Text = "Stop"
        Me.StopButton.UseVisualStyleBackColor = True
        '
        'AddMusicButton
        '
        Me.AddMusicButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.AddMusicButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AddMusicButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.AddMusicButton.Location = New System.Drawing.Point(6, 19)
        Me.AddMusicButton.Name = "AddMusicButton"
        Me.AddMusicButton.Size = New System.Drawing.Size(60, 25)
        Me.AddMusicButton.TabIndex = 1
        Me.AddMusicButton.TabStop = False
        Me.AddMusicButton.Text = "Add"
        Me.AddMusicButton.UseVisualStyleBackColor = True
        '
        'PlayButton
        '
        Me.PlayButton.Enabled = False
        Me.PlayButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Lime
        Me.PlayButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.PlayButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PlayButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PlayButton.Location = New System.Drawing.Point(138, 19)
        Me.PlayButton.Name = "PlayButton"
        Me.PlayButton.Size = New System.Drawing.Size(60, 25)
        Me.PlayButton.TabIndex = 2
        Me.PlayButton.TabStop = False
        Me.PlayButton.Text = "Play"
        Me.PlayButton.UseVisualStyleBackColor = True
        '
        'RemoveMusicButton
        '
        Me.RemoveMusicButton.Enabled = False
        Me.RemoveMusicButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.RemoveMusicButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RemoveMusicButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RemoveMusicButton.Location = New System.Drawing.Point(6, 49)
        Me.RemoveMusicButton.Name = "RemoveMusicButton"
        Me.RemoveMusicButton.Size = New System.Drawing.Size(60, 25)
        Me.RemoveMusicButton.TabIndex = 4
        Me.RemoveMusicButton.TabStop = False
        Me.RemoveMusicButton.Text = "Remove"
        Me.RemoveMusicButton.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.DiscoverMessages)
        Me.GroupBox4.Controls.Add(Me.PreviewButton)
        Me.GroupBox4.Controls.Add(Me.DownMessageButton)
        Me.GroupBox4.Controls.Add(Me.UpMessageButton)
        Me.GroupBox4.Controls.Add(Me.RemoveMessageButton)
        Me.GroupBox4.Controls.Add(Me.AddMessageButton)
        Me.GroupBox4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox4.Location = New System.Drawing.Point(333, 96)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(208, 83)
        Me.GroupBox4.TabIndex = 10
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Message Controls"
        '
        'DiscoverMessages
        '
        Me.DiscoverMessages.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.DiscoverMessages.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DiscoverMessages.Location = New System.Drawing.Point(137, 49)
        Me.DiscoverMessages.Name = "DiscoverMessages"
        Me.DiscoverMessages.Size = New System.Drawing.Size(60, 25)
        Me.DiscoverMessages.TabIndex = 5
        Me.DiscoverMessages.Text = "Discover"
        Me.DiscoverMessages.UseVisualStyleBackColor = True
        '
        'PreviewButton
        '
        Me.PreviewButton.Enabled = False
        Me.PreviewButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.PreviewButton.Location = New System.Drawing.Point(137, 18)
        Me.PreviewButton.Name = "PreviewButton"
        Me.PreviewButton.Size = New System.Drawing.Size(60, 25)
        Me.PreviewButton.TabIndex = 4
        Me.PreviewButton.Text = "Preview"
        Me.PreviewButton.UseVisualStyleBackColor = True
        '
        'DownMessageButton
        '
        Me.DownMessageButton.Enabled = False
        Me.DownMessageButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.DownMessageButton.Location = New System.Drawing.Point(71, 49)
        Me.DownMessageButton.Name = "DownMessageButton"
        Me.DownMessageButton.Size = New System.Drawing.Size(60, 25)
        Me.DownMessageButton.TabIndex = 3
        Me.DownMessageButton.Text = "Down"
        Me.DownMessageButton.UseVisualStyleBackColor = True
        '
        'UpMessageButton
        '
        Me.UpMessageButton.Enabled = False
        Me.UpMessageButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.UpMessageButton.Location = New System.Drawing.Point(71, 18)
        Me.UpMessageButton.Name = "UpMessageButton"
        Me.UpMessageButton.Size = New System.Drawing.Size(60, 25)
        Me.UpMessageButton.TabIndex = 2
        Me.UpMessageButton.Text = "Up"
        Me.UpMessageButton.UseVisualStyleBackColor = True
        '
        'RemoveMessageButton
        '
        Me.RemoveMessageButton.Enabled = False
        Me.RemoveMessageButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.RemoveMessageButton.Location = New System.Drawing.Point(5, 49)
        Me.RemoveMessageButton.Name = "RemoveMessageButton"
        Me.RemoveMessageButton.Size = New System.Drawing.Size(60, 25)
        Me.RemoveMessageButton.TabIndex = 1
        Me.RemoveMessageButton.Text = "Remove"
        Me.RemoveMessageButton.UseVisualStyleBackColor = True
        '
        'AddMessageButton
        '
        Me.AddMessageButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.AddMessageButton.Location = New System.Drawing.Point(5, 18)
        Me.AddMessageButton.Name = "AddMessageButton"
        Me.AddMessageButton.Size = New System.Drawing.Size(60, 25)
        Me.AddMessageButton.TabIndex = 0
        Me.AddMessageButton.Text = "Add"
        Me.AddMessageButton.UseVisualStyleBackColor = True
        '
        'ScriptTab
        '
        Me.ScriptTab.Controls.Add(Me.Button1)
        Me.ScriptTab.Controls.Add(Me.WebBrowser1)
        Me.ScriptTab.Location = New System.Drawing.Point(4, 22)
        Me.ScriptTab.Name = "ScriptTab"
        Me.ScriptTab.Size = New System.Drawing.Size(544, 248)
        Me.ScriptTab.TabIndex = 2
        Me.ScriptTab.Text = "Script Generator"
        Me.ScriptTab.UseVisualStyleBackColor = True
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Location = New System.Drawing.Point(0, 0)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(544, 215)
        Me.WebBrowser1.TabIndex = 0
        Me.WebBrowser1.Url = New System.Uri("http://127.0.0.1:10406/GO_SCRIPTGEN", System.UriKind.Absolute)
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(553, 24)
        Me.MenuStrip1.TabIndex = 12
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitToolStripMenuItem1, Me.EnterScriptSettingsToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(35, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'ExitToolStripMenuItem1
        '
        Me.ExitToolStripMenuItem1.Name = "ExitToolStripMenuItem1"
        Me.ExitToolStripMenuItem1.Size = New System.Drawing.Size(195, 22)
        Me.ExitToolStripMenuItem1.Text = "Exit"
        '
        'EnterScriptSettingsToolStripMenuItem
        '
        Me.EnterScriptSettingsToolStripMenuItem.Name = "EnterScriptSettingsToolStripMenuItem"
        Me.EnterScriptSettingsToolStripMenuItem.Size = New System.Drawing.Size(195, 22)
        Me.EnterScriptSettingsToolStripMenuItem.Text = "Enter Script Settings..."
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShowHelpToolStripMenuItem, Me.RegisterToolStripMenuItem, Me.AboutToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(40, 20)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'ShowHelpToolStripMenuItem
        '
        Me.ShowHelpToolStripMenuItem.Name = "ShowHelpToolStripMenuItem"
        Me.ShowHelpToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.ShowHelpToolStripMenuItem.Text = "Help..."
        '
        'RegisterToolStripMenuItem
        '
        Me.RegisterToolStripMenuItem.Name = "RegisterToolStripMenuItem"
        Me.RegisterToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.RegisterToolStripMenuItem.Text = "Register..."
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.AboutToolStripMenuItem.Text = "About..."
        '
        'messageTimer
        '
        Me.messageTimer.Interval = 30
        '
        'StatusTextBox
        '
        Me.StatusTextBox.BackColor = System.Drawing.SystemColors.Control
        Me.StatusTextBox.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusTextBox.Location = New System.Drawing.Point(4, 307)
        Me.StatusTextBox.Name = "StatusTextBox"
        Me.StatusTextBox.ReadOnly = True
        Me.StatusTextBox.Size = New System.Drawing.Size(355, 22)
        Me.StatusTextBox.TabIndex = 13
        Me.StatusTextBox.TabStop = False
        Me.StatusTextBox.Text = "Ready."
        '
        'MessagePlayingLabel
        '
        Me.MessagePlayingLabel.AutoSize = True
        Me.MessagePlayingLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MessagePlayingLabel.Location = New System.Drawing.Point(252, 29)
        Me.MessagePlayingLabel.Name = "MessagePlayingLabel"
        Me.MessagePlayingLabel.Size = New System.Drawing.Size(268, 14)
        Me.MessagePlayingLabel.TabIndex = 14
        Me.MessagePlayingLabel.Text = "Currently playing a message, please wait..."
        Me.MessagePlayingLabel.Visible = False
        '
        'downloadProgress
        '
        Me.downloadProgress.ForeColor = System.Drawing.SystemColors.Desktop
        Me.downloadProgress.Location = New System.Drawing.Point(365, 308)
        Me.downloadProgress.Maximum = 101
        Me.downloadProgress.Name = "downloadProgress"
        Me.downloadProgress.Size = New System.Drawing.Size(182, 20)
        Me.downloadProgress.TabIndex = 15
        '
        'wmp
        '
        Me.wmp.Enabled = True
        Me.wmp.Location = New System.Drawing.Point(247, 1)
        Me.wmp.Name = "wmp"
        Me.wmp.OcxState = CType(resources.GetObject("wmp.OcxState"), System.Windows.Forms.AxHost.State)
        Me.wmp.Size = New System.Drawing.Size(21, 12)
        Me.wmp.TabIndex = 5
        Me.wmp.TabStop = False
        Me.wmp.Visible = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(397, 221)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(140, 24)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "Print"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(553, 331)
        Me.Controls.Add(Me.downloadProgress)
        Me.Controls.Add(Me.MessagePlayingLabel)
        Me.Controls.Add(Me.StatusTextBox)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.TabControl1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.ShowInTaskbar = False
        Me.Text = "NBX On Hold Marketing"
        Me.cms1.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.SettingsTab.ResumeLayout(False)
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.ControlTab.ResumeLayout(False)
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.messageVolTrack, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.musicVolumeTrack, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.MessagesCMS.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.ScriptTab.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.wmp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents DiscoverTimer As System.Windows.Forms.Timer
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents sysTray As System.Windows.Forms.NotifyIcon
    Friend WithEvents cms1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents SettingsTab As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents NBXAddressTextBox As System.Windows.Forms.TextBox
    Friend WithEvents MailboxPasswordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents MailboxNumberTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents musicIsLinear As System.Windows.Forms.RadioButton
    Friend WithEvents musicIsShuffle As System.Windows.Forms.RadioButton
    Friend WithEvents MessagesIsShuffle As System.Windows.Forms.RadioButton
    Friend WithEvents MessagesIsLinear As System.Windows.Forms.RadioButton
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TrackBar1 As System.Windows.Forms.TrackBar
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents intervalLabel As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents SaveToTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ControlTab As System.Windows.Forms.TabPage
    Friend WithEvents musicVolumeTrack As System.Windows.Forms.TrackBar
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents musicList As System.Windows.Forms.ListBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents messageList As System.Windows.Forms.ListBox
    Friend WithEvents wmp As AxWMPLib.AxWindowsMediaPlayer
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents DownMusicButton As System.Windows.Forms.Button
    Friend WithEvents UpMusicButton As System.Windows.Forms.Button
    Friend WithEvents StopButton As System.Windows.Forms.Button
    Friend WithEvents AddMusicButton As System.Windows.Forms.Button
    Friend WithEvents PlayButton As System.Windows.Forms.Button
    Friend WithEvents RemoveMusicButton As System.Windows.Forms.Button
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents DownMessageButton As System.Windows.Forms.Button
    Friend WithEvents UpMessageButton As System.Windows.Forms.Button
    Friend WithEvents RemoveMessageButton As System.Windows.Forms.Button
    Friend WithEvents AddMessageButton As System.Windows.Forms.Button
    Friend WithEvents GroupBox9 As System.Windows.Forms.GroupBox
    Friend WithEvents messageVolTrack As System.Windows.Forms.TrackBar
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents messageTimer As System.Windows.Forms.Timer
    Friend WithEvents PreviewButton As System.Windows.Forms.Button
    Friend WithEvents AutoDiscoverCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents DiscoverMessages As System.Windows.Forms.Button
    Friend WithEvents StatusTextBox As System.Windows.Forms.TextBox
    Friend WithEvents MessagePlayingLabel As System.Windows.Forms.Label
    Friend WithEvents MessagesCMS As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents RenameCMSItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents downloadProgress As System.Windows.Forms.ProgressBar
    Friend WithEvents ScriptTab As System.Windows.Forms.TabPage
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Friend WithEvents EnterScriptSettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowHelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RegisterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RestoreToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Button1 As System.Windows.Forms.Button

End Class
