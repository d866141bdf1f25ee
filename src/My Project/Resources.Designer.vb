Namespace My.Resources

    ''' <summary>
    ''' The images and strings of Resources.resx.
    ''' </summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("MRFruttaDolce.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Private Function Picture(ByVal name As String) As Bitmap
            Return CType(ResourceManager.GetObject(name), Bitmap)
        End Function

        Friend ReadOnly Property Menu_Back() As Bitmap
            Get
                Return Picture("Menu_Back")
            End Get
        End Property

        Friend ReadOnly Property Game_Back() As Bitmap
            Get
                Return Picture("Game_Back")
            End Get
        End Property

        Friend ReadOnly Property Button_empty() As Bitmap
            Get
                Return Picture("Button_empty")
            End Get
        End Property

        Friend ReadOnly Property Button_canc() As Bitmap
            Get
                Return Picture("Button_canc")
            End Get
        End Property

        Friend ReadOnly Property Button_OK() As Bitmap
            Get
                Return Picture("Button_OK")
            End Get
        End Property

        Friend ReadOnly Property Button_new() As Bitmap
            Get
                Return Picture("Button_new")
            End Get
        End Property

        Friend ReadOnly Property Button_Scores() As Bitmap
            Get
                Return Picture("Button_Scores")
            End Get
        End Property

        Friend ReadOnly Property Button_info() As Bitmap
            Get
                Return Picture("Button_info")
            End Get
        End Property

        Friend ReadOnly Property Button_licenses() As Bitmap
            Get
                Return Picture("Button_licenses")
            End Get
        End Property

        Friend ReadOnly Property Button_Exit() As Bitmap
            Get
                Return Picture("Button_Exit")
            End Get
        End Property

        Friend ReadOnly Property menu_Return() As Bitmap
            Get
                Return Picture("menu_Return")
            End Get
        End Property

        Friend ReadOnly Property Sprite_Obj() As Bitmap
            Get
                Return Picture("Sprite_Obj")
            End Get
        End Property

        Friend ReadOnly Property String_Information() As String
            Get
                Return ResourceManager.GetString("String_Information")
            End Get
        End Property

    End Module

End Namespace
