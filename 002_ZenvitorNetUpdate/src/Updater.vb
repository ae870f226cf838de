Imports System.Net
Imports Microsoft.Win32

''' <summary>
''' Reads the update file at AppCastURL on a background thread and shows the update dialogs.
''' The skipped version and the remind-later time are kept in the current user's registry.
''' </summary>
Public Class Updater

    ''' <summary>
    ''' Raised on the owner window's thread with what the check found, or Nothing when the update
    ''' file could not be read.
    ''' </summary>
    Public Shared Event CheckForUpdateEvent(ByVal args As UpdateInfo)

    Public Shared Property OwnerWindow As Control
    Public Shared Property Icon As Icon
    Public Shared Property AppCastURL As String = ""
    Public Shared Property IsChecking As Boolean
    Public Shared Property IsAutoCheck As Boolean

    ''' <summary>
    ''' How long "Remind me later" holds back automatic checks.
    ''' </summary>
    Public Shared Property RemindLaterDays As Integer = 2

    Private Shared ReadOnly Property SettingsKey As String
        Get
            Return "Software\" & Application.ProductName & "\AutoUpdater"
        End Get
    End Property

    Private Shared Function ReadSetting(ByVal name As String) As String
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(SettingsKey)
            If key Is Nothing Then Return ""
            Return CStr(key.GetValue(name, ""))
        End Using
    End Function

    Private Shared Sub WriteSetting(ByVal name As String, ByVal value As String)
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(SettingsKey)
            key.SetValue(name, value)
        End Using
    End Sub

    Private Shared m_Current As UpdateInfo

    ''' <summary>
    ''' Later checks no longer offer the version of the check shown last.
    ''' </summary>
    Public Shared Sub SkipAvalibleVersion()
        If m_Current IsNot Nothing Then WriteSetting("SkipVersion", m_Current.AvalibleVersion.ToString())
    End Sub

    ''' <summary>
    ''' Automatic checks wait RemindLaterDays, unless Start is told to ignore it.
    ''' </summary>
    Public Shared Sub ReminderLater()
        WriteSetting("RemindLater", Now.AddDays(RemindLaterDays).ToString("o"))
    End Sub

    Public Shared Function IsRemindLaterDue() As Boolean
        Dim until As Date
        Return Date.TryParse(ReadSetting("RemindLater"), Nothing, Globalization.DateTimeStyles.RoundtripKind, until) AndAlso until > Now
    End Function

    ''' <summary>
    ''' Nothing when the file can't be read or is not an update file.
    ''' </summary>
    Public Shared Function ReadUpdateInfo() As UpdateInfo
        Try
            Using client As New WebClient()
                client.Proxy = Nothing
                client.Encoding = Text.Encoding.UTF8
                Return UpdateInfo.Parse(client.DownloadString(AppCastURL), ReadSetting("SkipVersion"))
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' A manual check shows "Checking for updates" until the file is read and blocks until it
    ''' closes; an automatic check shows a dialog only when an update is offered.
    ''' </summary>
    Public Shared Sub Start(Optional ByVal ignoreRemindLater As Boolean = True)
        If IsChecking Then Exit Sub
        If IsAutoCheck AndAlso Not ignoreRemindLater AndAlso IsRemindLaterDue() Then Exit Sub
        IsChecking = True
        frmChecking.Canceled = False
        Dim worker As New Threading.Thread(Sub()
                                               Dim info As UpdateInfo = ReadUpdateInfo()
                                               If OwnerWindow IsNot Nothing AndAlso OwnerWindow.IsHandleCreated Then
                                                   OwnerWindow.BeginInvoke(New Action(Of UpdateInfo)(AddressOf CheckFinished), info)
                                               Else
                                                   CheckFinished(info)
                                               End If
                                           End Sub)
        worker.IsBackground = True
        worker.Start()
        If Not IsAutoCheck Then frmChecking.ShowWindow()
    End Sub

    Private Shared Sub CheckFinished(ByVal info As UpdateInfo)
        Dim canceled As Boolean = frmChecking.Canceled
        frmChecking.CloseWindow()
        IsChecking = False
        If canceled Then Exit Sub
        m_Current = info
        RaiseEvent CheckForUpdateEvent(info)
        If info Is Nothing Then Exit Sub
        If info.IsUpdateAvailable Then
            frmUpdate.ShowWindow(info)
        ElseIf Not IsAutoCheck AndAlso CheckForUpdateEventEvent Is Nothing Then
            frmMessagebox.ShowWindow(info)
        End If
    End Sub
End Class
