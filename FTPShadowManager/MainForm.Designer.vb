Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.Link_NavWelcome = New System.Windows.Forms.LinkLabel
        Me.Link_NavUser = New System.Windows.Forms.LinkLabel
        Me.Link_NavBlock = New System.Windows.Forms.LinkLabel
        Me.Link_NavOnline = New System.Windows.Forms.LinkLabel
        Me.Link_NavSetting = New System.Windows.Forms.LinkLabel
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel
        Me.Label_Welcome = New System.Windows.Forms.Label
        Me.Group_User = New System.Windows.Forms.GroupBox
        Me.List_UserList = New System.Windows.Forms.ListBox
        Me.Link_RefreshUserList = New System.Windows.Forms.LinkLabel
        Me.Link_NewUser = New System.Windows.Forms.LinkLabel
        Me.Label2 = New System.Windows.Forms.Label
        Me.Group_UserInfo = New System.Windows.Forms.GroupBox
        Me.Text_LocalIP = New System.Windows.Forms.TextBox
        Me.Label39 = New System.Windows.Forms.Label
        Me.Text_UserName = New System.Windows.Forms.TextBox
        Me.Link_NavUserFromUserInfo = New System.Windows.Forms.LinkLabel
        Me.Link_UserSave2 = New System.Windows.Forms.LinkLabel
        Me.Link_UserDelete2 = New System.Windows.Forms.LinkLabel
        Me.Link_UserSetPassword = New System.Windows.Forms.LinkLabel
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.Check_UserNeedRedirect = New System.Windows.Forms.CheckBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.Link_UserSave = New System.Windows.Forms.LinkLabel
        Me.Label15 = New System.Windows.Forms.Label
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.Numeric_UserMaxCountPerIP = New System.Windows.Forms.NumericUpDown
        Me.Label14 = New System.Windows.Forms.Label
        Me.Numeric_UserMaxCount = New System.Windows.Forms.NumericUpDown
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Text_UserLimitedExt = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.Check_UserReadonly = New System.Windows.Forms.CheckBox
        Me.Check_UserEnabled = New System.Windows.Forms.CheckBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Text_UserRemotePassword = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.Text_UserRemoteAccount = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Text_UserRemotePath = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Numeric_UserRemotePort = New System.Windows.Forms.NumericUpDown
        Me.Label6 = New System.Windows.Forms.Label
        Me.Text_UserRemoteIP = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Link_UserDelete = New System.Windows.Forms.LinkLabel
        Me.Check_UserAnonymous = New System.Windows.Forms.CheckBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Group_Block = New System.Windows.Forms.GroupBox
        Me.Link_BlockSaveSettings = New System.Windows.Forms.LinkLabel
        Me.Link_BlockGetSettings = New System.Windows.Forms.LinkLabel
        Me.Numeric_TryLink_BlockTime = New System.Windows.Forms.NumericUpDown
        Me.Label36 = New System.Windows.Forms.Label
        Me.Numeric_TryLink_MinTime = New System.Windows.Forms.NumericUpDown
        Me.Numeric_TryLink_MaxTries = New System.Windows.Forms.NumericUpDown
        Me.Label35 = New System.Windows.Forms.Label
        Me.Label32 = New System.Windows.Forms.Label
        Me.Numeric_TryPassword_BlockTime = New System.Windows.Forms.NumericUpDown
        Me.Numeric_TryPassword_MinTime = New System.Windows.Forms.NumericUpDown
        Me.Numeric_TryPassword_MaxTries = New System.Windows.Forms.NumericUpDown
        Me.Label31 = New System.Windows.Forms.Label
        Me.Panel10 = New System.Windows.Forms.Panel
        Me.Link_BlockTRemove = New System.Windows.Forms.LinkLabel
        Me.Link_BlockTRefresh = New System.Windows.Forms.LinkLabel
        Me.List_BlockT = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.Label20 = New System.Windows.Forms.Label
        Me.Panel6 = New System.Windows.Forms.Panel
        Me.Link_BlockPRemove = New System.Windows.Forms.LinkLabel
        Me.Link_BlockPAdd = New System.Windows.Forms.LinkLabel
        Me.Link_BlockPRefresh = New System.Windows.Forms.LinkLabel
        Me.List_BlockP = New System.Windows.Forms.ListBox
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label33 = New System.Windows.Forms.Label
        Me.Label34 = New System.Windows.Forms.Label
        Me.Group_Online = New System.Windows.Forms.GroupBox
        Me.Link_OnlineBlock = New System.Windows.Forms.LinkLabel
        Me.Link_OnlineKill = New System.Windows.Forms.LinkLabel
        Me.Link_OnlineRefresh = New System.Windows.Forms.LinkLabel
        Me.List_Online = New System.Windows.Forms.ListView
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.Group_Setting = New System.Windows.Forms.GroupBox
        Me.ComboBox_SQLServiceMode = New System.Windows.Forms.ComboBox
        Me.Text_SettingLicense = New System.Windows.Forms.TextBox
        Me.Link_SettingRegister = New System.Windows.Forms.LinkLabel
        Me.Label30 = New System.Windows.Forms.Label
        Me.Label29 = New System.Windows.Forms.Label
        Me.Panel9 = New System.Windows.Forms.Panel
        Me.Link_SettingSaveSetting = New System.Windows.Forms.LinkLabel
        Me.Link_SettingGetSetting = New System.Windows.Forms.LinkLabel
        Me.Text_SettingWelcomeText = New System.Windows.Forms.TextBox
        Me.Label28 = New System.Windows.Forms.Label
        Me.Numeric_SettingServicePort = New System.Windows.Forms.NumericUpDown
        Me.Label27 = New System.Windows.Forms.Label
        Me.Label26 = New System.Windows.Forms.Label
        Me.Text_SettingServiceIP = New System.Windows.Forms.TextBox
        Me.Label25 = New System.Windows.Forms.Label
        Me.Text_SettingDBCnnStr = New System.Windows.Forms.TextBox
        Me.Label24 = New System.Windows.Forms.Label
        Me.Label23 = New System.Windows.Forms.Label
        Me.Panel8 = New System.Windows.Forms.Panel
        Me.Link_SettingRefreshStatus = New System.Windows.Forms.LinkLabel
        Me.Link_SettingStopService = New System.Windows.Forms.LinkLabel
        Me.Link_SettingStartService = New System.Windows.Forms.LinkLabel
        Me.Label_ServiceStatus = New System.Windows.Forms.Label
        Me.Label22 = New System.Windows.Forms.Label
        Me.Panel7 = New System.Windows.Forms.Panel
        Me.Label21 = New System.Windows.Forms.Label
        Me.Group_Contact = New System.Windows.Forms.GroupBox
        Me.Link_URLbiz = New System.Windows.Forms.LinkLabel
        Me.Link_Contact = New System.Windows.Forms.LinkLabel
        Me.Timer_KeepAlive = New System.Windows.Forms.Timer(Me.components)
        Me.Panel11 = New System.Windows.Forms.Panel
        Me.Link_ImportSettings = New System.Windows.Forms.LinkLabel
        Me.Link_ExportSettings = New System.Windows.Forms.LinkLabel
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.Group_User.SuspendLayout()
        Me.Group_UserInfo.SuspendLayout()
        CType(Me.Numeric_UserMaxCountPerIP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Numeric_UserMaxCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Numeric_UserRemotePort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_Block.SuspendLayout()
        CType(Me.Numeric_TryLink_BlockTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Numeric_TryLink_MinTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Numeric_TryLink_MaxTries, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Numeric_TryPassword_BlockTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Numeric_TryPassword_MinTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Numeric_TryPassword_MaxTries, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_Online.SuspendLayout()
        Me.Group_Setting.SuspendLayout()
        CType(Me.Numeric_SettingServicePort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_Contact.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Link_NavWelcome
        '
        Me.Link_NavWelcome.AutoSize = True
        Me.Link_NavWelcome.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Link_NavWelcome.Location = New System.Drawing.Point(13, 76)
        Me.Link_NavWelcome.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Link_NavWelcome.Name = "Link_NavWelcome"
        Me.Link_NavWelcome.Size = New System.Drawing.Size(71, 17)
        Me.Link_NavWelcome.TabIndex = 1
        Me.Link_NavWelcome.TabStop = True
        Me.Link_NavWelcome.Text = "Welcome"
        '
        'Link_NavUser
        '
        Me.Link_NavUser.AutoSize = True
        Me.Link_NavUser.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Link_NavUser.Location = New System.Drawing.Point(13, 106)
        Me.Link_NavUser.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Link_NavUser.Name = "Link_NavUser"
        Me.Link_NavUser.Size = New System.Drawing.Size(39, 17)
        Me.Link_NavUser.TabIndex = 2
        Me.Link_NavUser.TabStop = True
        Me.Link_NavUser.Text = "User"
        '
        'Link_NavBlock
        '
        Me.Link_NavBlock.AutoSize = True
        Me.Link_NavBlock.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Link_NavBlock.Location = New System.Drawing.Point(13, 136)
        Me.Link_NavBlock.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Link_NavBlock.Name = "Link_NavBlock"
        Me.Link_NavBlock.Size = New System.Drawing.Size(44, 17)
        Me.Link_NavBlock.TabIndex = 3
        Me.Link_NavBlock.TabStop = True
        Me.Link_NavBlock.Text = "Block"
        '
        'Link_NavOnline
        '
        Me.Link_NavOnline.AutoSize = True
        Me.Link_NavOnline.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Link_NavOnline.Location = New System.Drawing.Point(13, 166)
        Me.Link_NavOnline.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Link_NavOnline.Name = "Link_NavOnline"
        Me.Link_NavOnline.Size = New System.Drawing.Size(50, 17)
        Me.Link_NavOnline.TabIndex = 5
        Me.Link_NavOnline.TabStop = True
        Me.Link_NavOnline.Text = "Online"
        '
        'Link_NavSetting
        '
        Me.Link_NavSetting.AutoSize = True
        Me.Link_NavSetting.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Link_NavSetting.Location = New System.Drawing.Point(13, 196)
        Me.Link_NavSetting.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Link_NavSetting.Name = "Link_NavSetting"
        Me.Link_NavSetting.Size = New System.Drawing.Size(53, 17)
        Me.Link_NavSetting.TabIndex = 6
        Me.Link_NavSetting.TabStop = True
        Me.Link_NavSetting.Text = "Setting"
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlowLayoutPanel1.AutoScroll = True
        Me.FlowLayoutPanel1.Controls.Add(Me.Label_Welcome)
        Me.FlowLayoutPanel1.Controls.Add(Me.Group_User)
        Me.FlowLayoutPanel1.Controls.Add(Me.Group_UserInfo)
        Me.FlowLayoutPanel1.Controls.Add(Me.Group_Block)
        Me.FlowLayoutPanel1.Controls.Add(Me.Group_Online)
        Me.FlowLayoutPanel1.Controls.Add(Me.Group_Setting)
        Me.FlowLayoutPanel1.Controls.Add(Me.Group_Contact)
        Me.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(89, 66)
        Me.FlowLayoutPanel1.MinimumSize = New System.Drawing.Size(518, 455)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(518, 455)
        Me.FlowLayoutPanel1.TabIndex = 8
        Me.FlowLayoutPanel1.WrapContents = False
        '
        'Label_Welcome
        '
        Me.Label_Welcome.AutoSize = True
        Me.Label_Welcome.Location = New System.Drawing.Point(3, 0)
        Me.Label_Welcome.Name = "Label_Welcome"
        Me.Label_Welcome.Size = New System.Drawing.Size(376, 85)
        Me.Label_Welcome.TabIndex = 0
        Me.Label_Welcome.Text = "" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Welcome to use FTP Shadow 2.0." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "You ca" & _
            "n monitor service status and modify settings here." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'Group_User
        '
        Me.Group_User.Controls.Add(Me.List_UserList)
        Me.Group_User.Controls.Add(Me.Link_RefreshUserList)
        Me.Group_User.Controls.Add(Me.Link_NewUser)
        Me.Group_User.Controls.Add(Me.Label2)
        Me.Group_User.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Group_User.Location = New System.Drawing.Point(3, 88)
        Me.Group_User.Name = "Group_User"
        Me.Group_User.Size = New System.Drawing.Size(476, 264)
        Me.Group_User.TabIndex = 1
        Me.Group_User.TabStop = False
        Me.Group_User.Text = "User"
        '
        'List_UserList
        '
        Me.List_UserList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.List_UserList.BackColor = System.Drawing.Color.White
        Me.List_UserList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.List_UserList.FormattingEnabled = True
        Me.List_UserList.ItemHeight = 17
        Me.List_UserList.Location = New System.Drawing.Point(6, 65)
        Me.List_UserList.Name = "List_UserList"
        Me.List_UserList.Size = New System.Drawing.Size(464, 172)
        Me.List_UserList.TabIndex = 1
        '
        'Link_RefreshUserList
        '
        Me.Link_RefreshUserList.AutoSize = True
        Me.Link_RefreshUserList.Location = New System.Drawing.Point(396, 23)
        Me.Link_RefreshUserList.Name = "Link_RefreshUserList"
        Me.Link_RefreshUserList.Size = New System.Drawing.Size(60, 17)
        Me.Link_RefreshUserList.TabIndex = 0
        Me.Link_RefreshUserList.TabStop = True
        Me.Link_RefreshUserList.Text = "Refresh"
        '
        'Link_NewUser
        '
        Me.Link_NewUser.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Link_NewUser.AutoSize = True
        Me.Link_NewUser.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Link_NewUser.Location = New System.Drawing.Point(396, 43)
        Me.Link_NewUser.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Link_NewUser.Name = "Link_NewUser"
        Me.Link_NewUser.Size = New System.Drawing.Size(37, 17)
        Me.Link_NewUser.TabIndex = 2
        Me.Link_NewUser.TabStop = True
        Me.Link_NewUser.Text = "New"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(2, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(270, 34)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Please select a user item to view or edit;" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Click ""New"" to create a new user item."
        '
        'Group_UserInfo
        '
        Me.Group_UserInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Group_UserInfo.Controls.Add(Me.Text_LocalIP)
        Me.Group_UserInfo.Controls.Add(Me.Label39)
        Me.Group_UserInfo.Controls.Add(Me.Text_UserName)
        Me.Group_UserInfo.Controls.Add(Me.Link_NavUserFromUserInfo)
        Me.Group_UserInfo.Controls.Add(Me.Link_UserSave2)
        Me.Group_UserInfo.Controls.Add(Me.Link_UserDelete2)
        Me.Group_UserInfo.Controls.Add(Me.Link_UserSetPassword)
        Me.Group_UserInfo.Controls.Add(Me.Panel5)
        Me.Group_UserInfo.Controls.Add(Me.Check_UserNeedRedirect)
        Me.Group_UserInfo.Controls.Add(Me.Label18)
        Me.Group_UserInfo.Controls.Add(Me.Label17)
        Me.Group_UserInfo.Controls.Add(Me.Label16)
        Me.Group_UserInfo.Controls.Add(Me.Link_UserSave)
        Me.Group_UserInfo.Controls.Add(Me.Label15)
        Me.Group_UserInfo.Controls.Add(Me.Panel4)
        Me.Group_UserInfo.Controls.Add(Me.Numeric_UserMaxCountPerIP)
        Me.Group_UserInfo.Controls.Add(Me.Label14)
        Me.Group_UserInfo.Controls.Add(Me.Numeric_UserMaxCount)
        Me.Group_UserInfo.Controls.Add(Me.Label13)
        Me.Group_UserInfo.Controls.Add(Me.Label12)
        Me.Group_UserInfo.Controls.Add(Me.Panel3)
        Me.Group_UserInfo.Controls.Add(Me.Text_UserLimitedExt)
        Me.Group_UserInfo.Controls.Add(Me.Label11)
        Me.Group_UserInfo.Controls.Add(Me.Check_UserReadonly)
        Me.Group_UserInfo.Controls.Add(Me.Check_UserEnabled)
        Me.Group_UserInfo.Controls.Add(Me.Label10)
        Me.Group_UserInfo.Controls.Add(Me.Panel2)
        Me.Group_UserInfo.Controls.Add(Me.Text_UserRemotePassword)
        Me.Group_UserInfo.Controls.Add(Me.Label9)
        Me.Group_UserInfo.Controls.Add(Me.Text_UserRemoteAccount)
        Me.Group_UserInfo.Controls.Add(Me.Label8)
        Me.Group_UserInfo.Controls.Add(Me.Text_UserRemotePath)
        Me.Group_UserInfo.Controls.Add(Me.Label7)
        Me.Group_UserInfo.Controls.Add(Me.Numeric_UserRemotePort)
        Me.Group_UserInfo.Controls.Add(Me.Label6)
        Me.Group_UserInfo.Controls.Add(Me.Text_UserRemoteIP)
        Me.Group_UserInfo.Controls.Add(Me.Label5)
        Me.Group_UserInfo.Controls.Add(Me.Label4)
        Me.Group_UserInfo.Controls.Add(Me.Panel1)
        Me.Group_UserInfo.Controls.Add(Me.Link_UserDelete)
        Me.Group_UserInfo.Controls.Add(Me.Check_UserAnonymous)
        Me.Group_UserInfo.Controls.Add(Me.Label3)
        Me.Group_UserInfo.Controls.Add(Me.Label1)
        Me.Group_UserInfo.Location = New System.Drawing.Point(3, 358)
        Me.Group_UserInfo.Name = "Group_UserInfo"
        Me.Group_UserInfo.Size = New System.Drawing.Size(476, 768)
        Me.Group_UserInfo.TabIndex = 2
        Me.Group_UserInfo.TabStop = False
        Me.Group_UserInfo.Text = "User Info"
        Me.Group_UserInfo.Visible = False
        '
        'Text_LocalIP
        '
        Me.Text_LocalIP.Location = New System.Drawing.Point(237, 293)
        Me.Text_LocalIP.MaxLength = 256
        Me.Text_LocalIP.Name = "Text_LocalIP"
        Me.Text_LocalIP.Size = New System.Drawing.Size(233, 25)
        Me.Text_LocalIP.TabIndex = 11
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Location = New System.Drawing.Point(11, 296)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(220, 17)
        Me.Label39.TabIndex = 43
        Me.Label39.Text = "IP for connecting to FTP service:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.Label39.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Text_UserName
        '
        Me.Text_UserName.Location = New System.Drawing.Point(97, 19)
        Me.Text_UserName.MaxLength = 256
        Me.Text_UserName.Name = "Text_UserName"
        Me.Text_UserName.Size = New System.Drawing.Size(373, 25)
        Me.Text_UserName.TabIndex = 3
        '
        'Link_NavUserFromUserInfo
        '
        Me.Link_NavUserFromUserInfo.AutoSize = True
        Me.Link_NavUserFromUserInfo.Location = New System.Drawing.Point(98, 0)
        Me.Link_NavUserFromUserInfo.Name = "Link_NavUserFromUserInfo"
        Me.Link_NavUserFromUserInfo.Size = New System.Drawing.Size(112, 17)
        Me.Link_NavUserFromUserInfo.TabIndex = 0
        Me.Link_NavUserFromUserInfo.TabStop = True
        Me.Link_NavUserFromUserInfo.Text = "Back to user list"
        '
        'Link_UserSave2
        '
        Me.Link_UserSave2.AutoSize = True
        Me.Link_UserSave2.Location = New System.Drawing.Point(352, 732)
        Me.Link_UserSave2.Name = "Link_UserSave2"
        Me.Link_UserSave2.Size = New System.Drawing.Size(96, 17)
        Me.Link_UserSave2.TabIndex = 19
        Me.Link_UserSave2.TabStop = True
        Me.Link_UserSave2.Text = "Save settings"
        '
        'Link_UserDelete2
        '
        Me.Link_UserDelete2.AutoSize = True
        Me.Link_UserDelete2.Location = New System.Drawing.Point(30, 732)
        Me.Link_UserDelete2.Name = "Link_UserDelete2"
        Me.Link_UserDelete2.Size = New System.Drawing.Size(110, 17)
        Me.Link_UserDelete2.TabIndex = 18
        Me.Link_UserDelete2.TabStop = True
        Me.Link_UserDelete2.Text = "Delete this user"
        '
        'Link_UserSetPassword
        '
        Me.Link_UserSetPassword.AutoSize = True
        Me.Link_UserSetPassword.Location = New System.Drawing.Point(119, 57)
        Me.Link_UserSetPassword.Name = "Link_UserSetPassword"
        Me.Link_UserSetPassword.Size = New System.Drawing.Size(100, 17)
        Me.Link_UserSetPassword.TabIndex = 4
        Me.Link_UserSetPassword.TabStop = True
        Me.Link_UserSetPassword.Text = "Set Password"
        '
        'Panel5
        '
        Me.Panel5.BackColor = System.Drawing.Color.Black
        Me.Panel5.Location = New System.Drawing.Point(10, 718)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(456, 1)
        Me.Panel5.TabIndex = 40
        '
        'Check_UserNeedRedirect
        '
        Me.Check_UserNeedRedirect.AutoSize = True
        Me.Check_UserNeedRedirect.Location = New System.Drawing.Point(125, 690)
        Me.Check_UserNeedRedirect.Name = "Check_UserNeedRedirect"
        Me.Check_UserNeedRedirect.Size = New System.Drawing.Size(206, 21)
        Me.Check_UserNeedRedirect.TabIndex = 17
        Me.Check_UserNeedRedirect.Text = "Enable Datalink Redirection"
        Me.Check_UserNeedRedirect.UseVisualStyleBackColor = True
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(6, 659)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(408, 17)
        Me.Label18.TabIndex = 38
        Me.Label18.Text = "Disabled: No datalink redirection. Reserve network bandwidth."
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(6, 602)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(424, 51)
        Me.Label17.TabIndex = 37
        Me.Label17.Text = "Enabled: Recommended while using some version of IIS FTP" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "               service or linking to some" & _
            " kind of remote FTP services." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "               The remote FTP service IP is totally hided."
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(6, 564)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(432, 34)
        Me.Label16.TabIndex = 36
        Me.Label16.Text = "Datalink Redirection: Redirect the data link of FTP service instead" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "                                   of " & _
            "direct connect to the remote server."
        '
        'Link_UserSave
        '
        Me.Link_UserSave.AutoSize = True
        Me.Link_UserSave.Location = New System.Drawing.Point(371, 0)
        Me.Link_UserSave.Name = "Link_UserSave"
        Me.Link_UserSave.Size = New System.Drawing.Size(96, 17)
        Me.Link_UserSave.TabIndex = 2
        Me.Link_UserSave.TabStop = True
        Me.Link_UserSave.Text = "Save settings"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(6, 543)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(74, 17)
        Me.Label15.TabIndex = 34
        Me.Label15.Text = "Enhanced"
        '
        'Panel4
        '
        Me.Panel4.BackColor = System.Drawing.Color.Black
        Me.Panel4.Location = New System.Drawing.Point(10, 539)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(456, 1)
        Me.Panel4.TabIndex = 33
        '
        'Numeric_UserMaxCountPerIP
        '
        Me.Numeric_UserMaxCountPerIP.Location = New System.Drawing.Point(381, 504)
        Me.Numeric_UserMaxCountPerIP.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.Numeric_UserMaxCountPerIP.Name = "Numeric_UserMaxCountPerIP"
        Me.Numeric_UserMaxCountPerIP.Size = New System.Drawing.Size(85, 25)
        Me.Numeric_UserMaxCountPerIP.TabIndex = 16
        Me.Numeric_UserMaxCountPerIP.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(221, 506)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(153, 17)
        Me.Label14.TabIndex = 31
        Me.Label14.Text = "Max user count per IP:"
        '
        'Numeric_UserMaxCount
        '
        Me.Numeric_UserMaxCount.Location = New System.Drawing.Point(125, 504)
        Me.Numeric_UserMaxCount.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.Numeric_UserMaxCount.Name = "Numeric_UserMaxCount"
        Me.Numeric_UserMaxCount.Size = New System.Drawing.Size(85, 25)
        Me.Numeric_UserMaxCount.TabIndex = 15
        Me.Numeric_UserMaxCount.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(6, 506)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(111, 17)
        Me.Label13.TabIndex = 29
        Me.Label13.Text = "Max user count:"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(6, 478)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(163, 17)
        Me.Label12.TabIndex = 28
        Me.Label12.Text = "User count (0: disabled)"
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.Black
        Me.Panel3.Location = New System.Drawing.Point(10, 474)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(456, 1)
        Me.Panel3.TabIndex = 27
        '
        'Text_UserLimitedExt
        '
        Me.Text_UserLimitedExt.Location = New System.Drawing.Point(10, 437)
        Me.Text_UserLimitedExt.MaxLength = 256
        Me.Text_UserLimitedExt.Name = "Text_UserLimitedExt"
        Me.Text_UserLimitedExt.Size = New System.Drawing.Size(456, 25)
        Me.Text_UserLimitedExt.TabIndex = 14
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(6, 395)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(311, 34)
        Me.Label11.TabIndex = 25
        Me.Label11.Text = "Limited file extensions for uploading / renaming" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(use ; to seperate, leave b" & _
            "lank to disable):"
        '
        'Check_UserReadonly
        '
        Me.Check_UserReadonly.AutoSize = True
        Me.Check_UserReadonly.Location = New System.Drawing.Point(237, 362)
        Me.Check_UserReadonly.Name = "Check_UserReadonly"
        Me.Check_UserReadonly.Size = New System.Drawing.Size(127, 21)
        Me.Check_UserReadonly.TabIndex = 13
        Me.Check_UserReadonly.Text = "Readonly Mode"
        Me.Check_UserReadonly.UseVisualStyleBackColor = True
        '
        'Check_UserEnabled
        '
        Me.Check_UserEnabled.AutoSize = True
        Me.Check_UserEnabled.Location = New System.Drawing.Point(10, 362)
        Me.Check_UserEnabled.Name = "Check_UserEnabled"
        Me.Check_UserEnabled.Size = New System.Drawing.Size(132, 21)
        Me.Check_UserEnabled.TabIndex = 12
        Me.Check_UserEnabled.Text = "Enable this user"
        Me.Check_UserEnabled.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 340)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(70, 17)
        Me.Label10.TabIndex = 22
        Me.Label10.Text = "Limitation"
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.Black
        Me.Panel2.Location = New System.Drawing.Point(10, 336)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(456, 1)
        Me.Panel2.TabIndex = 21
        '
        'Text_UserRemotePassword
        '
        Me.Text_UserRemotePassword.Location = New System.Drawing.Point(237, 227)
        Me.Text_UserRemotePassword.MaxLength = 256
        Me.Text_UserRemotePassword.Name = "Text_UserRemotePassword"
        Me.Text_UserRemotePassword.Size = New System.Drawing.Size(233, 25)
        Me.Text_UserRemotePassword.TabIndex = 9
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(57, 230)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(174, 17)
        Me.Label9.TabIndex = 17
        Me.Label9.Text = "Password of the account:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Text_UserRemoteAccount
        '
        Me.Text_UserRemoteAccount.Location = New System.Drawing.Point(237, 194)
        Me.Text_UserRemoteAccount.MaxLength = 256
        Me.Text_UserRemoteAccount.Name = "Text_UserRemoteAccount"
        Me.Text_UserRemoteAccount.Size = New System.Drawing.Size(233, 25)
        Me.Text_UserRemoteAccount.TabIndex = 8
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(26, 197)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(205, 17)
        Me.Label8.TabIndex = 15
        Me.Label8.Text = "Account of target FTP service:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Text_UserRemotePath
        '
        Me.Text_UserRemotePath.Location = New System.Drawing.Point(237, 260)
        Me.Text_UserRemotePath.MaxLength = 256
        Me.Text_UserRemotePath.Name = "Text_UserRemotePath"
        Me.Text_UserRemotePath.Size = New System.Drawing.Size(233, 25)
        Me.Text_UserRemotePath.TabIndex = 10
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(146, 263)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(85, 17)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "Home Path:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Numeric_UserRemotePort
        '
        Me.Numeric_UserRemotePort.Location = New System.Drawing.Point(237, 161)
        Me.Numeric_UserRemotePort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.Numeric_UserRemotePort.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.Numeric_UserRemotePort.Name = "Numeric_UserRemotePort"
        Me.Numeric_UserRemotePort.Size = New System.Drawing.Size(85, 25)
        Me.Numeric_UserRemotePort.TabIndex = 7
        Me.Numeric_UserRemotePort.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.Numeric_UserRemotePort.Value = New Decimal(New Integer() {21, 0, 0, 0})
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(192, 163)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(39, 17)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Port:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Text_UserRemoteIP
        '
        Me.Text_UserRemoteIP.Location = New System.Drawing.Point(237, 126)
        Me.Text_UserRemoteIP.MaxLength = 256
        Me.Text_UserRemoteIP.Name = "Text_UserRemoteIP"
        Me.Text_UserRemoteIP.Size = New System.Drawing.Size(233, 25)
        Me.Text_UserRemoteIP.TabIndex = 6
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(39, 129)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(192, 17)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "IP address or domain name:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 96)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(248, 17)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Remote Server (Target FTP Service)"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Black
        Me.Panel1.Location = New System.Drawing.Point(10, 92)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(456, 1)
        Me.Panel1.TabIndex = 7
        '
        'Link_UserDelete
        '
        Me.Link_UserDelete.AutoSize = True
        Me.Link_UserDelete.Location = New System.Drawing.Point(253, 0)
        Me.Link_UserDelete.Name = "Link_UserDelete"
        Me.Link_UserDelete.Size = New System.Drawing.Size(110, 17)
        Me.Link_UserDelete.TabIndex = 1
        Me.Link_UserDelete.TabStop = True
        Me.Link_UserDelete.Text = "Delete this user"
        '
        'Check_UserAnonymous
        '
        Me.Check_UserAnonymous.AutoSize = True
        Me.Check_UserAnonymous.Location = New System.Drawing.Point(318, 56)
        Me.Check_UserAnonymous.Name = "Check_UserAnonymous"
        Me.Check_UserAnonymous.Size = New System.Drawing.Size(139, 21)
        Me.Check_UserAnonymous.TabIndex = 5
        Me.Check_UserAnonymous.Text = "Anonymous User"
        Me.Check_UserAnonymous.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 56)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(78, 17)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Password:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(86, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "User Name:"
        '
        'Group_Block
        '
        Me.Group_Block.Controls.Add(Me.Link_BlockSaveSettings)
        Me.Group_Block.Controls.Add(Me.Link_BlockGetSettings)
        Me.Group_Block.Controls.Add(Me.Numeric_TryLink_BlockTime)
        Me.Group_Block.Controls.Add(Me.Label36)
        Me.Group_Block.Controls.Add(Me.Numeric_TryLink_MinTime)
        Me.Group_Block.Controls.Add(Me.Numeric_TryLink_MaxTries)
        Me.Group_Block.Controls.Add(Me.Label35)
        Me.Group_Block.Controls.Add(Me.Label32)
        Me.Group_Block.Controls.Add(Me.Numeric_TryPassword_BlockTime)
        Me.Group_Block.Controls.Add(Me.Numeric_TryPassword_MinTime)
        Me.Group_Block.Controls.Add(Me.Numeric_TryPassword_MaxTries)
        Me.Group_Block.Controls.Add(Me.Label31)
        Me.Group_Block.Controls.Add(Me.Panel10)
        Me.Group_Block.Controls.Add(Me.Link_BlockTRemove)
        Me.Group_Block.Controls.Add(Me.Link_BlockTRefresh)
        Me.Group_Block.Controls.Add(Me.List_BlockT)
        Me.Group_Block.Controls.Add(Me.Label20)
        Me.Group_Block.Controls.Add(Me.Panel6)
        Me.Group_Block.Controls.Add(Me.Link_BlockPRemove)
        Me.Group_Block.Controls.Add(Me.Link_BlockPAdd)
        Me.Group_Block.Controls.Add(Me.Link_BlockPRefresh)
        Me.Group_Block.Controls.Add(Me.List_BlockP)
        Me.Group_Block.Controls.Add(Me.Label19)
        Me.Group_Block.Controls.Add(Me.Label33)
        Me.Group_Block.Controls.Add(Me.Label34)
        Me.Group_Block.Location = New System.Drawing.Point(3, 1132)
        Me.Group_Block.Name = "Group_Block"
        Me.Group_Block.Size = New System.Drawing.Size(476, 668)
        Me.Group_Block.TabIndex = 3
        Me.Group_Block.TabStop = False
        Me.Group_Block.Text = "Block"
        '
        'Link_BlockSaveSettings
        '
        Me.Link_BlockSaveSettings.AutoSize = True
        Me.Link_BlockSaveSettings.Location = New System.Drawing.Point(347, 636)
        Me.Link_BlockSaveSettings.Name = "Link_BlockSaveSettings"
        Me.Link_BlockSaveSettings.Size = New System.Drawing.Size(96, 17)
        Me.Link_BlockSaveSettings.TabIndex = 68
        Me.Link_BlockSaveSettings.TabStop = True
        Me.Link_BlockSaveSettings.Text = "Save settings"
        '
        'Link_BlockGetSettings
        '
        Me.Link_BlockGetSettings.AutoSize = True
        Me.Link_BlockGetSettings.Location = New System.Drawing.Point(35, 636)
        Me.Link_BlockGetSettings.Name = "Link_BlockGetSettings"
        Me.Link_BlockGetSettings.Size = New System.Drawing.Size(136, 17)
        Me.Link_BlockGetSettings.TabIndex = 67
        Me.Link_BlockGetSettings.TabStop = True
        Me.Link_BlockGetSettings.Text = "Get current settings"
        '
        'Numeric_TryLink_BlockTime
        '
        Me.Numeric_TryLink_BlockTime.Location = New System.Drawing.Point(70, 600)
        Me.Numeric_TryLink_BlockTime.Maximum = New Decimal(New Integer() {3600, 0, 0, 0})
        Me.Numeric_TryLink_BlockTime.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.Numeric_TryLink_BlockTime.Name = "Numeric_TryLink_BlockTime"
        Me.Numeric_TryLink_BlockTime.Size = New System.Drawing.Size(62, 25)
        Me.Numeric_TryLink_BlockTime.TabIndex = 66
        Me.Numeric_TryLink_BlockTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.Numeric_TryLink_BlockTime.Value = New Decimal(New Integer() {120, 0, 0, 0})
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Location = New System.Drawing.Point(10, 603)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(190, 17)
        Me.Label36.TabIndex = 65
        Me.Label36.Text = "blocked                  seconds."
        '
        'Numeric_TryLink_MinTime
        '
        Me.Numeric_TryLink_MinTime.Location = New System.Drawing.Point(88, 571)
        Me.Numeric_TryLink_MinTime.Maximum = New Decimal(New Integer() {3600, 0, 0, 0})
        Me.Numeric_TryLink_MinTime.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.Numeric_TryLink_MinTime.Name = "Numeric_TryLink_MinTime"
        Me.Numeric_TryLink_MinTime.Size = New System.Drawing.Size(62, 25)
        Me.Numeric_TryLink_MinTime.TabIndex = 64
        Me.Numeric_TryLink_MinTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.Numeric_TryLink_MinTime.Value = New Decimal(New Integer() {120, 0, 0, 0})
        '
        'Numeric_TryLink_MaxTries
        '
        Me.Numeric_TryLink_MaxTries.Location = New System.Drawing.Point(291, 545)
        Me.Numeric_TryLink_MaxTries.Name = "Numeric_TryLink_MaxTries"
        Me.Numeric_TryLink_MaxTries.Size = New System.Drawing.Size(62, 25)
        Me.Numeric_TryLink_MaxTries.TabIndex = 63
        Me.Numeric_TryLink_MaxTries.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.Numeric_TryLink_MaxTries.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Location = New System.Drawing.Point(10, 574)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(412, 17)
        Me.Label35.TabIndex = 62
        Me.Label35.Text = "disable) in                  seconds while max count reached will be"
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(10, 547)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(420, 17)
        Me.Label32.TabIndex = 61
        Me.Label32.Text = "Clients from one IP, try to create new links                  time(s) (0:"
        '
        'Numeric_TryPassword_BlockTime
        '
        Me.Numeric_TryPassword_BlockTime.Location = New System.Drawing.Point(314, 503)
        Me.Numeric_TryPassword_BlockTime.Maximum = New Decimal(New Integer() {3600, 0, 0, 0})
        Me.Numeric_TryPassword_BlockTime.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.Numeric_TryPassword_BlockTime.Name = "Numeric_TryPassword_BlockTime"
        Me.Numeric_TryPassword_BlockTime.Size = New System.Drawing.Size(62, 25)
        Me.Numeric_TryPassword_BlockTime.TabIndex = 60
        Me.Numeric_TryPassword_BlockTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.Numeric_TryPassword_BlockTime.Value = New Decimal(New Integer() {120, 0, 0, 0})
        '
        'Numeric_TryPassword_MinTime
        '
        Me.Numeric_TryPassword_MinTime.Location = New System.Drawing.Point(88, 503)
        Me.Numeric_TryPassword_MinTime.Maximum = New Decimal(New Integer() {3600, 0, 0, 0})
        Me.Numeric_TryPassword_MinTime.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.Numeric_TryPassword_MinTime.Name = "Numeric_TryPassword_MinTime"
        Me.Numeric_TryPassword_MinTime.Size = New System.Drawing.Size(62, 25)
        Me.Numeric_TryPassword_MinTime.TabIndex = 58
        Me.Numeric_TryPassword_MinTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.Numeric_TryPassword_MinTime.Value = New Decimal(New Integer() {120, 0, 0, 0})
        '
        'Numeric_TryPassword_MaxTries
        '
        Me.Numeric_TryPassword_MaxTries.Location = New System.Drawing.Point(302, 476)
        Me.Numeric_TryPassword_MaxTries.Name = "Numeric_TryPassword_MaxTries"
        Me.Numeric_TryPassword_MaxTries.Size = New System.Drawing.Size(62, 25)
        Me.Numeric_TryPassword_MaxTries.TabIndex = 56
        Me.Numeric_TryPassword_MaxTries.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.Numeric_TryPassword_MaxTries.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(6, 444)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(91, 17)
        Me.Label31.TabIndex = 54
        Me.Label31.Text = "Block setting"
        '
        'Panel10
        '
        Me.Panel10.BackColor = System.Drawing.Color.Black
        Me.Panel10.Location = New System.Drawing.Point(10, 440)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New System.Drawing.Size(456, 1)
        Me.Panel10.TabIndex = 53
        '
        'Link_BlockTRemove
        '
        Me.Link_BlockTRemove.AutoSize = True
        Me.Link_BlockTRemove.Location = New System.Drawing.Point(406, 290)
        Me.Link_BlockTRemove.Name = "Link_BlockTRemove"
        Me.Link_BlockTRemove.Size = New System.Drawing.Size(63, 17)
        Me.Link_BlockTRemove.TabIndex = 52
        Me.Link_BlockTRemove.TabStop = True
        Me.Link_BlockTRemove.Text = "Remove"
        '
        'Link_BlockTRefresh
        '
        Me.Link_BlockTRefresh.AutoSize = True
        Me.Link_BlockTRefresh.Location = New System.Drawing.Point(406, 258)
        Me.Link_BlockTRefresh.Name = "Link_BlockTRefresh"
        Me.Link_BlockTRefresh.Size = New System.Drawing.Size(60, 17)
        Me.Link_BlockTRefresh.TabIndex = 51
        Me.Link_BlockTRefresh.TabStop = True
        Me.Link_BlockTRefresh.Text = "Refresh"
        '
        'List_BlockT
        '
        Me.List_BlockT.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.List_BlockT.FullRowSelect = True
        Me.List_BlockT.GridLines = True
        Me.List_BlockT.Location = New System.Drawing.Point(6, 258)
        Me.List_BlockT.MultiSelect = False
        Me.List_BlockT.Name = "List_BlockT"
        Me.List_BlockT.Size = New System.Drawing.Size(394, 173)
        Me.List_BlockT.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.List_BlockT.TabIndex = 50
        Me.List_BlockT.UseCompatibleStateImageBehavior = False
        Me.List_BlockT.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "IP"
        Me.ColumnHeader1.Width = 150
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Expire Time"
        Me.ColumnHeader2.Width = 220
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(6, 236)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(113, 17)
        Me.Label20.TabIndex = 49
        Me.Label20.Text = "Temp Block List"
        '
        'Panel6
        '
        Me.Panel6.BackColor = System.Drawing.Color.Black
        Me.Panel6.Location = New System.Drawing.Point(10, 232)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(456, 1)
        Me.Panel6.TabIndex = 48
        '
        'Link_BlockPRemove
        '
        Me.Link_BlockPRemove.AutoSize = True
        Me.Link_BlockPRemove.Location = New System.Drawing.Point(406, 107)
        Me.Link_BlockPRemove.Name = "Link_BlockPRemove"
        Me.Link_BlockPRemove.Size = New System.Drawing.Size(63, 17)
        Me.Link_BlockPRemove.TabIndex = 47
        Me.Link_BlockPRemove.TabStop = True
        Me.Link_BlockPRemove.Text = "Remove"
        '
        'Link_BlockPAdd
        '
        Me.Link_BlockPAdd.AutoSize = True
        Me.Link_BlockPAdd.Location = New System.Drawing.Point(406, 76)
        Me.Link_BlockPAdd.Name = "Link_BlockPAdd"
        Me.Link_BlockPAdd.Size = New System.Drawing.Size(33, 17)
        Me.Link_BlockPAdd.TabIndex = 46
        Me.Link_BlockPAdd.TabStop = True
        Me.Link_BlockPAdd.Text = "Add"
        '
        'Link_BlockPRefresh
        '
        Me.Link_BlockPRefresh.AutoSize = True
        Me.Link_BlockPRefresh.Location = New System.Drawing.Point(406, 45)
        Me.Link_BlockPRefresh.Name = "Link_BlockPRefresh"
        Me.Link_BlockPRefresh.Size = New System.Drawing.Size(60, 17)
        Me.Link_BlockPRefresh.TabIndex = 45
        Me.Link_BlockPRefresh.TabStop = True
        Me.Link_BlockPRefresh.Text = "Refresh"
        '
        'List_BlockP
        '
        Me.List_BlockP.FormattingEnabled = True
        Me.List_BlockP.ItemHeight = 17
        Me.List_BlockP.Location = New System.Drawing.Point(6, 45)
        Me.List_BlockP.Name = "List_BlockP"
        Me.List_BlockP.Size = New System.Drawing.Size(394, 157)
        Me.List_BlockP.TabIndex = 1
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(6, 23)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(159, 17)
        Me.Label19.TabIndex = 0
        Me.Label19.Text = "Permanence Block List"
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Location = New System.Drawing.Point(10, 478)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(433, 17)
        Me.Label33.TabIndex = 57
        Me.Label33.Text = "Clients from one IP, try password more than                  time(s) (0:"
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Location = New System.Drawing.Point(11, 506)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(432, 17)
        Me.Label34.TabIndex = 59
        Me.Label34.Text = "disable) in                  seconds will be blocked                  seconds."
        '
        'Group_Online
        '
        Me.Group_Online.Controls.Add(Me.Link_OnlineBlock)
        Me.Group_Online.Controls.Add(Me.Link_OnlineKill)
        Me.Group_Online.Controls.Add(Me.Link_OnlineRefresh)
        Me.Group_Online.Controls.Add(Me.List_Online)
        Me.Group_Online.Location = New System.Drawing.Point(3, 1806)
        Me.Group_Online.Name = "Group_Online"
        Me.Group_Online.Size = New System.Drawing.Size(476, 344)
        Me.Group_Online.TabIndex = 6
        Me.Group_Online.TabStop = False
        Me.Group_Online.Text = "Online"
        '
        'Link_OnlineBlock
        '
        Me.Link_OnlineBlock.AutoSize = True
        Me.Link_OnlineBlock.Location = New System.Drawing.Point(406, 92)
        Me.Link_OnlineBlock.Name = "Link_OnlineBlock"
        Me.Link_OnlineBlock.Size = New System.Drawing.Size(44, 17)
        Me.Link_OnlineBlock.TabIndex = 55
        Me.Link_OnlineBlock.TabStop = True
        Me.Link_OnlineBlock.Text = "Block"
        '
        'Link_OnlineKill
        '
        Me.Link_OnlineKill.AutoSize = True
        Me.Link_OnlineKill.Location = New System.Drawing.Point(406, 58)
        Me.Link_OnlineKill.Name = "Link_OnlineKill"
        Me.Link_OnlineKill.Size = New System.Drawing.Size(27, 17)
        Me.Link_OnlineKill.TabIndex = 54
        Me.Link_OnlineKill.TabStop = True
        Me.Link_OnlineKill.Text = "Kill"
        '
        'Link_OnlineRefresh
        '
        Me.Link_OnlineRefresh.AutoSize = True
        Me.Link_OnlineRefresh.Location = New System.Drawing.Point(406, 26)
        Me.Link_OnlineRefresh.Name = "Link_OnlineRefresh"
        Me.Link_OnlineRefresh.Size = New System.Drawing.Size(60, 17)
        Me.Link_OnlineRefresh.TabIndex = 53
        Me.Link_OnlineRefresh.TabStop = True
        Me.Link_OnlineRefresh.Text = "Refresh"
        '
        'List_Online
        '
        Me.List_Online.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader3, Me.ColumnHeader4})
        Me.List_Online.FullRowSelect = True
        Me.List_Online.GridLines = True
        Me.List_Online.Location = New System.Drawing.Point(6, 26)
        Me.List_Online.MultiSelect = False
        Me.List_Online.Name = "List_Online"
        Me.List_Online.Size = New System.Drawing.Size(394, 312)
        Me.List_Online.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.List_Online.TabIndex = 51
        Me.List_Online.UseCompatibleStateImageBehavior = False
        Me.List_Online.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "IP"
        Me.ColumnHeader3.Width = 150
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "User name"
        Me.ColumnHeader4.Width = 220
        '
        'Group_Setting
        '
        Me.Group_Setting.Controls.Add(Me.Link_ImportSettings)
        Me.Group_Setting.Controls.Add(Me.Link_ExportSettings)
        Me.Group_Setting.Controls.Add(Me.Panel11)
        Me.Group_Setting.Controls.Add(Me.ComboBox_SQLServiceMode)
        Me.Group_Setting.Controls.Add(Me.Text_SettingLicense)
        Me.Group_Setting.Controls.Add(Me.Link_SettingRegister)
        Me.Group_Setting.Controls.Add(Me.Label30)
        Me.Group_Setting.Controls.Add(Me.Label29)
        Me.Group_Setting.Controls.Add(Me.Panel9)
        Me.Group_Setting.Controls.Add(Me.Link_SettingSaveSetting)
        Me.Group_Setting.Controls.Add(Me.Link_SettingGetSetting)
        Me.Group_Setting.Controls.Add(Me.Text_SettingWelcomeText)
        Me.Group_Setting.Controls.Add(Me.Label28)
        Me.Group_Setting.Controls.Add(Me.Numeric_SettingServicePort)
        Me.Group_Setting.Controls.Add(Me.Label27)
        Me.Group_Setting.Controls.Add(Me.Label26)
        Me.Group_Setting.Controls.Add(Me.Text_SettingServiceIP)
        Me.Group_Setting.Controls.Add(Me.Label25)
        Me.Group_Setting.Controls.Add(Me.Text_SettingDBCnnStr)
        Me.Group_Setting.Controls.Add(Me.Label24)
        Me.Group_Setting.Controls.Add(Me.Label23)
        Me.Group_Setting.Controls.Add(Me.Panel8)
        Me.Group_Setting.Controls.Add(Me.Link_SettingRefreshStatus)
        Me.Group_Setting.Controls.Add(Me.Link_SettingStopService)
        Me.Group_Setting.Controls.Add(Me.Link_SettingStartService)
        Me.Group_Setting.Controls.Add(Me.Label_ServiceStatus)
        Me.Group_Setting.Controls.Add(Me.Label22)
        Me.Group_Setting.Controls.Add(Me.Panel7)
        Me.Group_Setting.Controls.Add(Me.Label21)
        Me.Group_Setting.Location = New System.Drawing.Point(3, 2156)
        Me.Group_Setting.Name = "Group_Setting"
        Me.Group_Setting.Size = New System.Drawing.Size(476, 561)
        Me.Group_Setting.TabIndex = 5
        Me.Group_Setting.TabStop = False
        Me.Group_Setting.Text = "Setting"
        '
        'ComboBox_SQLServiceMode
        '
        Me.ComboBox_SQLServiceMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_SQLServiceMode.FormattingEnabled = True
        Me.ComboBox_SQLServiceMode.Items.AddRange(New Object() {"XML File", "SQL Server"})
        Me.ComboBox_SQLServiceMode.Location = New System.Drawing.Point(257, 136)
        Me.ComboBox_SQLServiceMode.Name = "ComboBox_SQLServiceMode"
        Me.ComboBox_SQLServiceMode.Size = New System.Drawing.Size(206, 25)
        Me.ComboBox_SQLServiceMode.TabIndex = 0
        '
        'Text_SettingLicense
        '
        Me.Text_SettingLicense.Location = New System.Drawing.Point(10, 469)
        Me.Text_SettingLicense.Name = "Text_SettingLicense"
        Me.Text_SettingLicense.Size = New System.Drawing.Size(455, 25)
        Me.Text_SettingLicense.TabIndex = 7
        '
        'Link_SettingRegister
        '
        Me.Link_SettingRegister.AutoSize = True
        Me.Link_SettingRegister.Location = New System.Drawing.Point(402, 447)
        Me.Link_SettingRegister.Name = "Link_SettingRegister"
        Me.Link_SettingRegister.Size = New System.Drawing.Size(63, 17)
        Me.Link_SettingRegister.TabIndex = 8
        Me.Link_SettingRegister.TabStop = True
        Me.Link_SettingRegister.Text = "Register"
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(6, 447)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(333, 17)
        Me.Label30.TabIndex = 63
        Me.Label30.Text = "Copy your license text here and click Register link."
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(5, 417)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(86, 17)
        Me.Label29.TabIndex = 61
        Me.Label29.Text = "Registration"
        '
        'Panel9
        '
        Me.Panel9.BackColor = System.Drawing.Color.Black
        Me.Panel9.Location = New System.Drawing.Point(9, 413)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(456, 1)
        Me.Panel9.TabIndex = 60
        '
        'Link_SettingSaveSetting
        '
        Me.Link_SettingSaveSetting.AutoSize = True
        Me.Link_SettingSaveSetting.Location = New System.Drawing.Point(347, 378)
        Me.Link_SettingSaveSetting.Name = "Link_SettingSaveSetting"
        Me.Link_SettingSaveSetting.Size = New System.Drawing.Size(96, 17)
        Me.Link_SettingSaveSetting.TabIndex = 6
        Me.Link_SettingSaveSetting.TabStop = True
        Me.Link_SettingSaveSetting.Text = "Save settings"
        '
        'Link_SettingGetSetting
        '
        Me.Link_SettingGetSetting.AutoSize = True
        Me.Link_SettingGetSetting.Location = New System.Drawing.Point(35, 378)
        Me.Link_SettingGetSetting.Name = "Link_SettingGetSetting"
        Me.Link_SettingGetSetting.Size = New System.Drawing.Size(136, 17)
        Me.Link_SettingGetSetting.TabIndex = 5
        Me.Link_SettingGetSetting.TabStop = True
        Me.Link_SettingGetSetting.Text = "Get current settings"
        '
        'Text_SettingWelcomeText
        '
        Me.Text_SettingWelcomeText.Location = New System.Drawing.Point(10, 337)
        Me.Text_SettingWelcomeText.MaxLength = 256
        Me.Text_SettingWelcomeText.Name = "Text_SettingWelcomeText"
        Me.Text_SettingWelcomeText.Size = New System.Drawing.Size(455, 25)
        Me.Text_SettingWelcomeText.TabIndex = 4
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(6, 315)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(107, 17)
        Me.Label28.TabIndex = 56
        Me.Label28.Text = "Welcome Text:"
        '
        'Numeric_SettingServicePort
        '
        Me.Numeric_SettingServicePort.Location = New System.Drawing.Point(225, 283)
        Me.Numeric_SettingServicePort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.Numeric_SettingServicePort.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.Numeric_SettingServicePort.Name = "Numeric_SettingServicePort"
        Me.Numeric_SettingServicePort.Size = New System.Drawing.Size(85, 25)
        Me.Numeric_SettingServicePort.TabIndex = 3
        Me.Numeric_SettingServicePort.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.Numeric_SettingServicePort.Value = New Decimal(New Integer() {21, 0, 0, 0})
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(130, 285)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(92, 17)
        Me.Label27.TabIndex = 54
        Me.Label27.Text = "Service Port:"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(12, 224)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(423, 51)
        Me.Label26.TabIndex = 53
        Me.Label26.Text = "FTP clients need to connect to this IP. Use your IP can be visted" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "by your FTP clients, not to use 1" & _
            "27.0.0.1. Domain name (static /" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "dynamic) is supported. Leave black for auto detection."
        '
        'Text_SettingServiceIP
        '
        Me.Text_SettingServiceIP.Location = New System.Drawing.Point(225, 195)
        Me.Text_SettingServiceIP.MaxLength = 256
        Me.Text_SettingServiceIP.Name = "Text_SettingServiceIP"
        Me.Text_SettingServiceIP.Size = New System.Drawing.Size(240, 25)
        Me.Text_SettingServiceIP.TabIndex = 2
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(6, 199)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(212, 17)
        Me.Label25.TabIndex = 51
        Me.Label25.Text = "Service IP for Data Redirection:"
        '
        'Text_SettingDBCnnStr
        '
        Me.Text_SettingDBCnnStr.Location = New System.Drawing.Point(10, 166)
        Me.Text_SettingDBCnnStr.MaxLength = 256
        Me.Text_SettingDBCnnStr.Name = "Text_SettingDBCnnStr"
        Me.Text_SettingDBCnnStr.Size = New System.Drawing.Size(455, 25)
        Me.Text_SettingDBCnnStr.TabIndex = 1
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(6, 144)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(195, 17)
        Me.Label24.TabIndex = 49
        Me.Label24.Text = "Database Connection String:"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(6, 116)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(106, 17)
        Me.Label23.TabIndex = 48
        Me.Label23.Text = "Service Setting"
        '
        'Panel8
        '
        Me.Panel8.BackColor = System.Drawing.Color.Black
        Me.Panel8.Location = New System.Drawing.Point(10, 112)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(456, 1)
        Me.Panel8.TabIndex = 47
        '
        'Link_SettingRefreshStatus
        '
        Me.Link_SettingRefreshStatus.AutoSize = True
        Me.Link_SettingRefreshStatus.Location = New System.Drawing.Point(341, 82)
        Me.Link_SettingRefreshStatus.Name = "Link_SettingRefreshStatus"
        Me.Link_SettingRefreshStatus.Size = New System.Drawing.Size(106, 17)
        Me.Link_SettingRefreshStatus.TabIndex = 46
        Me.Link_SettingRefreshStatus.TabStop = True
        Me.Link_SettingRefreshStatus.Text = "Refresh Status"
        '
        'Link_SettingStopService
        '
        Me.Link_SettingStopService.AutoSize = True
        Me.Link_SettingStopService.Location = New System.Drawing.Point(185, 82)
        Me.Link_SettingStopService.Name = "Link_SettingStopService"
        Me.Link_SettingStopService.Size = New System.Drawing.Size(91, 17)
        Me.Link_SettingStopService.TabIndex = 45
        Me.Link_SettingStopService.TabStop = True
        Me.Link_SettingStopService.Text = "Stop Service"
        '
        'Link_SettingStartService
        '
        Me.Link_SettingStartService.AutoSize = True
        Me.Link_SettingStartService.Location = New System.Drawing.Point(29, 82)
        Me.Link_SettingStartService.Name = "Link_SettingStartService"
        Me.Link_SettingStartService.Size = New System.Drawing.Size(92, 17)
        Me.Link_SettingStartService.TabIndex = 44
        Me.Link_SettingStartService.TabStop = True
        Me.Link_SettingStartService.Text = "Start Service"
        '
        'Label_ServiceStatus
        '
        Me.Label_ServiceStatus.AutoSize = True
        Me.Label_ServiceStatus.Location = New System.Drawing.Point(121, 54)
        Me.Label_ServiceStatus.Name = "Label_ServiceStatus"
        Me.Label_ServiceStatus.Size = New System.Drawing.Size(79, 17)
        Me.Label_ServiceStatus.TabIndex = 11
        Me.Label_ServiceStatus.Text = "Not Known"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(5, 54)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(107, 17)
        Me.Label22.TabIndex = 10
        Me.Label22.Text = "Service Status:"
        '
        'Panel7
        '
        Me.Panel7.BackColor = System.Drawing.Color.Black
        Me.Panel7.Location = New System.Drawing.Point(9, 50)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(456, 1)
        Me.Panel7.TabIndex = 9
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(6, 24)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(193, 17)
        Me.Label21.TabIndex = 0
        Me.Label21.Text = "Modify system settings here."
        '
        'Group_Contact
        '
        Me.Group_Contact.Controls.Add(Me.Link_URLbiz)
        Me.Group_Contact.Location = New System.Drawing.Point(3, 2723)
        Me.Group_Contact.Name = "Group_Contact"
        Me.Group_Contact.Size = New System.Drawing.Size(476, 86)
        Me.Group_Contact.TabIndex = 7
        Me.Group_Contact.TabStop = False
        Me.Group_Contact.Text = "Contact"
        '
        'Link_URLbiz
        '
        Me.Link_URLbiz.AutoSize = True
        Me.Link_URLbiz.Location = New System.Drawing.Point(145, 37)
        Me.Link_URLbiz.Name = "Link_URLbiz"
        Me.Link_URLbiz.Size = New System.Drawing.Size(180, 17)
        Me.Link_URLbiz.TabIndex = 3
        Me.Link_URLbiz.TabStop = True
        Me.Link_URLbiz.Text = "http://www.vendor.example/"
        '
        'Link_Contact
        '
        Me.Link_Contact.AutoSize = True
        Me.Link_Contact.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Link_Contact.Location = New System.Drawing.Point(13, 226)
        Me.Link_Contact.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Link_Contact.Name = "Link_Contact"
        Me.Link_Contact.Size = New System.Drawing.Size(59, 17)
        Me.Link_Contact.TabIndex = 7
        Me.Link_Contact.TabStop = True
        Me.Link_Contact.Text = "Contact"
        '
        'Timer_KeepAlive
        '
        Me.Timer_KeepAlive.Interval = 60000
        '
        'Panel11
        '
        Me.Panel11.BackColor = System.Drawing.Color.Black
        Me.Panel11.Location = New System.Drawing.Point(9, 511)
        Me.Panel11.Name = "Panel11"
        Me.Panel11.Size = New System.Drawing.Size(456, 1)
        Me.Panel11.TabIndex = 66
        '
        'Link_ImportSettings
        '
        Me.Link_ImportSettings.AutoSize = True
        Me.Link_ImportSettings.Location = New System.Drawing.Point(341, 531)
        Me.Link_ImportSettings.Name = "Link_ImportSettings"
        Me.Link_ImportSettings.Size = New System.Drawing.Size(106, 17)
        Me.Link_ImportSettings.TabIndex = 10
        Me.Link_ImportSettings.TabStop = True
        Me.Link_ImportSettings.Text = "Import Settings"
        '
        'Link_ExportSettings
        '
        Me.Link_ExportSettings.AutoSize = True
        Me.Link_ExportSettings.Location = New System.Drawing.Point(29, 531)
        Me.Link_ExportSettings.Name = "Link_ExportSettings"
        Me.Link_ExportSettings.Size = New System.Drawing.Size(107, 17)
        Me.Link_ExportSettings.TabIndex = 9
        Me.Link_ExportSettings.TabStop = True
        Me.Link_ExportSettings.Text = "Export Settings"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = Global.FTPShadowManager.My.Resources.Resources.LOGO
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(468, 60)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'MainForm
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(611, 525)
        Me.Controls.Add(Me.Link_Contact)
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.Controls.Add(Me.Link_NavSetting)
        Me.Controls.Add(Me.Link_NavOnline)
        Me.Controls.Add(Me.Link_NavBlock)
        Me.Controls.Add(Me.Link_NavUser)
        Me.Controls.Add(Me.Link_NavWelcome)
        Me.Controls.Add(Me.PictureBox1)
        Me.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(617, 556)
        Me.Name = "MainForm"
        Me.Text = "FTP Shadow Manager"
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        Me.Group_User.ResumeLayout(False)
        Me.Group_User.PerformLayout()
        Me.Group_UserInfo.ResumeLayout(False)
        Me.Group_UserInfo.PerformLayout()
        CType(Me.Numeric_UserMaxCountPerIP, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Numeric_UserMaxCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Numeric_UserRemotePort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_Block.ResumeLayout(False)
        Me.Group_Block.PerformLayout()
        CType(Me.Numeric_TryLink_BlockTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Numeric_TryLink_MinTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Numeric_TryLink_MaxTries, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Numeric_TryPassword_BlockTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Numeric_TryPassword_MinTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Numeric_TryPassword_MaxTries, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_Online.ResumeLayout(False)
        Me.Group_Online.PerformLayout()
        Me.Group_Setting.ResumeLayout(False)
        Me.Group_Setting.PerformLayout()
        CType(Me.Numeric_SettingServicePort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_Contact.ResumeLayout(False)
        Me.Group_Contact.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
