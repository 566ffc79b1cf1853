<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CredentialsDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CredentialsDialog))
        Me.CancelBtn = New System.Windows.Forms.Button
        Me.OKBtn = New System.Windows.Forms.Button
        Me.PassLbl = New System.Windows.Forms.Label
        Me.UserLbl = New System.Windows.Forms.Label
        Me.DescriptionLbl = New System.Windows.Forms.Label
        Me.CurrentUserRadio = New System.Windows.Forms.RadioButton
        Me.AlternateUserRadio = New System.Windows.Forms.RadioButton
        Me.UsernameBox = New System.Windows.Forms.TextBox
        Me.PasswordBox = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CancelBtn
        '
        Me.CancelBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelBtn.Location = New System.Drawing.Point(314, 200)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(75, 23)
        Me.CancelBtn.TabIndex = 5
        Me.CancelBtn.Text = "Cancel"
        Me.CancelBtn.UseVisualStyleBackColor = True
        '
        'OKBtn
        '
        Me.OKBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OKBtn.Enabled = False
        Me.OKBtn.Location = New System.Drawing.Point(233, 200)
        Me.OKBtn.Name = "OKBtn"
        Me.OKBtn.Size = New System.Drawing.Size(75, 23)
        Me.OKBtn.TabIndex = 4
        Me.OKBtn.Text = "OK"
        Me.OKBtn.UseVisualStyleBackColor = True
        '
        'PassLbl
        '
        Me.PassLbl.AutoSize = True
        Me.PassLbl.Location = New System.Drawing.Point(35, 161)
        Me.PassLbl.Name = "PassLbl"
        Me.PassLbl.Size = New System.Drawing.Size(56, 13)
        Me.PassLbl.TabIndex = 2
        Me.PassLbl.Text = "Password:"
        '
        'UserLbl
        '
        Me.UserLbl.AutoSize = True
        Me.UserLbl.Location = New System.Drawing.Point(35, 132)
        Me.UserLbl.Name = "UserLbl"
        Me.UserLbl.Size = New System.Drawing.Size(58, 13)
        Me.UserLbl.TabIndex = 3
        Me.UserLbl.Text = "Username:"
        '
        'DescriptionLbl
        '
        Me.DescriptionLbl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DescriptionLbl.Location = New System.Drawing.Point(70, 17)
        Me.DescriptionLbl.Name = "DescriptionLbl"
        Me.DescriptionLbl.Size = New System.Drawing.Size(313, 42)
        Me.DescriptionLbl.TabIndex = 4
        Me.DescriptionLbl.Text = "If the user account that this application is running as does not have the necessa" & _
            "ry permissions to access the domain that you would like to search, you can enter" & _
            " alternate credentials below"
        '
        'CurrentUserRadio
        '
        Me.CurrentUserRadio.AutoSize = True
        Me.CurrentUserRadio.Checked = True
        Me.CurrentUserRadio.Location = New System.Drawing.Point(15, 79)
        Me.CurrentUserRadio.Name = "CurrentUserRadio"
        Me.CurrentUserRadio.Size = New System.Drawing.Size(329, 17)
        Me.CurrentUserRadio.TabIndex = 0
        Me.CurrentUserRadio.TabStop = True
        Me.CurrentUserRadio.Text = "Connect to the domain as the user that is running this application"
        Me.CurrentUserRadio.UseVisualStyleBackColor = True
        '
        'AlternateUserRadio
        '
        Me.AlternateUserRadio.AutoSize = True
        Me.AlternateUserRadio.Location = New System.Drawing.Point(15, 102)
        Me.AlternateUserRadio.Name = "AlternateUserRadio"
        Me.AlternateUserRadio.Size = New System.Drawing.Size(212, 17)
        Me.AlternateUserRadio.TabIndex = 1
        Me.AlternateUserRadio.Text = "Connect using the following credentials:"
        Me.AlternateUserRadio.UseVisualStyleBackColor = True
        '
        'UsernameBox
        '
        Me.UsernameBox.Location = New System.Drawing.Point(99, 129)
        Me.UsernameBox.Name = "UsernameBox"
        Me.UsernameBox.Size = New System.Drawing.Size(206, 20)
        Me.UsernameBox.TabIndex = 2
        '
        'PasswordBox
        '
        Me.PasswordBox.Location = New System.Drawing.Point(99, 158)
        Me.PasswordBox.Name = "PasswordBox"
        Me.PasswordBox.Size = New System.Drawing.Size(206, 20)
        Me.PasswordBox.TabIndex = 3
        Me.PasswordBox.UseSystemPasswordChar = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 58)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(377, 8)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.lock_48
        Me.PictureBox1.Location = New System.Drawing.Point(12, 9)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 11
        Me.PictureBox1.TabStop = False
        '
        'CredentialsDialog
        '
        Me.AcceptButton = Me.OKBtn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelBtn
        Me.ClientSize = New System.Drawing.Size(401, 235)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.PasswordBox)
        Me.Controls.Add(Me.UsernameBox)
        Me.Controls.Add(Me.AlternateUserRadio)
        Me.Controls.Add(Me.CurrentUserRadio)
        Me.Controls.Add(Me.DescriptionLbl)
        Me.Controls.Add(Me.UserLbl)
        Me.Controls.Add(Me.PassLbl)
        Me.Controls.Add(Me.OKBtn)
        Me.Controls.Add(Me.CancelBtn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "CredentialsDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Enter Active Directory Credentials"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
    Friend WithEvents OKBtn As System.Windows.Forms.Button
    Friend WithEvents PassLbl As System.Windows.Forms.Label
    Friend WithEvents UserLbl As System.Windows.Forms.Label
    Friend WithEvents DescriptionLbl As System.Windows.Forms.Label
    Friend WithEvents CurrentUserRadio As System.Windows.Forms.RadioButton
    Friend WithEvents AlternateUserRadio As System.Windows.Forms.RadioButton
    Friend WithEvents UsernameBox As System.Windows.Forms.TextBox
    Friend WithEvents PasswordBox As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
End Class
