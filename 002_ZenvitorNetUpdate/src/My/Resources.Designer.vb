Namespace My.Resources

    ''' <summary>
    ''' The dialog images, embedded as PNG files under their own names.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private Function GetImage(ByVal name As String) As Bitmap
            Using stream As IO.Stream = GetType(Resources).Assembly.GetManifestResourceStream(name & ".png")
                Return New Bitmap(stream)
            End Using
        End Function

        Friend ReadOnly Property cancel16 As Bitmap
            Get
                Return GetImage("cancel16")
            End Get
        End Property

        Friend ReadOnly Property latest As Bitmap
            Get
                Return GetImage("latest")
            End Get
        End Property

        Friend ReadOnly Property ok As Bitmap
            Get
                Return GetImage("ok")
            End Get
        End Property

        Friend ReadOnly Property update_icon As Bitmap
            Get
                Return GetImage("update_icon")
            End Get
        End Property

        Friend ReadOnly Property download As Bitmap
            Get
                Return GetImage("download")
            End Get
        End Property

        Friend ReadOnly Property hand_point As Bitmap
            Get
                Return GetImage("hand_point")
            End Get
        End Property

        Friend ReadOnly Property clock_go As Bitmap
            Get
                Return GetImage("clock_go")
            End Get
        End Property
    End Module
End Namespace
