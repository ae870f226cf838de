Imports System.IO
Imports System.Xml
Friend Class frmUpdate

    ''' <summary>
    ''' Holds the one live dialog; ShowWindow clears it after the dialog closes, so each later call
    ''' builds a new form.
    ''' </summary>
    Private Shared m_Window As frmUpdate = Nothing
    ''' <summary>
    ''' Set by ShowWindow before the dialog is shown, because the Load handler and every button
    ''' handler read the update details from here.
    ''' </summary>
    Private Shared m_UpdateInfo As UpdateInfo = Nothing

    ''' <summary>
    ''' Shows the dialog modally and disposes it once it closes, returning True; any exception
    ''' during creation or display is swallowed and yields False instead.
    ''' </summary>
    Public Shared Function ShowWindow(ByVal uInfo As UpdateInfo) As Boolean
        m_UpdateInfo = uInfo
        Try
            If m_Window Is Nothing Then
                m_Window = New frmUpdate
                ' The owner matters beyond modality: the Load handler centers the form on it by
                ' hand.
                m_Window.Owner = Updater.OwnerWindow
                If Updater.Icon IsNot Nothing Then
                    m_Window.Icon = Updater.Icon
                End If
            End If
            m_Window.ShowDialog()
            m_Window.Dispose()
            m_Window = Nothing
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Localizes all captions, then lays out the controls relative to the client area; any failure
    ''' is swallowed, so the form still opens with whatever was set so far.
    ''' </summary>
    Private Sub frmUpdate_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        Me.Text = Lang.GetLang("software_update")
        Me.Font = SystemFonts.CaptionFont
        labelUpdate.Font = New Font(SystemFonts.CaptionFont.FontFamily, SystemFonts.CaptionFont.Size, FontStyle.Bold)
        Try
            labelUpdate.Text = String.Format(Lang.GetLang("new_version_title"), m_UpdateInfo.ProductName) & " ( V" & m_UpdateInfo.AvalibleVersion.ToString() & " )"
            Dim oldVersion As String = Utils.GetVer(m_UpdateInfo.InstalledVersion)
            labelDescription.Text = String.Format(Lang.GetLang("new_version_desc"), oldVersion)
            labelReleaseNotes.Text = Lang.GetLang("release_notes") & ":"
            buttonUpdate.Text = Lang.GetLang("button_update")
            buttonRemindLater.Text = Lang.GetLang("button_remind_later")
            buttonSkip.Text = Lang.GetLang("button_skip_verion")

            ' Anchors the update button 20 px from the right and 10 px from the bottom, e.g.
            ' client width 500 and button width 90 give Left 390; the other buttons line up with
            ' its Top.
            buttonUpdate.Left = Me.ClientSize.Width - buttonUpdate.Width - 20
            buttonUpdate.Top = Me.ClientSize.Height - buttonUpdate.Height - 10

            buttonSkip.Left = 20
            buttonSkip.Top = buttonUpdate.Top
            buttonRemindLater.Top = buttonUpdate.Top
            buttonRemindLater.Left = buttonSkip.Right + 10
            webBrowser.DocumentText = m_UpdateInfo.Changelog
            webBrowser.Top = labelReleaseNotes.Bottom
            webBrowser.Left = 20
            ' Makes the release-notes browser span from the left margin to the update button's
            ' right edge.
            webBrowser.Width = buttonUpdate.Right - webBrowser.Left
            ' Fills the height between the release-notes label and a 25 px gap above the buttons.
            webBrowser.Height = buttonUpdate.Top - 25 - webBrowser.Top


            ' Widens the form when the title label would be clipped, and raises the minimum width
            ' so resizing cannot clip it again.
            If labelUpdate.Right + 30 > Me.Width Then
                Me.Width = labelUpdate.Right + 30
                Me.MinimumSize = New Size(Me.Width, Me.MinimumSize.Height)
            End If
            m_Window.StartPosition = FormStartPosition.CenterParent
            ' Centers over the owner manually, e.g. owner Left 100 and Width 800 with a 500-wide
            ' form gives Left 100 + 150 = 250.
            Me.Left = Me.Owner.Left + (Me.Owner.Width - Me.Width) / 2
            Me.Top = Me.Owner.Top + (Me.Owner.Height - Me.Height) / 2
        Catch ex As Exception
        End Try

    End Sub

    Private Sub buttonSkip_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonSkip.Click
        ' The version is repeated in the confirmation so the user sees exactly which release will
        ' be skipped.
        Dim msg As String = Lang.GetLang("confirm_skip_version") & " (V " & m_UpdateInfo.AvalibleVersion.ToString() & " )"
        If MsgBox(msg, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Lang.GetLang("software_update")) = MsgBoxResult.Yes Then
            Updater.SkipAvalibleVersion()
            Me.Close()
        End If
    End Sub

    Private Sub buttonRemindLater_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonRemindLater.Click
        Updater.ReminderLater()
        Me.Close()
    End Sub

    Private Sub buttonUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonUpdate.Click
        StartUpdate()
    End Sub

    ''' <summary>
    ''' Serializes the update details and the current translation table into an XML file in the temp
    ''' folder, then hands that file to the external updater; the form closes whether or not this
    ''' succeeded.
    ''' </summary>
    Private Sub StartUpdate()

        Try
            ' The file name comes from the product hash, so a later run for the same product
            ' overwrites the same file.
            Dim xmlPath As String = Path.Combine(Path.GetTempPath(), String.Format("{0}.xml", Utils.GetProductHash()))
            Dim xmlDoc As New XmlDocument()
            Dim xmlDecl As XmlDeclaration = xmlDoc.CreateXmlDeclaration("1.0", "utf-8", "yes")
            xmlDoc.AppendChild(xmlDecl)
            Dim xmlRoot As XmlElement = xmlDoc.CreateElement("Zenvitor")
            xmlDoc.AppendChild(xmlRoot)

            Dim updateNode As XmlNode = xmlDoc.CreateNode(XmlNodeType.Element, "Update", "")
            Dim langNode As XmlNode = xmlDoc.CreateNode(XmlNodeType.Element, "Lang", "")
            'update
            CreateNode(xmlDoc, updateNode, "ProductName", m_UpdateInfo.ProductName)
            CreateNode(xmlDoc, updateNode, "ExecutablePath", m_UpdateInfo.ExecutablePath)
            ' The download URL and advertisement text are Base64-encoded before being written,
            ' unlike the other fields.
            CreateNode(xmlDoc, updateNode, "DownloadURL", Utils.Base64.Encoder(m_UpdateInfo.DownloadURL))
            CreateNode(xmlDoc, updateNode, "MD5", m_UpdateInfo.MD5)
            CreateNode(xmlDoc, updateNode, "AvalibleVersion", m_UpdateInfo.AvalibleVersion.ToString())
            CreateNode(xmlDoc, updateNode, "InstalledVersion", m_UpdateInfo.InstalledVersion.ToString())
            CreateNode(xmlDoc, updateNode, "FullUpdate", m_UpdateInfo.FullUpdate)
            CreateNode(xmlDoc, updateNode, "InstallType", m_UpdateInfo.InstallType)
            CreateNode(xmlDoc, updateNode, "DisplayLanguageName", m_UpdateInfo.DisplayLanguageName)
            CreateNode(xmlDoc, updateNode, "DisplayLanguageCode", m_UpdateInfo.DisplayLanguageCode)
            CreateNode(xmlDoc, updateNode, "Advertisement", Utils.Base64.Encoder(m_UpdateInfo.Advertisement))

            'lang
            For Each entry As DictionaryEntry In Lang.LangHashTable
                ' Each translation becomes an item element with its key in a name attribute, so
                ' the updater can show the same language.
                Dim item As XmlElement = xmlDoc.CreateElement("item")
                item.InnerText = entry.Value
                item.SetAttribute("name", entry.Key)
                langNode.AppendChild(item)
            Next

            xmlRoot.AppendChild(updateNode)
            xmlRoot.AppendChild(langNode)

            ' Written to disk before launching, because the updater only receives the file path.
            xmlDoc.Save(xmlPath)

            launchUpdater(xmlPath)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Lang.GetLang("software_update"))
        End Try
        Me.Close()

    End Sub

    ''' <summary>
    ''' Adds a child element without a namespace; assigning InnerText lets the XML writer escape any
    ''' special characters in the value.
    ''' </summary>
    Public Sub CreateNode(ByVal xmlDoc As XmlDocument, ByVal parentNode As XmlNode, ByVal name As String, ByVal value As String)
        Dim xn As XmlNode = xmlDoc.CreateNode(XmlNodeType.Element, name, Nothing)
        xn.InnerText = value
        parentNode.AppendChild(xn)
    End Sub

    ''' <summary>
    ''' Copies the embedded updater executable into the temp folder, then starts it with the XML
    ''' path as its argument.
    ''' </summary>
    Private Sub launchUpdater(ByVal xmlfile As String)
        Try
            Dim files() As String = New String() {"ZenvitorAutoUpdater.exe"}

            For Each fileName As String In files
                Dim tempFile As String = Path.Combine(Path.GetTempPath(), fileName)
                Using tmpFS As Stream = Utils.GetResource(fileName)
                    If tmpFS IsNot Nothing Then
                        ' The buffer is sized to the whole resource length and filled with a
                        ' single Read call.
                        Dim tmpFSArray() As Byte = New Byte(tmpFS.Length - 1) {}
                        tmpFS.Read(tmpFSArray, 0, tmpFS.Length)
                        File.WriteAllBytes(tempFile, tmpFSArray)
                    End If
                End Using
            Next
            ' The XML path is wrapped in quotes so a temp path containing spaces arrives as one
            ' argument.
            System.Diagnostics.Process.Start(Path.Combine(Path.GetTempPath(), files(0)), """" & xmlfile & """")
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Lang.GetLang("software_update"))
        End Try
    End Sub

    ''' <summary>
    ''' Paints a footer band behind the buttons: a half-transparent light gray fill from 10 px above
    ''' them to the bottom edge, topped by a gray line and then a white line just below it.
    ''' </summary>
    Private Sub frmUpdate_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim g As Graphics = e.Graphics
        Dim lineYPoint As Integer = buttonUpdate.Top - 10
        Using brush As SolidBrush = New SolidBrush(Color.FromArgb(128, 233, 233, 233))
            g.FillRectangle(brush, 0, lineYPoint, Me.Width, Me.Height - lineYPoint)
        End Using
        Using linePen As Pen = New Pen(Color.FromArgb(221, 221, 221))
            g.DrawLine(linePen, 0, lineYPoint - 1, Me.Width, lineYPoint - 1)
        End Using
        g.DrawLine(Pens.White, 0, lineYPoint, Me.Width, lineYPoint)
    End Sub
End Class
