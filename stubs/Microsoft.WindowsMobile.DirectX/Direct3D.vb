' Stand-in for Direct3D Mobile (Microsoft.WindowsMobile.DirectX), a renderer that can't be had
' here. It holds only what MRFruttaDolce calls and draws with System.Drawing: a frame goes into an
' off-screen bitmap of the control's size and Present copies it onto the control.
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms

Public Structure Vector3
    Public X As Single
    Public Y As Single
    Public Z As Single

    Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single)
        Me.X = x
        Me.Y = y
        Me.Z = z
    End Sub

    Public Shared ReadOnly Property Empty() As Vector3
        Get
            Return New Vector3(0, 0, 0)
        End Get
    End Property
End Structure

Namespace Direct3D

    Public Enum DeviceType
        [Default]
    End Enum

    Public Enum SwapEffect
        Discard
    End Enum

    Public Enum DepthFormat
        D24X8
    End Enum

    Public Enum Blend
        SourceAlpha
        InvSourceAlpha
    End Enum

    Public Enum Cull
        None
    End Enum

    Public Enum ClearFlags
        Target
    End Enum

    Public Enum SpriteFlags
        AlphaBlend
    End Enum

    Public Enum DrawTextFormat
        Left
        Center
    End Enum

    Public Class PresentParameters
        Public Windowed As Boolean
        Public SwapEffect As SwapEffect
        Public EnableAutoDepthStencil As Boolean
        Public AutoDepthStencilFormat As DepthFormat
    End Class

    Public Class RenderStates
        Public SourceBlend As Blend
        Public DestinationBlend As Blend
        Public AlphaBlendEnable As Boolean
        Public CullMode As Cull
    End Class

    Public Class Device
        Implements IDisposable

        Private ReadOnly target As Control
        Private frame As Bitmap
        Friend Canvas As Graphics
        ''' <summary>
        ''' These render states are plain fields that no drawing in this stub reads, so turning
        ''' alpha blending on or setting culling changes nothing here, unlike Direct3D.
        ''' </summary>
        Public ReadOnly RenderState As New RenderStates
        Public Event DeviceReset As EventHandler

        ''' <summary>
        ''' This stub keeps only the control to draw on and ignores the adapter, device type,
        ''' behaviour flags and present parameters, where Direct3D Mobile builds the device from
        ''' them.
        ''' </summary>
        Public Sub New(ByVal adapter As Integer, ByVal type As DeviceType, ByVal renderWindow As Control, ByVal behaviorFlags As Integer, ByVal parameters As PresentParameters)
            target = renderWindow
        End Sub

        Public Sub BeginScene()
            Dim size As Size = target.ClientSize
            If frame Is Nothing OrElse frame.Size <> size Then
                If frame IsNot Nothing Then frame.Dispose()
                frame = New Bitmap(Math.Max(size.Width, 1), Math.Max(size.Height, 1))
            End If
            Canvas = Graphics.FromImage(frame)
        End Sub

        Public Sub Clear(ByVal flags As ClearFlags, ByVal color As Color, ByVal zdepth As Single, ByVal stencil As Integer)
            Canvas.Clear(color)
        End Sub

        Public Sub EndScene()
            Canvas.Dispose()
            Canvas = Nothing
        End Sub

        Public Sub Present()
            Using g As Graphics = target.CreateGraphics()
                g.DrawImageUnscaled(frame, 0, 0)
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If frame IsNot Nothing Then frame.Dispose()
            frame = Nothing
        End Sub
    End Class

    Public Class VertexBuffer
    End Class

    Public Class Texture
        Implements IDisposable

        Friend Image As Bitmap

        ''' <summary>
        ''' Reads an image from the stream and scales it to width x height.
        ''' </summary>
        Public Sub New(ByVal device As Device, ByVal stream As Stream, ByVal width As Integer, ByVal height As Integer)
            Using source As Image = System.Drawing.Image.FromStream(stream)
                Image = New Bitmap(source, width, height)
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Image.Dispose()
        End Sub
    End Class

    Public Class Sprite
        Private ReadOnly owner As Device

        Public Sub New(ByVal device As Device)
            owner = device
        End Sub

        Public Sub Begin(ByVal flags As SpriteFlags)
        End Sub

        Public Sub Draw(ByVal texture As Texture, ByVal center As Vector3, ByVal position As Vector3, ByVal color As Integer)
            Draw(texture, New Rectangle(Point.Empty, texture.Image.Size), center, position, color)
        End Sub

        ''' <summary>
        ''' The center and color arguments are ignored in this stub: the texture is drawn unchanged
        ''' with its top-left at position, whereas a Direct3D sprite offsets by center and tints by
        ''' color.
        ''' </summary>
        Public Sub Draw(ByVal texture As Texture, ByVal sourceRectangle As Rectangle, ByVal center As Vector3, ByVal position As Vector3, ByVal color As Integer)
            Dim place As New Rectangle(CInt(position.X), CInt(position.Y), sourceRectangle.Width, sourceRectangle.Height)
            owner.Canvas.DrawImage(texture.Image, place, sourceRectangle, GraphicsUnit.Pixel)
        End Sub

        Public Sub [End]()
        End Sub
    End Class

    Public Class Font
        Private ReadOnly owner As Device
        Private ReadOnly face As System.Drawing.Font

        Public Sub New(ByVal device As Device, ByVal font As System.Drawing.Font)
            owner = device
            face = font
        End Sub

        Public Sub DrawText(ByVal sprite As Sprite, ByVal text As String, ByVal rect As Rectangle, ByVal format As DrawTextFormat, ByVal color As Color)
            Using brush As New SolidBrush(color), layout As New StringFormat
                If format = DrawTextFormat.Center Then layout.Alignment = StringAlignment.Center
                owner.Canvas.DrawString(text, face, brush, rect, layout)
            End Using
        End Sub

        Public Sub DrawText(ByVal sprite As Sprite, ByVal text As String, ByVal x As Integer, ByVal y As Integer, ByVal color As Color)
            Using brush As New SolidBrush(color)
                owner.Canvas.DrawString(text, face, brush, x, y)
            End Using
        End Sub
    End Class

End Namespace
