<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.StatusLbl = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ProgBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.CancelBtn = New System.Windows.Forms.ToolStripSplitButton()
        Me.CountLbl = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ResultsDGV = New System.Windows.Forms.DataGridView()
        Me.RightClickMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SelectHighlightedAccountsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeselectHighlightedAccountsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.SelectAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeselectAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoadSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveSettingsAsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelectColumnsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PreferencesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DonateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OnlineDocumentationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SendMeAnEmailToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WwwcjwdevcoukToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.CheckForUpdatesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SearchGroupBox = New System.Windows.Forms.GroupBox()
        Me.UsersOrComputersIcon = New System.Windows.Forms.PictureBox()
        Me.EditSearchBtn = New System.Windows.Forms.Button()
        Me.DCsLbl = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.LocationLbl = New System.Windows.Forms.Label()
        Me.FindLbl = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PrinovanLink = New System.Windows.Forms.LinkLabel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ActionsGroupBox = New System.Windows.Forms.GroupBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ActionHelpBtn = New System.Windows.Forms.Button()
        Me.ActionsCbo = New System.Windows.Forms.ComboBox()
        Me.ActionLbl = New System.Windows.Forms.Label()
        Me.MultipleActionsBtn = New System.Windows.Forms.Button()
        Me.ActionBtn = New System.Windows.Forms.Button()
        Me.SelectBtn = New System.Windows.Forms.Button()
        Me.DeselectBtn = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ADInfoLnk = New System.Windows.Forms.LinkLabel()
        Me.SearchBtn = New System.Windows.Forms.Button()
        Me.SelectionHelpBtn = New System.Windows.Forms.Button()
        Me.MainCancelBtn = New System.Windows.Forms.Button()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip()
        Me.LoadBtn = New System.Windows.Forms.ToolStripButton()
        Me.SaveBtn = New System.Windows.Forms.ToolStripButton()
        Me.ExportAllBtn = New System.Windows.Forms.ToolStripButton()
        Me.StatusStrip1.SuspendLayout()
        CType(Me.ResultsDGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RightClickMenu.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SearchGroupBox.SuspendLayout()
        CType(Me.UsersOrComputersIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ActionsGroupBox.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLbl, Me.ProgBar, Me.CancelBtn, Me.CountLbl})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 611)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(925, 22)
        Me.StatusStrip1.TabIndex = 10
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'StatusLbl
        '
        Me.StatusLbl.Image = My.Resources.Resources.info_16
        Me.StatusLbl.Name = "StatusLbl"
        Me.StatusLbl.Size = New System.Drawing.Size(55, 17)
        Me.StatusLbl.Text = "Ready"
        '
        'ProgBar
        '
        Me.ProgBar.MarqueeAnimationSpeed = 50
        Me.ProgBar.Name = "ProgBar"
        Me.ProgBar.Size = New System.Drawing.Size(200, 16)
        Me.ProgBar.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.ProgBar.Visible = False
        '
        'CancelBtn
        '
        Me.CancelBtn.DropDownButtonWidth = 0
        Me.CancelBtn.Image = My.Resources.Resources.close_161
        Me.CancelBtn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(64, 20)
        Me.CancelBtn.Text = "Cancel"
        Me.CancelBtn.ToolTipText = "Cancel Search"
        Me.CancelBtn.Visible = False
        '
        'CountLbl
        '
        Me.CountLbl.Name = "CountLbl"
        Me.CountLbl.Size = New System.Drawing.Size(94, 17)
        Me.CountLbl.Text = "No items loaded"
        '
        'ResultsDGV
        '
        Me.ResultsDGV.AllowUserToAddRows = False
        Me.ResultsDGV.AllowUserToDeleteRows = False
        Me.ResultsDGV.AllowUserToOrderColumns = True
        Me.ResultsDGV.AllowUserToResizeRows = False
        Me.ResultsDGV.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ResultsDGV.BackgroundColor = System.Drawing.Color.White
        Me.ResultsDGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ResultsDGV.ContextMenuStrip = Me.RightClickMenu
        Me.ResultsDGV.Location = New System.Drawing.Point(15, 228)
        Me.ResultsDGV.Name = "ResultsDGV"
        Me.ResultsDGV.RowHeadersVisible = False
        Me.ResultsDGV.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ResultsDGV.Size = New System.Drawing.Size(898, 286)
        Me.ResultsDGV.TabIndex = 8
        Me.ResultsDGV.TabStop = False
        '
        'RightClickMenu
        '
        Me.RightClickMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SelectHighlightedAccountsToolStripMenuItem, Me.DeselectHighlightedAccountsToolStripMenuItem, Me.ToolStripSeparator1, Me.SelectAllToolStripMenuItem, Me.DeselectAllToolStripMenuItem})
        Me.RightClickMenu.Name = "RightClickMenu"
        Me.RightClickMenu.Size = New System.Drawing.Size(234, 98)
        '
        'SelectHighlightedAccountsToolStripMenuItem
        '
        Me.SelectHighlightedAccountsToolStripMenuItem.Name = "SelectHighlightedAccountsToolStripMenuItem"
        Me.SelectHighlightedAccountsToolStripMenuItem.Size = New System.Drawing.Size(233, 22)
        Me.SelectHighlightedAccountsToolStripMenuItem.Text = "Select highlighted accounts"
        '
        'DeselectHighlightedAccountsToolStripMenuItem
        '
        Me.DeselectHighlightedAccountsToolStripMenuItem.Name = "DeselectHighlightedAccountsToolStripMenuItem"
        Me.DeselectHighlightedAccountsToolStripMenuItem.Size = New System.Drawing.Size(233, 22)
        Me.DeselectHighlightedAccountsToolStripMenuItem.Text = "Deselect highlighted accounts"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(230, 6)
        '
        'SelectAllToolStripMenuItem
        '
        Me.SelectAllToolStripMenuItem.Name = "SelectAllToolStripMenuItem"
        Me.SelectAllToolStripMenuItem.Size = New System.Drawing.Size(233, 22)
        Me.SelectAllToolStripMenuItem.Text = "Select all"
        '
        'DeselectAllToolStripMenuItem
        '
        Me.DeselectAllToolStripMenuItem.Name = "DeselectAllToolStripMenuItem"
        Me.DeselectAllToolStripMenuItem.Size = New System.Drawing.Size(233, 22)
        Me.DeselectAllToolStripMenuItem.Text = "Deselect all"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.ViewToolStripMenuItem, Me.ToolsToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(925, 24)
        Me.MenuStrip1.TabIndex = 16
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LoadSettingsToolStripMenuItem, Me.SaveSettingsAsToolStripMenuItem, Me.ToolStripSeparator2, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'LoadSettingsToolStripMenuItem
        '
        Me.LoadSettingsToolStripMenuItem.Image = My.Resources.Resources.files_16
        Me.LoadSettingsToolStripMenuItem.Name = "LoadSettingsToolStripMenuItem"
        Me.LoadSettingsToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.LoadSettingsToolStripMenuItem.Text = "Load Search Settings..."
        '
        'SaveSettingsAsToolStripMenuItem
        '
        Me.SaveSettingsAsToolStripMenuItem.Image = My.Resources.Resources.diskette_16
        Me.SaveSettingsAsToolStripMenuItem.Name = "SaveSettingsAsToolStripMenuItem"
        Me.SaveSettingsAsToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.SaveSettingsAsToolStripMenuItem.Text = "Save Search Settings As..."
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(203, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'ViewToolStripMenuItem
        '
        Me.ViewToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SelectColumnsToolStripMenuItem})
        Me.ViewToolStripMenuItem.Name = "ViewToolStripMenuItem"
        Me.ViewToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.ViewToolStripMenuItem.Text = "View"
        '
        'SelectColumnsToolStripMenuItem
        '
        Me.SelectColumnsToolStripMenuItem.Name = "SelectColumnsToolStripMenuItem"
        Me.SelectColumnsToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.SelectColumnsToolStripMenuItem.Text = "Select Columns..."
        '
        'ToolsToolStripMenuItem
        '
        Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PreferencesToolStripMenuItem})
        Me.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
        Me.ToolsToolStripMenuItem.Size = New System.Drawing.Size(48, 20)
        Me.ToolsToolStripMenuItem.Text = "Tools"
        '
        'PreferencesToolStripMenuItem
        '
        Me.PreferencesToolStripMenuItem.Name = "PreferencesToolStripMenuItem"
        Me.PreferencesToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.PreferencesToolStripMenuItem.Text = "Preferences..."
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DonateToolStripMenuItem, Me.OnlineDocumentationToolStripMenuItem, Me.SendMeAnEmailToolStripMenuItem, Me.WwwcjwdevcoukToolStripMenuItem, Me.ToolStripSeparator3, Me.CheckForUpdatesToolStripMenuItem, Me.AboutToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'DonateToolStripMenuItem
        '
        Me.DonateToolStripMenuItem.Image = My.Resources.Resources.sign_dollar_16
        Me.DonateToolStripMenuItem.Name = "DonateToolStripMenuItem"
        Me.DonateToolStripMenuItem.Size = New System.Drawing.Size(254, 22)
        Me.DonateToolStripMenuItem.Text = "Donate"
        '
        'OnlineDocumentationToolStripMenuItem
        '
        Me.OnlineDocumentationToolStripMenuItem.Image = My.Resources.Resources.document_16
        Me.OnlineDocumentationToolStripMenuItem.Name = "OnlineDocumentationToolStripMenuItem"
        Me.OnlineDocumentationToolStripMenuItem.Size = New System.Drawing.Size(254, 22)
        Me.OnlineDocumentationToolStripMenuItem.Text = "Product Information (online)"
        '
        'SendMeAnEmailToolStripMenuItem
        '
        Me.SendMeAnEmailToolStripMenuItem.Image = My.Resources.Resources.mail_next_16
        Me.SendMeAnEmailToolStripMenuItem.Name = "SendMeAnEmailToolStripMenuItem"
        Me.SendMeAnEmailToolStripMenuItem.Size = New System.Drawing.Size(254, 22)
        Me.SendMeAnEmailToolStripMenuItem.Text = "Send Feedback or Feature Request"
        '
        'WwwcjwdevcoukToolStripMenuItem
        '
        Me.WwwcjwdevcoukToolStripMenuItem.Image = My.Resources.Resources.world_next_16
        Me.WwwcjwdevcoukToolStripMenuItem.Name = "WwwcjwdevcoukToolStripMenuItem"
        Me.WwwcjwdevcoukToolStripMenuItem.Size = New System.Drawing.Size(254, 22)
        Me.WwwcjwdevcoukToolStripMenuItem.Text = "Visit My Website"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(251, 6)
        '
        'CheckForUpdatesToolStripMenuItem
        '
        Me.CheckForUpdatesToolStripMenuItem.Name = "CheckForUpdatesToolStripMenuItem"
        Me.CheckForUpdatesToolStripMenuItem.Size = New System.Drawing.Size(254, 22)
        Me.CheckForUpdatesToolStripMenuItem.Text = "Check For Updates"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(254, 22)
        Me.AboutToolStripMenuItem.Text = "About..."
        '
        'SearchGroupBox
        '
        Me.SearchGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SearchGroupBox.Controls.Add(Me.UsersOrComputersIcon)
        Me.SearchGroupBox.Controls.Add(Me.EditSearchBtn)
        Me.SearchGroupBox.Controls.Add(Me.DCsLbl)
        Me.SearchGroupBox.Controls.Add(Me.Label5)
        Me.SearchGroupBox.Controls.Add(Me.Label4)
        Me.SearchGroupBox.Controls.Add(Me.LocationLbl)
        Me.SearchGroupBox.Controls.Add(Me.FindLbl)
        Me.SearchGroupBox.Controls.Add(Me.Label1)
        Me.SearchGroupBox.Location = New System.Drawing.Point(15, 65)
        Me.SearchGroupBox.Name = "SearchGroupBox"
        Me.SearchGroupBox.Size = New System.Drawing.Size(898, 121)
        Me.SearchGroupBox.TabIndex = 0
        Me.SearchGroupBox.TabStop = False
        Me.SearchGroupBox.Text = "Search Settings"
        '
        'UsersOrComputersIcon
        '
        Me.UsersOrComputersIcon.Image = My.Resources.Resources.user_zoom_48
        Me.UsersOrComputersIcon.Location = New System.Drawing.Point(8, 24)
        Me.UsersOrComputersIcon.Name = "UsersOrComputersIcon"
        Me.UsersOrComputersIcon.Size = New System.Drawing.Size(48, 48)
        Me.UsersOrComputersIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.UsersOrComputersIcon.TabIndex = 19
        Me.UsersOrComputersIcon.TabStop = False
        '
        'EditSearchBtn
        '
        Me.EditSearchBtn.Location = New System.Drawing.Point(10, 86)
        Me.EditSearchBtn.Name = "EditSearchBtn"
        Me.EditSearchBtn.Size = New System.Drawing.Size(130, 23)
        Me.EditSearchBtn.TabIndex = 0
        Me.EditSearchBtn.Text = "Edit Search Settings"
        Me.EditSearchBtn.UseVisualStyleBackColor = True
        '
        'DCsLbl
        '
        Me.DCsLbl.AutoSize = True
        Me.DCsLbl.Location = New System.Drawing.Point(173, 62)
        Me.DCsLbl.Name = "DCsLbl"
        Me.DCsLbl.Size = New System.Drawing.Size(172, 13)
        Me.DCsLbl.TabIndex = 18
        Me.DCsLbl.Text = "All domain controllers in the domain"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(64, 41)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(78, 13)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "In this location:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(64, 62)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(103, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Get last logons from:"
        '
        'LocationLbl
        '
        Me.LocationLbl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LocationLbl.Location = New System.Drawing.Point(173, 41)
        Me.LocationLbl.Name = "LocationLbl"
        Me.LocationLbl.Size = New System.Drawing.Size(705, 13)
        Me.LocationLbl.TabIndex = 2
        Me.LocationLbl.Text = "No domain specified"
        '
        'FindLbl
        '
        Me.FindLbl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FindLbl.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.FindLbl.Location = New System.Drawing.Point(173, 21)
        Me.FindLbl.Name = "FindLbl"
        Me.FindLbl.Size = New System.Drawing.Size(705, 13)
        Me.FindLbl.TabIndex = 1
        Me.FindLbl.Text = "All user accounts"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(64, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(59, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Search for:"
        '
        'PrinovanLink
        '
        Me.PrinovanLink.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PrinovanLink.AutoSize = True
        Me.PrinovanLink.Location = New System.Drawing.Point(817, 51)
        Me.PrinovanLink.Name = "PrinovanLink"
        Me.PrinovanLink.Size = New System.Drawing.Size(98, 13)
        Me.PrinovanLink.TabIndex = 22
        Me.PrinovanLink.TabStop = True
        Me.PrinovanLink.Text = "www.toolmaker.example"
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(504, 52)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(313, 13)
        Me.Label3.TabIndex = 21
        Me.Label3.Text = "For more useful applications for IT Professionals, visit my website:"
        '
        'ActionsGroupBox
        '
        Me.ActionsGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ActionsGroupBox.Controls.Add(Me.PictureBox1)
        Me.ActionsGroupBox.Controls.Add(Me.ActionHelpBtn)
        Me.ActionsGroupBox.Controls.Add(Me.ActionsCbo)
        Me.ActionsGroupBox.Controls.Add(Me.ActionLbl)
        Me.ActionsGroupBox.Controls.Add(Me.MultipleActionsBtn)
        Me.ActionsGroupBox.Controls.Add(Me.ActionBtn)
        Me.ActionsGroupBox.Location = New System.Drawing.Point(12, 520)
        Me.ActionsGroupBox.Name = "ActionsGroupBox"
        Me.ActionsGroupBox.Size = New System.Drawing.Size(898, 81)
        Me.ActionsGroupBox.TabIndex = 1
        Me.ActionsGroupBox.TabStop = False
        Me.ActionsGroupBox.Text = "Actions"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.next_48
        Me.PictureBox1.Location = New System.Drawing.Point(7, 21)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 4
        Me.PictureBox1.TabStop = False
        '
        'ActionHelpBtn
        '
        Me.ActionHelpBtn.Image = My.Resources.Resources.help_16
        Me.ActionHelpBtn.Location = New System.Drawing.Point(712, 35)
        Me.ActionHelpBtn.Name = "ActionHelpBtn"
        Me.ActionHelpBtn.Size = New System.Drawing.Size(28, 23)
        Me.ActionHelpBtn.TabIndex = 2
        Me.ActionHelpBtn.UseVisualStyleBackColor = True
        '
        'ActionsCbo
        '
        Me.ActionsCbo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ActionsCbo.DropDownWidth = 171
        Me.ActionsCbo.Enabled = False
        Me.ActionsCbo.FormattingEnabled = True
        Me.ActionsCbo.Location = New System.Drawing.Point(263, 36)
        Me.ActionsCbo.Name = "ActionsCbo"
        Me.ActionsCbo.Size = New System.Drawing.Size(182, 21)
        Me.ActionsCbo.TabIndex = 0
        '
        'ActionLbl
        '
        Me.ActionLbl.AutoSize = True
        Me.ActionLbl.Enabled = False
        Me.ActionLbl.Location = New System.Drawing.Point(62, 40)
        Me.ActionLbl.Name = "ActionLbl"
        Me.ActionLbl.Size = New System.Drawing.Size(195, 13)
        Me.ActionLbl.TabIndex = 1
        Me.ActionLbl.Text = "Action to perform on selected accounts:"
        '
        'MultipleActionsBtn
        '
        Me.MultipleActionsBtn.Enabled = False
        Me.MultipleActionsBtn.Location = New System.Drawing.Point(566, 35)
        Me.MultipleActionsBtn.Name = "MultipleActionsBtn"
        Me.MultipleActionsBtn.Size = New System.Drawing.Size(140, 23)
        Me.MultipleActionsBtn.TabIndex = 3
        Me.MultipleActionsBtn.Text = "Perform Multiple Actions"
        Me.MultipleActionsBtn.UseVisualStyleBackColor = True
        '
        'ActionBtn
        '
        Me.ActionBtn.Enabled = False
        Me.ActionBtn.Image = My.Resources.Resources.next_16
        Me.ActionBtn.Location = New System.Drawing.Point(451, 35)
        Me.ActionBtn.Name = "ActionBtn"
        Me.ActionBtn.Size = New System.Drawing.Size(104, 23)
        Me.ActionBtn.TabIndex = 1
        Me.ActionBtn.Text = "Perform Action"
        Me.ActionBtn.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ActionBtn.UseVisualStyleBackColor = True
        '
        'SelectBtn
        '
        Me.SelectBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SelectBtn.Location = New System.Drawing.Point(757, 198)
        Me.SelectBtn.Name = "SelectBtn"
        Me.SelectBtn.Size = New System.Drawing.Size(75, 22)
        Me.SelectBtn.TabIndex = 6
        Me.SelectBtn.Text = "Select All"
        Me.SelectBtn.UseVisualStyleBackColor = True
        '
        'DeselectBtn
        '
        Me.DeselectBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DeselectBtn.Location = New System.Drawing.Point(838, 198)
        Me.DeselectBtn.Name = "DeselectBtn"
        Me.DeselectBtn.Size = New System.Drawing.Size(75, 22)
        Me.DeselectBtn.TabIndex = 7
        Me.DeselectBtn.Text = "Deselect All"
        Me.DeselectBtn.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(206, 202)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(406, 13)
        Me.Label2.TabIndex = 17
        Me.Label2.Text = "Want to see more information about each account? Check out my AD reporting tool:" & Global.Microsoft.VisualBasic.ChrW(160)
        '
        'ADInfoLnk
        '
        Me.ADInfoLnk.AutoSize = True
        Me.ADInfoLnk.Location = New System.Drawing.Point(610, 202)
        Me.ADInfoLnk.Name = "ADInfoLnk"
        Me.ADInfoLnk.Size = New System.Drawing.Size(43, 13)
        Me.ADInfoLnk.TabIndex = 18
        Me.ADInfoLnk.TabStop = True
        Me.ADInfoLnk.Text = "AD Info"
        '
        'SearchBtn
        '
        Me.SearchBtn.Image = My.Resources.Resources.zoom_16
        Me.SearchBtn.Location = New System.Drawing.Point(15, 197)
        Me.SearchBtn.Name = "SearchBtn"
        Me.SearchBtn.Size = New System.Drawing.Size(83, 23)
        Me.SearchBtn.TabIndex = 4
        Me.SearchBtn.Text = "Search"
        Me.SearchBtn.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.SearchBtn.UseVisualStyleBackColor = True
        '
        'SelectionHelpBtn
        '
        Me.SelectionHelpBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SelectionHelpBtn.Image = My.Resources.Resources.help_16
        Me.SelectionHelpBtn.Location = New System.Drawing.Point(723, 197)
        Me.SelectionHelpBtn.Name = "SelectionHelpBtn"
        Me.SelectionHelpBtn.Size = New System.Drawing.Size(28, 23)
        Me.SelectionHelpBtn.TabIndex = 5
        Me.SelectionHelpBtn.UseVisualStyleBackColor = True
        '
        'MainCancelBtn
        '
        Me.MainCancelBtn.Image = My.Resources.Resources.close_16
        Me.MainCancelBtn.Location = New System.Drawing.Point(104, 197)
        Me.MainCancelBtn.Name = "MainCancelBtn"
        Me.MainCancelBtn.Size = New System.Drawing.Size(78, 23)
        Me.MainCancelBtn.TabIndex = 19
        Me.MainCancelBtn.Text = "Cancel"
        Me.MainCancelBtn.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.MainCancelBtn.UseVisualStyleBackColor = True
        Me.MainCancelBtn.Visible = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = My.Resources.Resources.info_16
        Me.PictureBox2.Location = New System.Drawing.Point(190, 201)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox2.TabIndex = 20
        Me.PictureBox2.TabStop = False
        '
        'MainToolStrip
        '
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LoadBtn, Me.SaveBtn, Me.ExportAllBtn})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 24)
        Me.MainToolStrip.Name = "MainToolStrip"
        Me.MainToolStrip.Size = New System.Drawing.Size(925, 25)
        Me.MainToolStrip.TabIndex = 23
        Me.MainToolStrip.Text = "ToolStrip1"
        '
        'LoadBtn
        '
        Me.LoadBtn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.LoadBtn.Image = My.Resources.Resources.files_16
        Me.LoadBtn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.LoadBtn.Name = "LoadBtn"
        Me.LoadBtn.Size = New System.Drawing.Size(23, 22)
        Me.LoadBtn.Text = "Load Search Settings"
        '
        'SaveBtn
        '
        Me.SaveBtn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SaveBtn.Image = My.Resources.Resources.diskette_16
        Me.SaveBtn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveBtn.Name = "SaveBtn"
        Me.SaveBtn.Size = New System.Drawing.Size(23, 22)
        Me.SaveBtn.Text = "Save Search Settings"
        '
        'ExportAllBtn
        '
        Me.ExportAllBtn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ExportAllBtn.Image = My.Resources.Resources.next_16
        Me.ExportAllBtn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ExportAllBtn.Name = "ExportAllBtn"
        Me.ExportAllBtn.Size = New System.Drawing.Size(23, 22)
        Me.ExportAllBtn.Text = "Export All Results"
        '
        'MainForm
        '
        Me.AcceptButton = Me.SearchBtn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(925, 633)
        Me.Controls.Add(Me.MainToolStrip)
        Me.Controls.Add(Me.MainCancelBtn)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.ADInfoLnk)
        Me.Controls.Add(Me.PrinovanLink)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.SelectionHelpBtn)
        Me.Controls.Add(Me.DeselectBtn)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.SelectBtn)
        Me.Controls.Add(Me.SearchGroupBox)
        Me.Controls.Add(Me.ResultsDGV)
        Me.Controls.Add(Me.ActionsGroupBox)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.SearchBtn)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(800, 650)
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "AD Tidy - toolmaker.example"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        CType(Me.ResultsDGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RightClickMenu.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.SearchGroupBox.ResumeLayout(False)
        Me.SearchGroupBox.PerformLayout()
        CType(Me.UsersOrComputersIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ActionsGroupBox.ResumeLayout(False)
        Me.ActionsGroupBox.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SearchBtn As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ProgBar As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents ResultsDGV As System.Windows.Forms.DataGridView
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WwwcjwdevcoukToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SendMeAnEmailToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveSettingsAsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoadSettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PreferencesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SearchGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LocationLbl As System.Windows.Forms.Label
    Friend WithEvents FindLbl As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DCsLbl As System.Windows.Forms.Label
    Friend WithEvents EditSearchBtn As System.Windows.Forms.Button
    Friend WithEvents ActionsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ActionsCbo As System.Windows.Forms.ComboBox
    Friend WithEvents ActionLbl As System.Windows.Forms.Label
    Friend WithEvents ActionBtn As System.Windows.Forms.Button
    Friend WithEvents ActionHelpBtn As System.Windows.Forms.Button
    Friend WithEvents MultipleActionsBtn As System.Windows.Forms.Button
    Friend WithEvents CountLbl As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusLbl As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SelectBtn As System.Windows.Forms.Button
    Friend WithEvents DeselectBtn As System.Windows.Forms.Button
    Friend WithEvents RightClickMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents SelectHighlightedAccountsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeselectHighlightedAccountsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UsersOrComputersIcon As System.Windows.Forms.PictureBox
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SelectAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeselectAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SelectColumnsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SelectionHelpBtn As System.Windows.Forms.Button
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DonateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CheckForUpdatesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OnlineDocumentationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ADInfoLnk As System.Windows.Forms.LinkLabel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents CancelBtn As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents MainCancelBtn As System.Windows.Forms.Button
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents PrinovanLink As System.Windows.Forms.LinkLabel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents MainToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents LoadBtn As System.Windows.Forms.ToolStripButton
    Friend WithEvents SaveBtn As System.Windows.Forms.ToolStripButton
    Friend WithEvents ExportAllBtn As System.Windows.Forms.ToolStripButton

End Class
