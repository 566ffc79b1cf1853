<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StringEntryForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(StringEntryForm))
        Me.OKBtn = New System.Windows.Forms.Button()
        Me.PromptLbl = New System.Windows.Forms.Label()
        Me.ParameterBox = New System.Windows.Forms.TextBox()
        Me.DescriptionLbl = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.VariablesBtn = New System.Windows.Forms.Button()
        Me.MainImage = New System.Windows.Forms.PictureBox()
        CType(Me.MainImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'OKBtn
        '
        Me.OKBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OKBtn.Location = New System.Drawing.Point(281, 112)
        Me.OKBtn.Name = "OKBtn"
        Me.OKBtn.Size = New System.Drawing.Size(75, 23)
        Me.OKBtn.TabIndex = 1
        Me.OKBtn.Text = "OK"
        Me.OKBtn.UseVisualStyleBackColor = True
        '
        'PromptLbl
        '
        Me.PromptLbl.AutoSize = True
        Me.PromptLbl.Location = New System.Drawing.Point(8, 75)
        Me.PromptLbl.Name = "PromptLbl"
        Me.PromptLbl.Size = New System.Drawing.Size(63, 13)
        Me.PromptLbl.TabIndex = 1
        Me.PromptLbl.Text = "Description:"
        '
        'ParameterBox
        '
        Me.ParameterBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ParameterBox.Location = New System.Drawing.Point(73, 72)
        Me.ParameterBox.Name = "ParameterBox"
        Me.ParameterBox.Size = New System.Drawing.Size(365, 20)
        Me.ParameterBox.TabIndex = 0
        '
        'DescriptionLbl
        '
        Me.DescriptionLbl.AutoSize = True
        Me.DescriptionLbl.Location = New System.Drawing.Point(58, 36)
        Me.DescriptionLbl.Name = "DescriptionLbl"
        Me.DescriptionLbl.Size = New System.Drawing.Size(375, 13)
        Me.DescriptionLbl.TabIndex = 3
        Me.DescriptionLbl.Text = "Specify the new description that you would like the selected accounts to have"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 50)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(426, 8)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        '
        'CancelBtn
        '
        Me.CancelBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelBtn.Location = New System.Drawing.Point(362, 112)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(75, 23)
        Me.CancelBtn.TabIndex = 2
        Me.CancelBtn.Text = "Cancel"
        Me.CancelBtn.UseVisualStyleBackColor = True
        '
        'VariablesBtn
        '
        Me.VariablesBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.VariablesBtn.Image = My.Resources.Resources.info_16
        Me.VariablesBtn.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.VariablesBtn.Location = New System.Drawing.Point(9, 112)
        Me.VariablesBtn.Name = "VariablesBtn"
        Me.VariablesBtn.Size = New System.Drawing.Size(83, 23)
        Me.VariablesBtn.TabIndex = 6
        Me.VariablesBtn.Text = "Variables"
        Me.VariablesBtn.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.VariablesBtn.UseVisualStyleBackColor = True
        Me.VariablesBtn.Visible = False
        '
        'MainImage
        '
        Me.MainImage.Image = My.Resources.Resources.monitor_write_48
        Me.MainImage.Location = New System.Drawing.Point(9, 3)
        Me.MainImage.Name = "MainImage"
        Me.MainImage.Size = New System.Drawing.Size(48, 48)
        Me.MainImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.MainImage.TabIndex = 5
        Me.MainImage.TabStop = False
        '
        'StringEntryForm
        '
        Me.AcceptButton = Me.OKBtn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelBtn
        Me.ClientSize = New System.Drawing.Size(449, 147)
        Me.Controls.Add(Me.VariablesBtn)
        Me.Controls.Add(Me.MainImage)
        Me.Controls.Add(Me.ParameterBox)
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.DescriptionLbl)
        Me.Controls.Add(Me.PromptLbl)
        Me.Controls.Add(Me.OKBtn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "StringEntryForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Specify Account Description"
        CType(Me.MainImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OKBtn As System.Windows.Forms.Button
    Friend WithEvents PromptLbl As System.Windows.Forms.Label
    Friend WithEvents ParameterBox As System.Windows.Forms.TextBox
    Friend WithEvents DescriptionLbl As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
    Friend WithEvents MainImage As System.Windows.Forms.PictureBox
    Friend WithEvents VariablesBtn As System.Windows.Forms.Button
End Class
