<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUpdate
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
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

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.labelReleaseNotes = New System.Windows.Forms.Label()
        Me.labelDescription = New System.Windows.Forms.Label()
        Me.labelUpdate = New System.Windows.Forms.Label()
        Me.webBrowser = New System.Windows.Forms.WebBrowser()
        Me.pictureBoxIcon = New System.Windows.Forms.PictureBox()
        Me.buttonUpdate = New System.Windows.Forms.Button()
        Me.buttonSkip = New System.Windows.Forms.Button()
        Me.buttonRemindLater = New System.Windows.Forms.Button()
        CType(Me.pictureBoxIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'labelReleaseNotes
        '
        Me.labelReleaseNotes.AutoSize = True
        Me.labelReleaseNotes.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.labelReleaseNotes.Location = New System.Drawing.Point(27, 112)
        Me.labelReleaseNotes.Name = "labelReleaseNotes"
        Me.labelReleaseNotes.Size = New System.Drawing.Size(83, 13)
        Me.labelReleaseNotes.TabIndex = 15
        Me.labelReleaseNotes.Text = "Release Notes :"
        '
        'labelDescription
        '
        Me.labelDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labelDescription.AutoEllipsis = True
        Me.labelDescription.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.labelDescription.Location = New System.Drawing.Point(108, 53)
        Me.labelDescription.Name = "labelDescription"
        Me.labelDescription.Size = New System.Drawing.Size(453, 46)
        Me.labelDescription.TabIndex = 14
        Me.labelDescription.Text = "{0} {1} is now available. You have version {2} installed. Would you like to down" & _
            "load it now?"
        '
        'labelUpdate
        '
        Me.labelUpdate.AutoSize = True
        Me.labelUpdate.ForeColor = System.Drawing.Color.Blue
        Me.labelUpdate.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.labelUpdate.Location = New System.Drawing.Point(108, 22)
        Me.labelUpdate.Name = "labelUpdate"
        Me.labelUpdate.Size = New System.Drawing.Size(161, 13)
        Me.labelUpdate.TabIndex = 13
        Me.labelUpdate.Text = "A new version of {0} is available!"
        '
        'webBrowser
        '
        Me.webBrowser.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.webBrowser.IsWebBrowserContextMenuEnabled = False
        Me.webBrowser.Location = New System.Drawing.Point(27, 141)
        Me.webBrowser.Margin = New System.Windows.Forms.Padding(2)
        Me.webBrowser.MinimumSize = New System.Drawing.Size(23, 23)
        Me.webBrowser.Name = "webBrowser"
        Me.webBrowser.ScriptErrorsSuppressed = True
        Me.webBrowser.Size = New System.Drawing.Size(535, 263)
        Me.webBrowser.TabIndex = 9
        Me.webBrowser.WebBrowserShortcutsEnabled = False
        '
        'pictureBoxIcon
        '
        Me.pictureBoxIcon.Image = My.Resources.Resources.update_icon
        Me.pictureBoxIcon.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.pictureBoxIcon.Location = New System.Drawing.Point(16, 12)
        Me.pictureBoxIcon.Name = "pictureBoxIcon"
        Me.pictureBoxIcon.Size = New System.Drawing.Size(70, 66)
        Me.pictureBoxIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pictureBoxIcon.TabIndex = 16
        Me.pictureBoxIcon.TabStop = False
        '
        'buttonUpdate
        '
        Me.buttonUpdate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonUpdate.AutoSize = True
        Me.buttonUpdate.Image = My.Resources.Resources.download
        Me.buttonUpdate.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.buttonUpdate.Location = New System.Drawing.Point(443, 422)
        Me.buttonUpdate.Margin = New System.Windows.Forms.Padding(2)
        Me.buttonUpdate.Name = "buttonUpdate"
        Me.buttonUpdate.Size = New System.Drawing.Size(120, 28)
        Me.buttonUpdate.TabIndex = 11
        Me.buttonUpdate.Text = "Update"
        Me.buttonUpdate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.buttonUpdate.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.buttonUpdate.UseVisualStyleBackColor = True
        '
        'buttonSkip
        '
        Me.buttonSkip.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.buttonSkip.AutoSize = True
        Me.buttonSkip.Image = My.Resources.Resources.hand_point
        Me.buttonSkip.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.buttonSkip.Location = New System.Drawing.Point(27, 422)
        Me.buttonSkip.Margin = New System.Windows.Forms.Padding(2)
        Me.buttonSkip.Name = "buttonSkip"
        Me.buttonSkip.Size = New System.Drawing.Size(120, 28)
        Me.buttonSkip.TabIndex = 10
        Me.buttonSkip.Text = "Skip this version"
        Me.buttonSkip.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.buttonSkip.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.buttonSkip.UseVisualStyleBackColor = True
        '
        'buttonRemindLater
        '
        Me.buttonRemindLater.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.buttonRemindLater.AutoSize = True
        Me.buttonRemindLater.Image = My.Resources.Resources.clock_go
        Me.buttonRemindLater.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.buttonRemindLater.Location = New System.Drawing.Point(149, 422)
        Me.buttonRemindLater.Margin = New System.Windows.Forms.Padding(2)
        Me.buttonRemindLater.Name = "buttonRemindLater"
        Me.buttonRemindLater.Size = New System.Drawing.Size(120, 28)
        Me.buttonRemindLater.TabIndex = 12
        Me.buttonRemindLater.Text = "Remind me later"
        Me.buttonRemindLater.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.buttonRemindLater.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.buttonRemindLater.UseVisualStyleBackColor = True
        '
        'frmUpdate
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(584, 461)
        Me.Controls.Add(Me.pictureBoxIcon)
        Me.Controls.Add(Me.labelReleaseNotes)
        Me.Controls.Add(Me.labelDescription)
        Me.Controls.Add(Me.labelUpdate)
        Me.Controls.Add(Me.webBrowser)
        Me.Controls.Add(Me.buttonUpdate)
        Me.Controls.Add(Me.buttonSkip)
        Me.Controls.Add(Me.buttonRemindLater)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(600, 400)
        Me.Name = "frmUpdate"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Software Update"
        CType(Me.pictureBoxIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents pictureBoxIcon As System.Windows.Forms.PictureBox
    Private WithEvents labelReleaseNotes As System.Windows.Forms.Label
    Private WithEvents labelDescription As System.Windows.Forms.Label
    Private WithEvents labelUpdate As System.Windows.Forms.Label
    Private WithEvents webBrowser As System.Windows.Forms.WebBrowser
    Private WithEvents buttonUpdate As System.Windows.Forms.Button
    Private WithEvents buttonSkip As System.Windows.Forms.Button
    Private WithEvents buttonRemindLater As System.Windows.Forms.Button

End Class
