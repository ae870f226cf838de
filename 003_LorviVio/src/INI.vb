Imports System.IO
Imports System.Text

''' <summary>
''' Reads and writes keys of an INI file ([Section] lines and Key=Value lines) in managed code.
''' </summary>
Public Class INI

    Private Shared ReadOnly m_Lock As New Object

    ''' <summary>
    ''' The value of Key in Section, or defaultValue when the file, the section or the key is missing.
    ''' Names match without regard to case.
    ''' </summary>
    Public Shared Function GetINI(ByVal section As String, ByVal key As String, ByVal defaultValue As String, ByVal fileName As String) As String
        SyncLock m_Lock
            If Not File.Exists(fileName) Then Return defaultValue
            Dim lines As String() = File.ReadAllLines(fileName, Encoding.UTF8)
            Dim index As Integer = FindKey(lines, section, key, Nothing)
            If index < 0 Then Return defaultValue
            Return lines(index).Substring(lines(index).IndexOf("="c) + 1).Trim()
        End SyncLock
    End Function

    ''' <summary>
    ''' Sets Key in Section, adding the section, the key or the file where missing.
    ''' </summary>
    Public Shared Sub WriteINI(ByVal section As String, ByVal key As String, ByVal value As String, ByVal fileName As String)
        SyncLock m_Lock
            Dim lines As New List(Of String)
            If File.Exists(fileName) Then lines.AddRange(File.ReadAllLines(fileName, Encoding.UTF8))
            Dim sectionEnd As Integer
            Dim index As Integer = FindKey(lines.ToArray(), section, key, sectionEnd)
            Dim line As String = key & "=" & value
            If index >= 0 Then
                lines(index) = line
            ElseIf sectionEnd >= 0 Then
                lines.Insert(sectionEnd, line)
            Else
                lines.Add("[" & section & "]")
                lines.Add(line)
            End If
            Dim folder As String = Path.GetDirectoryName(Path.GetFullPath(fileName))
            If Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
            File.WriteAllLines(fileName, lines, Encoding.UTF8)
        End SyncLock
    End Sub

    ''' <summary>
    ''' The line of the key, or -1; sectionEnd is where a new key of the section goes, or -1 when
    ''' there is no such section.
    ''' </summary>
    Private Shared Function FindKey(ByVal lines As String(), ByVal section As String, ByVal key As String, ByRef sectionEnd As Integer) As Integer
        Dim inSection As Boolean = False
        sectionEnd = -1
        For i As Integer = 0 To lines.Length - 1
            Dim line As String = lines(i).Trim()
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                If inSection Then Exit For
                inSection = String.Equals(line.Substring(1, line.Length - 2).Trim(), section, StringComparison.OrdinalIgnoreCase)
                If inSection Then sectionEnd = i + 1
            ElseIf inSection AndAlso line <> "" Then
                Dim eq As Integer = line.IndexOf("="c)
                If eq > 0 AndAlso String.Equals(line.Substring(0, eq).Trim(), key, StringComparison.OrdinalIgnoreCase) Then Return i
                sectionEnd = i + 1
            End If
        Next
        Return -1
    End Function
End Class
