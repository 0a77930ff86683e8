' The strongly typed access to Resources.resx, as Visual Studio writes it, with the one resource the
' code reads.
Namespace My.Resources

    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("MouseSpotlight.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>
        ''' A blank 32x32 cursor: its AND mask is all ones and its XOR mask all zeros.
        ''' </summary>
        Friend ReadOnly Property InvisibleCursor() As Byte()
            Get
                Return CType(ResourceManager.GetObject("InvisibleCursor"), Byte())
            End Get
        End Property

    End Module

End Namespace
