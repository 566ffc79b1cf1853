<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExclusionsDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ExclusionsDialog))
        Me.MainImage = New System.Windows.Forms.PictureBox()
        Me.DescriptionLbl = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.PromptLbl = New System.Windows.Forms.Label()
        Me.AccountNameBox = New System.Windows.Forms.TextBox()
        Me.AddBtn = New System.Windows.Forms.Button()
        Me.UsernameListbox = New System.Windows.Forms.ListBox()
        Me.RemoveBtn = New System.Windows.Forms.Button()
        Me.OKBtn = New System.Windows.Forms.Button()
        Me.CancelBtn = New System.Windows.Forms.Button()
        CType(Me.MainImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainImage
        '
        Me.MainImage.Image = Global.ADTidy.My.Resources.Resources.user_zoom_48
        Me.MainImage.Location = New System.Drawing.Point(9, 3)
        Me.MainImage.Name = "MainImage"
        Me.MainImage.Size = New System.Drawing.Size(48, 48)
        Me.MainImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.MainImage.TabIndex = 8
        Me.MainImage.TabStop = False
        '
        'DescriptionLbl
        '
        Me.DescriptionLbl.Location = New System.Drawing.Point(63, 9)
        Me.DescriptionLbl.Name = "DescriptionLbl"
        Me.DescriptionLbl.Size = New System.Drawing.Size(285, 40)
        Me.DescriptionLbl.TabIndex = 7
        Me.DescriptionLbl.Text = "Specify the user accounts that should not be included in your search results"
        Me.DescriptionLbl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(12, 50)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(336, 8)
        Me.GroupBox1.TabIndex = 9
        Me.GroupBox1.TabStop = False
        '
        'PromptLbl
        '
        Me.PromptLbl.AutoSize = True
        Me.PromptLbl.Location = New System.Drawing.Point(9, 72)
        Me.PromptLbl.Name = "PromptLbl"
        Me.PromptLbl.Size = New System.Drawing.Size(58, 13)
        Me.PromptLbl.TabIndex = 6
        Me.PromptLbl.Text = "Username:"
        '
        'AccountNameBox
        '
        Me.AccountNameBox.Location = New System.Drawing.Point(96, 69)
        Me.AccountNameBox.Name = "AccountNameBox"
        Me.AccountNameBox.Size = New System.Drawing.Size(171, 20)
        Me.AccountNameBox.TabIndex = 0
        '
        'AddBtn
        '
        Me.AddBtn.Location = New System.Drawing.Point(273, 67)
        Me.AddBtn.Name = "AddBtn"
        Me.AddBtn.Size = New System.Drawing.Size(75, 23)
        Me.AddBtn.TabIndex = 1
        Me.AddBtn.Text = "Add"
        Me.AddBtn.UseVisualStyleBackColor = True
        '
        'UsernameListbox
        '
        Me.UsernameListbox.FormattingEnabled = True
        Me.UsernameListbox.Location = New System.Drawing.Point(12, 98)
        Me.UsernameListbox.Name = "UsernameListbox"
        Me.UsernameListbox.Size = New System.Drawing.Size(255, 160)
        Me.UsernameListbox.Sorted = True
        Me.UsernameListbox.TabIndex = 2
        '
        'RemoveBtn
        '
        Me.RemoveBtn.Location = New System.Drawing.Point(273, 98)
        Me.RemoveBtn.Name = "RemoveBtn"
        Me.RemoveBtn.Size = New System.Drawing.Size(75, 23)
        Me.RemoveBtn.TabIndex = 3
        Me.RemoveBtn.Text = "Remove"
        Me.RemoveBtn.UseVisualStyleBackColor = True
        '
        'OKBtn
        '
        Me.OKBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OKBtn.Location = New System.Drawing.Point(192, 268)
        Me.OKBtn.Name = "OKBtn"
        Me.OKBtn.Size = New System.Drawing.Size(75, 23)
        Me.OKBtn.TabIndex = 4
        Me.OKBtn.Text = "OK"
        Me.OKBtn.UseVisualStyleBackColor = True
        '
        'CancelBtn
        '
        Me.CancelBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelBtn.Location = New System.Drawing.Point(273, 268)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(75, 23)
        Me.CancelBtn.TabIndex = 5
        Me.CancelBtn.Text = "Cancel"
        Me.CancelBtn.UseVisualStyleBackColor = True
        '
        'ExclusionsDialog
        '
        Me.AcceptButton = Me.AddBtn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelBtn
        Me.ClientSize = New System.Drawing.Size(360, 303)
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.OKBtn)
        Me.Controls.Add(Me.RemoveBtn)
        Me.Controls.Add(Me.UsernameListbox)
        Me.Controls.Add(Me.AddBtn)
        Me.Controls.Add(Me.AccountNameBox)
        Me.Controls.Add(Me.PromptLbl)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.DescriptionLbl)
        Me.Controls.Add(Me.MainImage)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "ExclusionsDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Exclude Accounts"
        CType(Me.MainImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainImage As System.Windows.Forms.PictureBox
    Friend WithEvents DescriptionLbl As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents PromptLbl As System.Windows.Forms.Label
    Friend WithEvents AccountNameBox As System.Windows.Forms.TextBox
    Friend WithEvents AddBtn As System.Windows.Forms.Button
    Friend WithEvents UsernameListbox As System.Windows.Forms.ListBox
    Friend WithEvents RemoveBtn As System.Windows.Forms.Button
    Friend WithEvents OKBtn As System.Windows.Forms.Button
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
End Class
