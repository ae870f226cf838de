Imports System.IO
Imports System.Text
Imports System.Web

''' <summary>
''' Helpers shared by the update dialogs and by LorviVio.
''' </summary>
Public Class Utils

    Public Class Base64
        Public Shared Function Encoder(ByVal text As String) As String
            If text Is Nothing Then text = ""
            Return Convert.ToBase64String(Encoding.UTF8.GetBytes(text))
        End Function
    End Class

    ''' <summary>
    ''' "2.4.4" for 2.4.4 and 2.4.4.0; the fourth part only when it is not 0.
    ''' </summary>
    Public Shared Function GetVer(ByVal ver As Version) As String
        If ver Is Nothing Then Return ""
        If ver.Revision > 0 Then Return ver.ToString(4)
        If ver.Build >= 0 Then Return ver.ToString(3)
        Return ver.ToString()
    End Function

    ''' <summary>
    ''' A name for this product's files that stays the same between runs.
    ''' </summary>
    Public Shared Function GetProductHash() As String
        Return Enc(Application.ProductName & "|" & Application.ExecutablePath, 32)
    End Function

    ''' <summary>
    ''' The MD5 of the text in lower-case hex, cut to length characters.
    ''' </summary>
    Public Shared Function Enc(ByVal text As String, ByVal length As Integer) As String
        Using md5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
            Dim hex As String = BitConverter.ToString(md5.ComputeHash(Encoding.UTF8.GetBytes(text))).Replace("-", "").ToLower()
            Return hex.Substring(0, Math.Min(length, hex.Length))
        End Using
    End Function

    Public Shared Function GetResource(ByVal name As String) As Stream
        Return GetType(Utils).Assembly.GetManifestResourceStream(name)
    End Function

    Public Shared Sub Open(ByVal url As String)
        Try
            Process.Start(url)
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Function UrlEncode(ByVal text As String) As String
        Return HttpUtility.UrlEncode(text)
    End Function

    Public Shared Function ZoomImage(ByVal image As Image, ByVal size As Size) As Image
        Dim zoomed As New Bitmap(size.Width, size.Height)
        Using g As Graphics = Graphics.FromImage(zoomed)
            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            g.DrawImage(image, New Rectangle(Point.Empty, size))
        End Using
        Return zoomed
    End Function

    Public Shared Function GetStreamFromString(ByVal text As String) As Stream
        Return New MemoryStream(Encoding.UTF8.GetBytes(text))
    End Function
End Class
