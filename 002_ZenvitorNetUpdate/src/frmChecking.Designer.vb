<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChecking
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
        Me.lblChecking = New System.Windows.Forms.Label()
        Me.progressbarChecking = New System.Windows.Forms.ProgressBar()
        Me.buttonCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblChecking
        '
        Me.lblChecking.AutoSize = True
        Me.lblChecking.Location = New System.Drawing.Point(27, 26)
        Me.lblChecking.Name = "lblChecking"
        Me.lblChecking.Size = New System.Drawing.Size(117, 13)
        Me.lblChecking.TabIndex = 0
        Me.lblChecking.Text = "Checking for updates..."
        '
        'progressbarChecking
        '
        Me.progressbarChecking.Location = New System.Drawing.Point(31, 64)
        Me.progressbarChecking.MarqueeAnimationSpeed = 10
        Me.progressbarChecking.Name = "progressbarChecking"
        Me.progressbarChecking.Size = New System.Drawing.Size(473, 23)
        Me.progressbarChecking.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.progressbarChecking.TabIndex = 1
        '
        'buttonCancel
        '
        Me.buttonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonCancel.AutoSize = True
        Me.buttonCancel.Image = Global.Zenvitor.Net.Update.My.Resources.Resources.cancel16
        Me.buttonCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.buttonCancel.Location = New System.Drawing.Point(384, 118)
        Me.buttonCancel.Margin = New System.Windows.Forms.Padding(2)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.Size = New System.Drawing.Size(120, 28)
        Me.buttonCancel.TabIndex = 12
        Me.buttonCancel.Text = "Cancel"
        Me.buttonCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.buttonCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.buttonCancel.UseVisualStyleBackColor = True
        '
        'frmChecking
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(538, 166)
        Me.Controls.Add(Me.buttonCancel)
        Me.Controls.Add(Me.progressbarChecking)
        Me.Controls.Add(Me.lblChecking)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmChecking"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmChecking"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblChecking As System.Windows.Forms.Label
    Friend WithEvents progressbarChecking As System.Windows.Forms.ProgressBar
    Private WithEvents buttonCancel As System.Windows.Forms.Button
End Class
