Namespace My.Resources

    ''' <summary>
    ''' The share icons, embedded as PNG files under their own names.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private Function GetImage(ByVal name As String) As Bitmap
            Using stream As IO.Stream = GetType(Resources).Assembly.GetManifestResourceStream(name & ".png")
                Return New Bitmap(stream)
            End Using
        End Function

        Friend ReadOnly Property facebook As Bitmap
            Get
                Return GetImage("facebook")
            End Get
        End Property

        Friend ReadOnly Property twitter As Bitmap
            Get
                Return GetImage("twitter")
            End Get
        End Property

        Friend ReadOnly Property google As Bitmap
            Get
                Return GetImage("google")
            End Get
        End Property

        Friend ReadOnly Property tumblr As Bitmap
            Get
                Return GetImage("tumblr")
            End Get
        End Property

        Friend ReadOnly Property myspace As Bitmap
            Get
                Return GetImage("myspace")
            End Get
        End Property

        Friend ReadOnly Property stumbleupon As Bitmap
            Get
                Return GetImage("stumbleupon")
            End Get
        End Property

        Friend ReadOnly Property linkedin As Bitmap
            Get
                Return GetImage("linkedin")
            End Get
        End Property

        Friend ReadOnly Property pinterest As Bitmap
            Get
                Return GetImage("pinterest")
            End Get
        End Property

        Friend ReadOnly Property digg As Bitmap
            Get
                Return GetImage("digg")
            End Get
        End Property

        Friend ReadOnly Property bebo As Bitmap
            Get
                Return GetImage("bebo")
            End Get
        End Property
    End Module
End Namespace
