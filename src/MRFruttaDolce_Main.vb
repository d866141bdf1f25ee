' Starts the application: Main creates the main form, and only runs its message loop if
' InitializeGraphics reports success; otherwise it shows an error and returns, ending the program.
' MRButton is a plain holder for a button's texture, position, size and visibility, with SetButton
' filling all five at once.
Imports System.Windows.Forms
Imports Microsoft.WindowsMobile.DirectX.Direct3D

Module MRFruttaDolce_Main
    Sub Main()
        Dim frm As New MRFruttaDolce()
        If Not frm.InitializeGraphics() Then
            MessageBox.Show("Could not initialize Direct3D.")

        Else
            Application.Run(frm)

        End If

    End Sub

    Class MRButton
        ''' <summary>
        ''' Buttons start visible; everything else stays 0 or unset until assigned.
        ''' </summary>
        Dim vis As Boolean = True
        Dim Tex1 As Texture
        Dim x1 As Integer = 0
        Dim y1 As Integer = 0
        Dim w1 As Integer = 0
        Dim h1 As Integer = 0

        Public Property visible() As Boolean
            Get
                visible = vis
            End Get
            Set(ByVal Value As Boolean)
                vis = Value
            End Set
        End Property

        Public Property TextureX() As Texture
            Get
                TextureX = Tex1
            End Get
            Set(ByVal Value As Texture)
                Tex1 = Value
            End Set
        End Property

        Public Property X() As Integer
            Get
                X = x1
            End Get
            Set(ByVal Value As Integer)
                x1 = Value
            End Set
        End Property

        Public Property y() As Integer
            Get
                y = y1
            End Get
            Set(ByVal Value As Integer)
                y1 = Value
            End Set
        End Property

        Public Property width() As Integer
            Get
                width = w1
            End Get
            Set(ByVal Value As Integer)
                w1 = Value
            End Set
        End Property

        Public Property Height() As Integer
            Get
                Height = h1
            End Get
            Set(ByVal Value As Integer)
                h1 = Value
            End Set
        End Property

        ''' <summary>
        ''' Sets position, size and visibility in one call; the texture must still be assigned
        ''' through TextureX.
        ''' </summary>
        Public Sub SetButton(ByVal xa As Integer, ByVal ya As Integer, ByVal wa As Integer, ByVal ha As Integer, ByVal va As Boolean)
            X = xa
            y = ya
            w1 = wa
            h1 = ha
            vis = va
        End Sub

    End Class

End Module
