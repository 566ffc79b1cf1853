<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectDCsDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SelectDCsDialog))
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.OKBtn = New System.Windows.Forms.Button()
        Me.LocalDomainRadio = New System.Windows.Forms.RadioButton()
        Me.SpecificRadio = New System.Windows.Forms.RadioButton()
        Me.DCListBox = New System.Windows.Forms.CheckedListBox()
        Me.DCsHelpBtn = New System.Windows.Forms.Button()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.StatusLbl = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ProgBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.SelectAllBtn = New System.Windows.Forms.Button()
        Me.DeselectAllBtn = New System.Windows.Forms.Button()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'CancelBtn
        '
        Me.CancelBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelBtn.Location = New System.Drawing.Point(340, 369)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(75, 23)
        Me.CancelBtn.TabIndex = 4
        Me.CancelBtn.Text = "Cancel"
        Me.CancelBtn.UseVisualStyleBackColor = True
        '
        'OKBtn
        '
        Me.OKBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OKBtn.Location = New System.Drawing.Point(259, 369)
        Me.OKBtn.Name = "OKBtn"
        Me.OKBtn.Size = New System.Drawing.Size(75, 23)
        Me.OKBtn.TabIndex = 3
        Me.OKBtn.Text = "OK"
        Me.OKBtn.UseVisualStyleBackColor = True
        '
        'LocalDomainRadio
        '
        Me.LocalDomainRadio.AutoSize = True
        Me.LocalDomainRadio.Checked = True
        Me.LocalDomainRadio.Location = New System.Drawing.Point(12, 7)
        Me.LocalDomainRadio.Name = "LocalDomainRadio"
        Me.LocalDomainRadio.Size = New System.Drawing.Size(285, 17)
        Me.LocalDomainRadio.TabIndex = 0
        Me.LocalDomainRadio.TabStop = True
        Me.LocalDomainRadio.Text = "Get last logons from all domain controllers in the domain"
        Me.LocalDomainRadio.UseVisualStyleBackColor = True
        '
        'SpecificRadio
        '
        Me.SpecificRadio.AutoSize = True
        Me.SpecificRadio.Location = New System.Drawing.Point(12, 30)
        Me.SpecificRadio.Name = "SpecificRadio"
        Me.SpecificRadio.Size = New System.Drawing.Size(271, 17)
        Me.SpecificRadio.TabIndex = 1
        Me.SpecificRadio.Text = "Get last logons from the following domain controllers:"
        Me.SpecificRadio.UseVisualStyleBackColor = True
        '
        'DCListBox
        '
        Me.DCListBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DCListBox.CheckOnClick = True
        Me.DCListBox.Enabled = False
        Me.DCListBox.FormattingEnabled = True
        Me.DCListBox.Location = New System.Drawing.Point(12, 52)
        Me.DCListBox.Name = "DCListBox"
        Me.DCListBox.Size = New System.Drawing.Size(403, 304)
        Me.DCListBox.TabIndex = 2
        '
        'DCsHelpBtn
        '
        Me.DCsHelpBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DCsHelpBtn.Image = My.Resources.Resources.help_16
        Me.DCsHelpBtn.Location = New System.Drawing.Point(387, 7)
        Me.DCsHelpBtn.Name = "DCsHelpBtn"
        Me.DCsHelpBtn.Size = New System.Drawing.Size(28, 23)
        Me.DCsHelpBtn.TabIndex = 6
        Me.DCsHelpBtn.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLbl, Me.ProgBar})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 402)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(427, 22)
        Me.StatusStrip1.TabIndex = 7
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'StatusLbl
        '
        Me.StatusLbl.Name = "StatusLbl"
        Me.StatusLbl.Size = New System.Drawing.Size(162, 17)
        Me.StatusLbl.Text = "Loading domain controllers..."
        '
        'ProgBar
        '
        Me.ProgBar.MarqueeAnimationSpeed = 60
        Me.ProgBar.Name = "ProgBar"
        Me.ProgBar.Size = New System.Drawing.Size(150, 16)
        Me.ProgBar.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        '
        'SelectAllBtn
        '
        Me.SelectAllBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.SelectAllBtn.Enabled = False
        Me.SelectAllBtn.Location = New System.Drawing.Point(12, 367)
        Me.SelectAllBtn.Name = "SelectAllBtn"
        Me.SelectAllBtn.Size = New System.Drawing.Size(75, 23)
        Me.SelectAllBtn.TabIndex = 8
        Me.SelectAllBtn.Text = "Select All"
        Me.SelectAllBtn.UseVisualStyleBackColor = True
        '
        'DeselectAllBtn
        '
        Me.DeselectAllBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.DeselectAllBtn.Enabled = False
        Me.DeselectAllBtn.Location = New System.Drawing.Point(93, 367)
        Me.DeselectAllBtn.Name = "DeselectAllBtn"
        Me.DeselectAllBtn.Size = New System.Drawing.Size(75, 23)
        Me.DeselectAllBtn.TabIndex = 9
        Me.DeselectAllBtn.Text = "Deselect All"
        Me.DeselectAllBtn.UseVisualStyleBackColor = True
        '
        'SelectDCsDialog
        '
        Me.AcceptButton = Me.OKBtn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelBtn
        Me.ClientSize = New System.Drawing.Size(427, 424)
        Me.Controls.Add(Me.DeselectAllBtn)
        Me.Controls.Add(Me.SelectAllBtn)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.DCsHelpBtn)
        Me.Controls.Add(Me.DCListBox)
        Me.Controls.Add(Me.SpecificRadio)
        Me.Controls.Add(Me.LocalDomainRadio)
        Me.Controls.Add(Me.OKBtn)
        Me.Controls.Add(Me.CancelBtn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "SelectDCsDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Select Domain Controllers"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
    Friend WithEvents OKBtn As System.Windows.Forms.Button
    Friend WithEvents LocalDomainRadio As System.Windows.Forms.RadioButton
    Friend WithEvents SpecificRadio As System.Windows.Forms.RadioButton
    Friend WithEvents DCListBox As System.Windows.Forms.CheckedListBox
    Friend WithEvents DCsHelpBtn As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusLbl As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ProgBar As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents SelectAllBtn As System.Windows.Forms.Button
    Friend WithEvents DeselectAllBtn As System.Windows.Forms.Button
End Class
