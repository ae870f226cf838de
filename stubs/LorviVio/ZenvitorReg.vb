' Stand-in for the licence server's client. The licence server can't be had here, so every
' check is refused; no key is made or accepted.
Public Class ZenvitorReg

    ''' <summary>
    ''' Online check of a code for an app type: always refused.
    ''' </summary>
    Public Shared Function VerifySNFromServer(ByVal code As String, ByVal appType As String) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Offline check of a code: always refused.
    ''' </summary>
    Public Shared Function VerifySNFromLocal(ByVal code As String) As Boolean
        Return False
    End Function
End Class
