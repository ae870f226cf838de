''' <summary>
''' Shows a modal message giving the installed product name and version from an UpdateInfo, with an
''' OK button that closes it. ShowWindow stores the UpdateInfo in a shared field before showing,
''' because the Load handler reads it from there. Afterwards it disposes and clears the form, so
''' each call builds a new one. If showing throws, the same text goes through MsgBox, run on the
''' owner window's thread via Invoke. Layout and footer painting match frmChecking.
''' </summary>
Public Class frmMessagebox

    Private Shared m_Window As frmMessagebox = Nothing
    Private Shared m_UpdateInfo As UpdateInfo = Nothing

    Public Shared Sub ShowWindow(ByVal uInfo As UpdateInfo)
        m_UpdateInfo = uInfo
        Try

            If m_Window Is Nothing Then
                m_Window = New frmMessagebox
                m_Window.Owner = Updater.OwnerWindow
                If Not Updater.Icon Is Nothing Then m_Window.Icon = Updater.Icon
            End If
            m_Window.ShowDialog()
            m_Window.Dispose()
            m_Window = Nothing
        Catch ex As Exception
            Dim msg = Lang.GetLang("current_version") & String.Format(" ({0} V{1})", m_UpdateInfo.ProductName, Utils.GetVer(m_UpdateInfo.InstalledVersion))
            Updater.OwnerWindow.Invoke(Sub() MsgBox(msg, MsgBoxStyle.Information, Lang.GetLang("software_update")))
        End Try
    End Sub

    Private Sub frmMessagebox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Font = SystemFonts.CaptionFont
        Me.Text = Lang.GetLang("software_update")


        btnOK.Text = Lang.GetLang("button_ok")

        btnOK.Left = Me.ClientSize.Width - btnOK.Width - 20
        btnOK.Top = Me.ClientSize.Height - btnOK.Height - 10
        Dim txt As String = Lang.GetLang("current_version") & vbCrLf & String.Format("{0} V{1}", m_UpdateInfo.ProductName, Utils.GetVer(m_UpdateInfo.InstalledVersion))
        lblContent.Text = txt

        ' Centers the form over its owner; for owner Left 100, Width 800 and form Width 300 this
        ' gives 100 + 250 = 350.
        Me.Left = Owner.Left + (Owner.Width - Me.Width) / 2
        Me.Top = Owner.Top + (Owner.Height - Me.Height) / 2
    End Sub


    Private Sub frmMessagebox_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim g As Graphics = e.Graphics

        Dim btop As Integer = btnOK.Top - 10
        Using brush As New SolidBrush(Color.FromArgb(128, 233, 233, 233))
            g.FillRectangle(brush, 0, btop, Me.Width, Me.Height - btop)
        End Using
        Using linePen As New Pen(Color.FromArgb(221, 221, 221))
            g.DrawLine(linePen, 0, btop - 1, Me.Width, btop - 1)
        End Using
        g.DrawLine(System.Drawing.Pens.White, 0, btop, Me.Width, btop)
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

End Class
