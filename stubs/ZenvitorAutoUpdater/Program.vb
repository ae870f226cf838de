' Stand-in for ZenvitorAutoUpdater.exe, the separate installer that the update dialog starts.
' It reads the XML it is given, downloads DownloadURL, checks the MD5 and says what it would
' install; it installs nothing.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml

Module Program
    Function Main(ByVal args As String()) As Integer
        Try
            Dim doc As New XmlDocument()
            doc.Load(args(0))
            Dim update As XmlNode = doc.SelectSingleNode("/Zenvitor/Update")
            Dim url As String = Encoding.UTF8.GetString(Convert.FromBase64String(update("DownloadURL").InnerText))
            Dim target As String = Path.Combine(Path.GetTempPath(), Path.GetFileName(New Uri(url).LocalPath))
            Using client As New WebClient()
                client.Proxy = Nothing
                client.DownloadFile(url, target)
            End Using
            Dim md5 As String
            Using hasher = System.Security.Cryptography.MD5.Create(), stream = File.OpenRead(target)
                md5 = BitConverter.ToString(hasher.ComputeHash(stream)).Replace("-", "")
            End Using
            If Not md5.Equals(update("MD5").InnerText.Trim(), StringComparison.OrdinalIgnoreCase) Then
                Console.WriteLine("MD5 mismatch: " & target)
                Return 2
            End If
            Console.WriteLine("Would install {0} V{1} over V{2} from {3} into {4}", update("ProductName").InnerText, update("AvalibleVersion").InnerText, update("InstalledVersion").InnerText, target, update("ExecutablePath").InnerText)
            Return 0
        Catch ex As Exception
            Console.WriteLine("Update failed: " & ex.Message)
            Return 1
        End Try
    End Function
End Module
