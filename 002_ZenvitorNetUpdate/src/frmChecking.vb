''' <summary>
''' Shows a localized modal progress dialog during an update check, keeping one shared instance in
''' m_Window. ShowWindow creates the form on first use, resets Canceled and blocks in ShowDialog
''' until CloseWindow closes it. That happens either from the Cancel button, which sets Canceled
''' first, or from other code. Load places the button and centers the form over its owner, and Paint
''' shades the footer. Errors in showing and closing are swallowed.
''' </summary>
Friend Class frmChecking

    Private Shared m_Window As frmChecking = Nothing

    Public Shared Sub ShowWindow()

        Try

            If m_Window Is Nothing Then
                m_Window = New frmChecking
                m_Window.Owner = Updater.OwnerWindow
                If Not Updater.Icon Is Nothing Then m_Window.Icon = Updater.Icon
            End If
            Canceled = False
            ' A local copy is needed because CloseWindow sets m_Window to Nothing while the dialog
            ' is still open.
            Dim window As frmChecking = m_Window
            window.ShowDialog()
            ' CloseWindow only closes it; a closed modal form is disposed here.
            window.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Sub CloseWindow()
        Try
            If Not m_Window Is Nothing Then
                ' Short.MinValue (-32768) moves the form far off the top of the screen as it
                ' closes.
                m_Window.Top = Short.MinValue
                m_Window.Close()
            End If
        Catch ex As Exception
        End Try
        ' This is cleared even when Close throws, so the next ShowWindow builds a fresh form.
        m_Window = Nothing
    End Sub

    Private Sub frmChecking_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = Lang.GetLang("software_update")
        Me.Font = SystemFonts.CaptionFont
        lblChecking.Text = Lang.GetLang("checking_update") & "..."
        buttonCancel.Text = Lang.GetLang("button_cancel")

        buttonCancel.Left = progressbarChecking.Right - buttonCancel.Width
        buttonCancel.Left = Me.ClientSize.Width - buttonCancel.Width - 20
        buttonCancel.Top = Me.ClientSize.Height - buttonCancel.Height - 10

        Me.StartPosition = FormStartPosition.CenterParent
        Me.Left = Owner.Left + (Owner.Width - Me.Width) / 2
        Me.Top = Owner.Top + (Owner.Height - Me.Height) / 2
    End Sub
    Public Shared Property Canceled As Boolean = False
    Private Sub buttonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancel.Click

        Canceled = True
        CloseWindow()
    End Sub

    Private Sub frmChecking_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim g As Graphics = e.Graphics

        Dim btop As Integer = buttonCancel.Top - 10
        Using brush As New SolidBrush(Color.FromArgb(128, 233, 233, 233))
            g.FillRectangle(brush, 0, btop, Me.Width, Me.Height - btop)
        End Using
        Using linePen As New Pen(Color.FromArgb(221, 221, 221))
            g.DrawLine(linePen, 0, btop - 1, Me.Width, btop - 1)
        End Using
        g.DrawLine(System.Drawing.Pens.White, 0, btop, Me.Width, btop)
    End Sub
End Class
