''' <summary>
''' The texts of the update dialogs, in English. StartUpdate hands the whole table to the
''' installer, so it shows the same texts.
''' </summary>
Public Class Lang

    Private Shared ReadOnly m_LangHashTable As New Hashtable From {
        {"software_update", "Software Update"},
        {"checking_update", "Checking for updates"},
        {"button_cancel", "Cancel"},
        {"button_ok", "OK"},
        {"current_version", "You are using the latest version!"},
        {"new_version_title", "A new version of {0} is available!"},
        {"new_version_desc", "You have version {0} installed. Would you like to download it now?"},
        {"release_notes", "Release Notes"},
        {"button_update", "Update"},
        {"button_remind_later", "Remind me later"},
        {"button_skip_verion", "Skip this version"},
        {"confirm_skip_version", "Are you sure you want to skip this version?"}
    }

    Public Shared ReadOnly Property LangHashTable As Hashtable
        Get
            Return m_LangHashTable
        End Get
    End Property

    ''' <summary>
    ''' A key with no text comes back as the key itself.
    ''' </summary>
    Public Shared Function GetLang(ByVal key As String) As String
        If m_LangHashTable.ContainsKey(key) Then Return m_LangHashTable(key)
        Return key
    End Function
End Class
