Namespace My.Resources

    ''' <summary>
    ''' The project's resources: Blank, the empty Word package that methods 2 and 3 transplant into,
    ''' and WordFix, the picture link's image.
    ''' </summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("DocxXRecovery.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Blank() As Byte()
            Get
                Return CType(ResourceManager.GetObject("Blank"), Byte())
            End Get
        End Property

        Friend ReadOnly Property WordFix() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("WordFix"), System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
