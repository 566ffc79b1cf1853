<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SearchSettingsDialog
    Inherits System.Windows.Forms.Form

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SearchSettingsDialog))
        Me.OKBtn = New System.Windows.Forms.Button
        Me.CancelBtn = New System.Windows.Forms.Button
        Me.OnlyFindChk = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.DaysBox = New System.Windows.Forms.TextBox
        Me.ConnectAsLbl = New System.Windows.Forms.Label
        Me.EditCredentialsBtn = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.DCsHelpBtn = New System.Windows.Forms.Button
        Me.SelectDCsBtn = New System.Windows.Forms.Button
        Me.ContainerBox = New System.Windows.Forms.TextBox
        Me.ContainerChk = New System.Windows.Forms.CheckBox
        Me.DomainHelpBtn = New System.Windows.Forms.Button
        Me.DomainBrowseBtn = New System.Windows.Forms.Button
        Me.DomainBox = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.LocationHelpBtn = New System.Windows.Forms.Button
        Me.DCsLbl = New System.Windows.Forms.Label
        Me.ContainerBrowseBtn = New System.Windows.Forms.Button
        Me.SubChk = New System.Windows.Forms.CheckBox
        Me.DaysLbl = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.PingChk = New System.Windows.Forms.CheckBox
        Me.ComputerIcon = New System.Windows.Forms.PictureBox
        Me.UserIcon = New System.Windows.Forms.PictureBox
        Me.ExclusionLbl = New System.Windows.Forms.Label
        Me.ExcludeBtn = New System.Windows.Forms.Button
        Me.NoLogonForDaysHelpBtn = New System.Windows.Forms.Button
        Me.NeverLoggedOnHelpBtn = New System.Windows.Forms.Button
        Me.NeverLoggedOnChk = New System.Windows.Forms.CheckBox
        Me.CreationLbl = New System.Windows.Forms.Label
        Me.UserRadio = New System.Windows.Forms.RadioButton
        Me.ComputerRadio = New System.Windows.Forms.RadioButton
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.NoDisabledRadio = New System.Windows.Forms.RadioButton
        Me.DisabledOnlyRadio = New System.Windows.Forms.RadioButton
        Me.IncludeDisabledRadio = New System.Windows.Forms.RadioButton
        Me.Label4 = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.GroupBox6 = New System.Windows.Forms.GroupBox
        Me.Label9 = New System.Windows.Forms.Label
        CType(Me.ComputerIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UserIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'OKBtn
        '
        Me.OKBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OKBtn.Location = New System.Drawing.Point(523, 633)
        Me.OKBtn.Name = "OKBtn"
        Me.OKBtn.Size = New System.Drawing.Size(75, 23)
        Me.OKBtn.TabIndex = 20
        Me.OKBtn.Text = "OK"
        Me.OKBtn.UseVisualStyleBackColor = True
        '
        'CancelBtn
        '
        Me.CancelBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelBtn.Location = New System.Drawing.Point(604, 633)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(75, 23)
        Me.CancelBtn.TabIndex = 21
        Me.CancelBtn.Text = "Cancel"
        Me.CancelBtn.UseVisualStyleBackColor = True
        '
        'OnlyFindChk
        '
        Me.OnlyFindChk.AutoSize = True
        Me.OnlyFindChk.Location = New System.Drawing.Point(28, 486)
        Me.OnlyFindChk.Name = "OnlyFindChk"
        Me.OnlyFindChk.Size = New System.Drawing.Size(248, 17)
        Me.OnlyFindChk.TabIndex = 13
        Me.OnlyFindChk.Text = "Only find accounts that have not logged on for:"
        Me.OnlyFindChk.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(24, 230)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(152, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Get last logon information from:"
        '
        'DaysBox
        '
        Me.DaysBox.Enabled = False
        Me.DaysBox.Location = New System.Drawing.Point(279, 484)
        Me.DaysBox.Name = "DaysBox"
        Me.DaysBox.Size = New System.Drawing.Size(30, 20)
        Me.DaysBox.TabIndex = 14
        Me.DaysBox.Text = "30"
        '
        'ConnectAsLbl
        '
        Me.ConnectAsLbl.AutoSize = True
        Me.ConnectAsLbl.Location = New System.Drawing.Point(266, 120)
        Me.ConnectAsLbl.Name = "ConnectAsLbl"
        Me.ConnectAsLbl.Size = New System.Drawing.Size(181, 13)
        Me.ConnectAsLbl.TabIndex = 22
        Me.ConnectAsLbl.Text = "Connect as: Currently logged on user"
        '
        'EditCredentialsBtn
        '
        Me.EditCredentialsBtn.Location = New System.Drawing.Point(191, 115)
        Me.EditCredentialsBtn.Name = "EditCredentialsBtn"
        Me.EditCredentialsBtn.Size = New System.Drawing.Size(69, 23)
        Me.EditCredentialsBtn.TabIndex = 0
        Me.EditCredentialsBtn.Text = "Edit"
        Me.EditCredentialsBtn.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(24, 120)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(118, 13)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "Connection credentials:"
        '
        'DCsHelpBtn
        '
        Me.DCsHelpBtn.Image = Global.ADTidy.My.Resources.Resources.help_16
        Me.DCsHelpBtn.Location = New System.Drawing.Point(413, 225)
        Me.DCsHelpBtn.Name = "DCsHelpBtn"
        Me.DCsHelpBtn.Size = New System.Drawing.Size(28, 23)
        Me.DCsHelpBtn.TabIndex = 11
        Me.DCsHelpBtn.UseVisualStyleBackColor = True
        '
        'SelectDCsBtn
        '
        Me.SelectDCsBtn.Location = New System.Drawing.Point(324, 225)
        Me.SelectDCsBtn.Name = "SelectDCsBtn"
        Me.SelectDCsBtn.Size = New System.Drawing.Size(83, 23)
        Me.SelectDCsBtn.TabIndex = 10
        Me.SelectDCsBtn.Text = "Select DCs"
        Me.SelectDCsBtn.UseVisualStyleBackColor = True
        '
        'ContainerBox
        '
        Me.ContainerBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ContainerBox.Enabled = False
        Me.ContainerBox.Location = New System.Drawing.Point(192, 178)
        Me.ContainerBox.Name = "ContainerBox"
        Me.ContainerBox.Size = New System.Drawing.Size(347, 20)
        Me.ContainerBox.TabIndex = 6
        '
        'ContainerChk
        '
        Me.ContainerChk.AutoSize = True
        Me.ContainerChk.Location = New System.Drawing.Point(26, 180)
        Me.ContainerChk.Name = "ContainerChk"
        Me.ContainerChk.Size = New System.Drawing.Size(162, 17)
        Me.ContainerChk.TabIndex = 5
        Me.ContainerChk.Text = "Only search in this container:"
        Me.ContainerChk.UseVisualStyleBackColor = True
        '
        'DomainHelpBtn
        '
        Me.DomainHelpBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DomainHelpBtn.Image = Global.ADTidy.My.Resources.Resources.help_16
        Me.DomainHelpBtn.Location = New System.Drawing.Point(634, 145)
        Me.DomainHelpBtn.Name = "DomainHelpBtn"
        Me.DomainHelpBtn.Size = New System.Drawing.Size(28, 23)
        Me.DomainHelpBtn.TabIndex = 4
        Me.DomainHelpBtn.UseVisualStyleBackColor = True
        '
        'DomainBrowseBtn
        '
        Me.DomainBrowseBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DomainBrowseBtn.Location = New System.Drawing.Point(545, 145)
        Me.DomainBrowseBtn.Name = "DomainBrowseBtn"
        Me.DomainBrowseBtn.Size = New System.Drawing.Size(83, 23)
        Me.DomainBrowseBtn.TabIndex = 3
        Me.DomainBrowseBtn.Text = "Browse"
        Me.DomainBrowseBtn.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.DomainBrowseBtn.UseVisualStyleBackColor = True
        '
        'DomainBox
        '
        Me.DomainBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DomainBox.Location = New System.Drawing.Point(192, 147)
        Me.DomainBox.Name = "DomainBox"
        Me.DomainBox.Size = New System.Drawing.Size(347, 20)
        Me.DomainBox.TabIndex = 2
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(24, 150)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(144, 13)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "Find accounts in this domain:"
        '
        'LocationHelpBtn
        '
        Me.LocationHelpBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LocationHelpBtn.Image = Global.ADTidy.My.Resources.Resources.help_16
        Me.LocationHelpBtn.Location = New System.Drawing.Point(634, 176)
        Me.LocationHelpBtn.Name = "LocationHelpBtn"
        Me.LocationHelpBtn.Size = New System.Drawing.Size(28, 23)
        Me.LocationHelpBtn.TabIndex = 8
        Me.LocationHelpBtn.UseVisualStyleBackColor = True
        '
        'DCsLbl
        '
        Me.DCsLbl.AutoSize = True
        Me.DCsLbl.Location = New System.Drawing.Point(189, 230)
        Me.DCsLbl.Name = "DCsLbl"
        Me.DCsLbl.Size = New System.Drawing.Size(107, 13)
        Me.DCsLbl.TabIndex = 9
        Me.DCsLbl.Text = "All DCs in the domain"
        '
        'ContainerBrowseBtn
        '
        Me.ContainerBrowseBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ContainerBrowseBtn.Enabled = False
        Me.ContainerBrowseBtn.Location = New System.Drawing.Point(545, 176)
        Me.ContainerBrowseBtn.Name = "ContainerBrowseBtn"
        Me.ContainerBrowseBtn.Size = New System.Drawing.Size(83, 23)
        Me.ContainerBrowseBtn.TabIndex = 7
        Me.ContainerBrowseBtn.Text = "Browse"
        Me.ContainerBrowseBtn.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ContainerBrowseBtn.UseVisualStyleBackColor = True
        '
        'SubChk
        '
        Me.SubChk.AutoSize = True
        Me.SubChk.Checked = True
        Me.SubChk.CheckState = System.Windows.Forms.CheckState.Checked
        Me.SubChk.Enabled = False
        Me.SubChk.Location = New System.Drawing.Point(192, 204)
        Me.SubChk.Name = "SubChk"
        Me.SubChk.Size = New System.Drawing.Size(133, 17)
        Me.SubChk.TabIndex = 9
        Me.SubChk.Text = "Include sub containers"
        Me.SubChk.UseVisualStyleBackColor = True
        '
        'DaysLbl
        '
        Me.DaysLbl.AutoSize = True
        Me.DaysLbl.Enabled = False
        Me.DaysLbl.Location = New System.Drawing.Point(313, 487)
        Me.DaysLbl.Name = "DaysLbl"
        Me.DaysLbl.Size = New System.Drawing.Size(29, 13)
        Me.DaysLbl.TabIndex = 6
        Me.DaysLbl.Text = "days"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Location = New System.Drawing.Point(82, 270)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(597, 8)
        Me.GroupBox1.TabIndex = 11
        Me.GroupBox1.TabStop = False
        '
        'PingChk
        '
        Me.PingChk.AutoSize = True
        Me.PingChk.Location = New System.Drawing.Point(194, 314)
        Me.PingChk.Name = "PingChk"
        Me.PingChk.Size = New System.Drawing.Size(99, 17)
        Me.PingChk.TabIndex = 24
        Me.PingChk.Text = "Ping computers"
        Me.PingChk.UseVisualStyleBackColor = True
        '
        'ComputerIcon
        '
        Me.ComputerIcon.Location = New System.Drawing.Point(169, 314)
        Me.ComputerIcon.Name = "ComputerIcon"
        Me.ComputerIcon.Size = New System.Drawing.Size(16, 16)
        Me.ComputerIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.ComputerIcon.TabIndex = 23
        Me.ComputerIcon.TabStop = False
        '
        'UserIcon
        '
        Me.UserIcon.Location = New System.Drawing.Point(145, 290)
        Me.UserIcon.Name = "UserIcon"
        Me.UserIcon.Size = New System.Drawing.Size(16, 16)
        Me.UserIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.UserIcon.TabIndex = 22
        Me.UserIcon.TabStop = False
        '
        'ExclusionLbl
        '
        Me.ExclusionLbl.AutoSize = True
        Me.ExclusionLbl.Location = New System.Drawing.Point(166, 584)
        Me.ExclusionLbl.Name = "ExclusionLbl"
        Me.ExclusionLbl.Size = New System.Drawing.Size(204, 13)
        Me.ExclusionLbl.TabIndex = 19
        Me.ExclusionLbl.Text = "No account names are currently excluded"
        '
        'ExcludeBtn
        '
        Me.ExcludeBtn.Location = New System.Drawing.Point(28, 579)
        Me.ExcludeBtn.Name = "ExcludeBtn"
        Me.ExcludeBtn.Size = New System.Drawing.Size(134, 23)
        Me.ExcludeBtn.TabIndex = 19
        Me.ExcludeBtn.Text = "Exclude Accounts"
        Me.ExcludeBtn.UseVisualStyleBackColor = True
        '
        'NoLogonForDaysHelpBtn
        '
        Me.NoLogonForDaysHelpBtn.Image = Global.ADTidy.My.Resources.Resources.help_16
        Me.NoLogonForDaysHelpBtn.Location = New System.Drawing.Point(595, 482)
        Me.NoLogonForDaysHelpBtn.Name = "NoLogonForDaysHelpBtn"
        Me.NoLogonForDaysHelpBtn.Size = New System.Drawing.Size(28, 23)
        Me.NoLogonForDaysHelpBtn.TabIndex = 15
        Me.NoLogonForDaysHelpBtn.UseVisualStyleBackColor = True
        '
        'NeverLoggedOnHelpBtn
        '
        Me.NeverLoggedOnHelpBtn.Image = Global.ADTidy.My.Resources.Resources.help_16
        Me.NeverLoggedOnHelpBtn.Location = New System.Drawing.Point(265, 508)
        Me.NeverLoggedOnHelpBtn.Name = "NeverLoggedOnHelpBtn"
        Me.NeverLoggedOnHelpBtn.Size = New System.Drawing.Size(28, 23)
        Me.NeverLoggedOnHelpBtn.TabIndex = 18
        Me.NeverLoggedOnHelpBtn.UseVisualStyleBackColor = True
        '
        'NeverLoggedOnChk
        '
        Me.NeverLoggedOnChk.AutoSize = True
        Me.NeverLoggedOnChk.Checked = True
        Me.NeverLoggedOnChk.CheckState = System.Windows.Forms.CheckState.Checked
        Me.NeverLoggedOnChk.Location = New System.Drawing.Point(28, 512)
        Me.NeverLoggedOnChk.Name = "NeverLoggedOnChk"
        Me.NeverLoggedOnChk.Size = New System.Drawing.Size(236, 17)
        Me.NeverLoggedOnChk.TabIndex = 17
        Me.NeverLoggedOnChk.Text = "Include accounts that have never logged on"
        Me.NeverLoggedOnChk.UseVisualStyleBackColor = True
        '
        'CreationLbl
        '
        Me.CreationLbl.AutoSize = True
        Me.CreationLbl.Enabled = False
        Me.CreationLbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CreationLbl.Location = New System.Drawing.Point(349, 487)
        Me.CreationLbl.Name = "CreationLbl"
        Me.CreationLbl.Size = New System.Drawing.Size(245, 13)
        Me.CreationLbl.TabIndex = 14
        Me.CreationLbl.Text = "Accounts created more recently will not be included"
        '
        'UserRadio
        '
        Me.UserRadio.AutoSize = True
        Me.UserRadio.Checked = True
        Me.UserRadio.Location = New System.Drawing.Point(26, 290)
        Me.UserRadio.Name = "UserRadio"
        Me.UserRadio.Size = New System.Drawing.Size(118, 17)
        Me.UserRadio.TabIndex = 11
        Me.UserRadio.TabStop = True
        Me.UserRadio.Text = "Find User Accounts"
        Me.UserRadio.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.UserRadio.UseVisualStyleBackColor = True
        '
        'ComputerRadio
        '
        Me.ComputerRadio.AutoSize = True
        Me.ComputerRadio.Location = New System.Drawing.Point(26, 313)
        Me.ComputerRadio.Name = "ComputerRadio"
        Me.ComputerRadio.Size = New System.Drawing.Size(141, 17)
        Me.ComputerRadio.TabIndex = 12
        Me.ComputerRadio.Text = "Find Computer Accounts"
        Me.ComputerRadio.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.NoDisabledRadio)
        Me.Panel1.Controls.Add(Me.DisabledOnlyRadio)
        Me.Panel1.Controls.Add(Me.IncludeDisabledRadio)
        Me.Panel1.Location = New System.Drawing.Point(26, 371)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(207, 70)
        Me.Panel1.TabIndex = 21
        '
        'NoDisabledRadio
        '
        Me.NoDisabledRadio.AutoSize = True
        Me.NoDisabledRadio.Location = New System.Drawing.Point(2, 3)
        Me.NoDisabledRadio.Name = "NoDisabledRadio"
        Me.NoDisabledRadio.Size = New System.Drawing.Size(183, 17)
        Me.NoDisabledRadio.TabIndex = 2
        Me.NoDisabledRadio.TabStop = True
        Me.NoDisabledRadio.Text = "Do not include disabled accounts"
        Me.NoDisabledRadio.UseVisualStyleBackColor = True
        '
        'DisabledOnlyRadio
        '
        Me.DisabledOnlyRadio.AutoSize = True
        Me.DisabledOnlyRadio.Location = New System.Drawing.Point(2, 49)
        Me.DisabledOnlyRadio.Name = "DisabledOnlyRadio"
        Me.DisabledOnlyRadio.Size = New System.Drawing.Size(155, 17)
        Me.DisabledOnlyRadio.TabIndex = 1
        Me.DisabledOnlyRadio.Text = "Only find disabled accounts"
        Me.DisabledOnlyRadio.UseVisualStyleBackColor = True
        '
        'IncludeDisabledRadio
        '
        Me.IncludeDisabledRadio.AutoSize = True
        Me.IncludeDisabledRadio.Checked = True
        Me.IncludeDisabledRadio.Location = New System.Drawing.Point(2, 26)
        Me.IncludeDisabledRadio.Name = "IncludeDisabledRadio"
        Me.IncludeDisabledRadio.Size = New System.Drawing.Size(149, 17)
        Me.IncludeDisabledRadio.TabIndex = 0
        Me.IncludeDisabledRadio.TabStop = True
        Me.IncludeDisabledRadio.Text = "Include disabled accounts"
        Me.IncludeDisabledRadio.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.Location = New System.Drawing.Point(66, 31)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(603, 27)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Configure your search parameters." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Provide information about the domain you would like to se" & _
            "arch for accounts and specify the type of accounts to find."
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 64)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(667, 8)
        Me.GroupBox2.TabIndex = 10
        Me.GroupBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = Global.ADTidy.My.Resources.Resources.preview_write_48
        Me.PictureBox1.Location = New System.Drawing.Point(12, 10)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 9
        Me.PictureBox1.TabStop = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 268)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(77, 13)
        Me.Label3.TabIndex = 25
        Me.Label3.Text = "Account Type:"
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.Location = New System.Drawing.Point(84, 354)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(595, 8)
        Me.GroupBox3.TabIndex = 11
        Me.GroupBox3.TabStop = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 352)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(99, 13)
        Me.Label6.TabIndex = 25
        Me.Label6.Text = "Disabled Accounts:"
        '
        'GroupBox4
        '
        Me.GroupBox4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox4.Location = New System.Drawing.Point(41, 98)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(638, 8)
        Me.GroupBox4.TabIndex = 11
        Me.GroupBox4.TabStop = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(11, 96)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(46, 13)
        Me.Label7.TabIndex = 25
        Me.Label7.Text = "Domain:"
        '
        'GroupBox5
        '
        Me.GroupBox5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox5.Location = New System.Drawing.Point(64, 462)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(614, 8)
        Me.GroupBox5.TabIndex = 11
        Me.GroupBox5.TabStop = False
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 460)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(88, 13)
        Me.Label8.TabIndex = 25
        Me.Label8.Text = "Last Logon Filter:"
        '
        'GroupBox6
        '
        Me.GroupBox6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox6.Location = New System.Drawing.Point(64, 554)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(614, 8)
        Me.GroupBox6.TabIndex = 11
        Me.GroupBox6.TabStop = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(12, 552)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(102, 13)
        Me.Label9.TabIndex = 25
        Me.Label9.Text = "Excluded Accounts:"
        '
        'SearchSettingsDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(694, 670)
        Me.Controls.Add(Me.ConnectAsLbl)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.EditCredentialsBtn)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.DCsHelpBtn)
        Me.Controls.Add(Me.PingChk)
        Me.Controls.Add(Me.SelectDCsBtn)
        Me.Controls.Add(Me.ContainerBox)
        Me.Controls.Add(Me.ComputerIcon)
        Me.Controls.Add(Me.ContainerChk)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.DomainHelpBtn)
        Me.Controls.Add(Me.UserIcon)
        Me.Controls.Add(Me.DomainBrowseBtn)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.DomainBox)
        Me.Controls.Add(Me.UserRadio)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.ComputerRadio)
        Me.Controls.Add(Me.LocationHelpBtn)
        Me.Controls.Add(Me.NoLogonForDaysHelpBtn)
        Me.Controls.Add(Me.DCsLbl)
        Me.Controls.Add(Me.ExclusionLbl)
        Me.Controls.Add(Me.ContainerBrowseBtn)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.SubChk)
        Me.Controls.Add(Me.CreationLbl)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.NeverLoggedOnHelpBtn)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.NeverLoggedOnChk)
        Me.Controls.Add(Me.DaysLbl)
        Me.Controls.Add(Me.ExcludeBtn)
        Me.Controls.Add(Me.OnlyFindChk)
        Me.Controls.Add(Me.GroupBox6)
        Me.Controls.Add(Me.DaysBox)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.OKBtn)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(700, 550)
        Me.Name = "SearchSettingsDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Edit Search Settings"
        CType(Me.ComputerIcon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UserIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OKBtn As System.Windows.Forms.Button
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
    Friend WithEvents OnlyFindChk As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DaysBox As System.Windows.Forms.TextBox
    Friend WithEvents ContainerBrowseBtn As System.Windows.Forms.Button
    Friend WithEvents SubChk As System.Windows.Forms.CheckBox
    Friend WithEvents ContainerBox As System.Windows.Forms.TextBox
    Friend WithEvents DaysLbl As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents UserRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ComputerRadio As System.Windows.Forms.RadioButton
    Friend WithEvents DCsLbl As System.Windows.Forms.Label
    Friend WithEvents SelectDCsBtn As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents LocationHelpBtn As System.Windows.Forms.Button
    Friend WithEvents DCsHelpBtn As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents DomainBrowseBtn As System.Windows.Forms.Button
    Friend WithEvents DomainBox As System.Windows.Forms.TextBox
    Friend WithEvents DomainHelpBtn As System.Windows.Forms.Button
    Friend WithEvents ContainerChk As System.Windows.Forms.CheckBox
    Friend WithEvents NeverLoggedOnChk As System.Windows.Forms.CheckBox
    Friend WithEvents CreationLbl As System.Windows.Forms.Label
    Friend WithEvents NeverLoggedOnHelpBtn As System.Windows.Forms.Button
    Friend WithEvents NoLogonForDaysHelpBtn As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents EditCredentialsBtn As System.Windows.Forms.Button
    Friend WithEvents ConnectAsLbl As System.Windows.Forms.Label
    Friend WithEvents ExcludeBtn As System.Windows.Forms.Button
    Friend WithEvents ExclusionLbl As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents DisabledOnlyRadio As System.Windows.Forms.RadioButton
    Friend WithEvents IncludeDisabledRadio As System.Windows.Forms.RadioButton
    Friend WithEvents NoDisabledRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ComputerIcon As System.Windows.Forms.PictureBox
    Friend WithEvents UserIcon As System.Windows.Forms.PictureBox
    Friend WithEvents PingChk As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
End Class
