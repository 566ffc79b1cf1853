<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PreferencesForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PreferencesForm))
        Me.CancelBtn = New System.Windows.Forms.Button
        Me.OKBtn = New System.Windows.Forms.Button
        Me.GetDomainAtStartup = New System.Windows.Forms.CheckBox
        Me.DefaultComputerRadio = New System.Windows.Forms.RadioButton
        Me.DefaultUserRadio = New System.Windows.Forms.RadioButton
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.IncludeDisabledChk = New System.Windows.Forms.CheckBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.PrimaryGroupChk = New System.Windows.Forms.CheckBox
        Me.HelpChk = New System.Windows.Forms.CheckBox
        Me.ActionPromptChk = New System.Windows.Forms.CheckBox
        Me.CheckUpdatesChk = New System.Windows.Forms.CheckBox
        Me.GroupBox1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'CancelBtn
        '
        Me.CancelBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelBtn.Location = New System.Drawing.Point(426, 366)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(75, 23)
        Me.CancelBtn.TabIndex = 0
        Me.CancelBtn.Text = "Cancel"
        Me.CancelBtn.UseVisualStyleBackColor = True
        '
        'OKBtn
        '
        Me.OKBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OKBtn.Location = New System.Drawing.Point(345, 366)
        Me.OKBtn.Name = "OKBtn"
        Me.OKBtn.Size = New System.Drawing.Size(75, 23)
        Me.OKBtn.TabIndex = 1
        Me.OKBtn.Text = "OK"
        Me.OKBtn.UseVisualStyleBackColor = True
        '
        'GetDomainAtStartup
        '
        Me.GetDomainAtStartup.AutoSize = True
        Me.GetDomainAtStartup.Location = New System.Drawing.Point(16, 24)
        Me.GetDomainAtStartup.Name = "GetDomainAtStartup"
        Me.GetDomainAtStartup.Size = New System.Drawing.Size(423, 17)
        Me.GetDomainAtStartup.TabIndex = 2
        Me.GetDomainAtStartup.Text = "Automatically select the domain my user account is in when the application launch" & _
            "es"
        Me.GetDomainAtStartup.UseVisualStyleBackColor = True
        '
        'DefaultComputerRadio
        '
        Me.DefaultComputerRadio.AutoSize = True
        Me.DefaultComputerRadio.Location = New System.Drawing.Point(16, 94)
        Me.DefaultComputerRadio.Name = "DefaultComputerRadio"
        Me.DefaultComputerRadio.Size = New System.Drawing.Size(229, 17)
        Me.DefaultComputerRadio.TabIndex = 3
        Me.DefaultComputerRadio.Text = "Default to searching for computer accounts"
        Me.DefaultComputerRadio.UseVisualStyleBackColor = True
        '
        'DefaultUserRadio
        '
        Me.DefaultUserRadio.AutoSize = True
        Me.DefaultUserRadio.Checked = True
        Me.DefaultUserRadio.Location = New System.Drawing.Point(16, 71)
        Me.DefaultUserRadio.Name = "DefaultUserRadio"
        Me.DefaultUserRadio.Size = New System.Drawing.Size(205, 17)
        Me.DefaultUserRadio.TabIndex = 4
        Me.DefaultUserRadio.TabStop = True
        Me.DefaultUserRadio.Text = "Default to searching for user accounts"
        Me.DefaultUserRadio.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.IncludeDisabledChk)
        Me.GroupBox1.Controls.Add(Me.GetDomainAtStartup)
        Me.GroupBox1.Controls.Add(Me.DefaultUserRadio)
        Me.GroupBox1.Controls.Add(Me.DefaultComputerRadio)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 83)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(489, 132)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Defaults"
        '
        'IncludeDisabledChk
        '
        Me.IncludeDisabledChk.AutoSize = True
        Me.IncludeDisabledChk.Location = New System.Drawing.Point(16, 47)
        Me.IncludeDisabledChk.Name = "IncludeDisabledChk"
        Me.IncludeDisabledChk.Size = New System.Drawing.Size(199, 17)
        Me.IncludeDisabledChk.TabIndex = 5
        Me.IncludeDisabledChk.Text = "Include disabled accounts by default"
        Me.IncludeDisabledChk.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 55)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(489, 8)
        Me.GroupBox2.TabIndex = 6
        Me.GroupBox2.TabStop = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(64, 38)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(213, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Configure program defaults and preferences"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = Global.ADTidy.My.Resources.Resources.window_config_48
        Me.PictureBox1.Location = New System.Drawing.Point(10, 8)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 8
        Me.PictureBox1.TabStop = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.CheckUpdatesChk)
        Me.GroupBox3.Controls.Add(Me.PrimaryGroupChk)
        Me.GroupBox3.Controls.Add(Me.HelpChk)
        Me.GroupBox3.Controls.Add(Me.ActionPromptChk)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 228)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(489, 123)
        Me.GroupBox3.TabIndex = 9
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Preferences"
        '
        'PrimaryGroupChk
        '
        Me.PrimaryGroupChk.AutoSize = True
        Me.PrimaryGroupChk.Location = New System.Drawing.Point(16, 47)
        Me.PrimaryGroupChk.Name = "PrimaryGroupChk"
        Me.PrimaryGroupChk.Size = New System.Drawing.Size(352, 17)
        Me.PrimaryGroupChk.TabIndex = 2
        Me.PrimaryGroupChk.Text = "Show primary group warning when removing accounts from all groups"
        Me.PrimaryGroupChk.UseVisualStyleBackColor = True
        '
        'HelpChk
        '
        Me.HelpChk.AutoSize = True
        Me.HelpChk.Location = New System.Drawing.Point(16, 70)
        Me.HelpChk.Name = "HelpChk"
        Me.HelpChk.Size = New System.Drawing.Size(114, 17)
        Me.HelpChk.TabIndex = 1
        Me.HelpChk.Text = "Show help buttons"
        Me.HelpChk.UseVisualStyleBackColor = True
        '
        'ActionPromptChk
        '
        Me.ActionPromptChk.AutoSize = True
        Me.ActionPromptChk.Location = New System.Drawing.Point(16, 24)
        Me.ActionPromptChk.Name = "ActionPromptChk"
        Me.ActionPromptChk.Size = New System.Drawing.Size(252, 17)
        Me.ActionPromptChk.TabIndex = 0
        Me.ActionPromptChk.Text = "Prompt for confirmation when performing actions"
        Me.ActionPromptChk.UseVisualStyleBackColor = True
        '
        'CheckUpdatesChk
        '
        Me.CheckUpdatesChk.AutoSize = True
        Me.CheckUpdatesChk.Location = New System.Drawing.Point(16, 93)
        Me.CheckUpdatesChk.Name = "CheckUpdatesChk"
        Me.CheckUpdatesChk.Size = New System.Drawing.Size(324, 17)
        Me.CheckUpdatesChk.TabIndex = 3
        Me.CheckUpdatesChk.Text = "Check for updates automatically when the application launches"
        Me.CheckUpdatesChk.UseVisualStyleBackColor = True
        '
        'PreferencesForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(513, 401)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.OKBtn)
        Me.Controls.Add(Me.CancelBtn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "PreferencesForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Preferences"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
    Friend WithEvents OKBtn As System.Windows.Forms.Button
    Friend WithEvents GetDomainAtStartup As System.Windows.Forms.CheckBox
    Friend WithEvents DefaultComputerRadio As System.Windows.Forms.RadioButton
    Friend WithEvents DefaultUserRadio As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents IncludeDisabledChk As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents ActionPromptChk As System.Windows.Forms.CheckBox
    Friend WithEvents HelpChk As System.Windows.Forms.CheckBox
    Friend WithEvents PrimaryGroupChk As System.Windows.Forms.CheckBox
    Friend WithEvents CheckUpdatesChk As System.Windows.Forms.CheckBox
End Class
