' Stand-in for Direct3D Mobile (Microsoft.WindowsMobile.DirectX), which exists only on the phone.
' It holds only the members PizzaX calls and draws with System.Drawing: Device keeps a back buffer
' that Clear fills, Sprite and Font draw on, and Present copies to the window.
Imports System.IO

Namespace Microsoft.WindowsMobile.DirectX

    ''' <summary>
    ''' Vector3 is a plain struct here, as in the library, so the stub shows no difference here.
    ''' </summary>
    Public Structure Vector3
        Public X, Y, Z As Single
        Public Shared ReadOnly Empty As New Vector3(0, 0, 0)
        Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
    End Structure

End Namespace

Namespace Microsoft.WindowsMobile.DirectX.Direct3D

    Public Enum SwapEffect
        Discard = 1
    End Enum
    Public Enum DepthFormat
        D24X8 = 77
    End Enum
    Public Enum DeviceType
        [Default] = 1
    End Enum
    Public Enum CreateFlags
        None = 0
    End Enum
    Public Enum Blend
        SourceAlpha = 5
        InvSourceAlpha = 6
    End Enum
    Public Enum Cull
        None = 1
    End Enum
    <Flags()> Public Enum ClearFlags
        Target = 1
    End Enum
    <Flags()> Public Enum SpriteFlags
        AlphaBlend = 16
    End Enum
    <Flags()> Public Enum DrawTextFormat
        Center = 1
    End Enum
    <Flags()> Public Enum Usage
        None = 0
    End Enum
    Public Enum Format
        Unknown = 0
    End Enum
    Public Enum Pool
        Managed = 1
    End Enum
    Public Enum Filter
        None = 1
    End Enum

    Public Class PresentParameters
        Public Windowed As Boolean
        Public SwapEffect As SwapEffect
        Public EnableAutoDepthStencil As Boolean
        Public AutoDepthStencilFormat As DepthFormat
    End Class

    Public Class RenderStateManager
        Public SourceBlend As Blend
        Public DestinationBlend As Blend
        Public AlphaBlendEnable As Boolean
        Public CullMode As Cull
    End Class

    ''' <summary>Declared by the program, never created.</summary>
    Public Class VertexBuffer
    End Class

    Public Class Device
        Implements IDisposable
        Public ReadOnly RenderState As New RenderStateManager
        Public Event DeviceReset As EventHandler
        Private ReadOnly Window As Control
        ''' <summary>The frame being drawn, the size of the window's client area.</summary>
        Public BackBuffer As Bitmap
        ''' <summary>Present waits for the display's next refresh, 60 a second, as the device does.</summary>
        Private ReadOnly Refresh As Stopwatch = Stopwatch.StartNew()

        ''' <summary>
        ''' The adapter, device type, flags and presentation parameters are all ignored in this
        ''' stub; the real Device uses them to pick and set up the display.
        ''' </summary>
        Public Sub New(ByVal adapter As Integer, ByVal type As DeviceType, ByVal renderWindow As Control, ByVal flags As CreateFlags, ByVal parameters As PresentParameters)
            Window = renderWindow
        End Sub

        Public Sub BeginScene()
            Dim size As Size = Window.ClientSize
            If BackBuffer Is Nothing OrElse BackBuffer.Size <> size Then
                If BackBuffer IsNot Nothing Then BackBuffer.Dispose()
                BackBuffer = New Bitmap(Math.Max(size.Width, 1), Math.Max(size.Height, 1))
            End If
        End Sub

        ''' <summary>
        ''' Only the colour is used here, and the whole buffer is always cleared; the real Clear
        ''' clears just the targets named in flags and uses z and stencil for those buffers.
        ''' </summary>
        Public Sub Clear(ByVal flags As ClearFlags, ByVal color As Color, ByVal z As Single, ByVal stencil As Integer)
            Using g As Graphics = Graphics.FromImage(BackBuffer)
                g.Clear(color)
            End Using
        End Sub

        ''' <summary>
        ''' The body is empty in this stub; on the real device EndScene closes the scene that
        ''' BeginScene opened.
        ''' </summary>
        Public Sub EndScene()
        End Sub

        Public Sub Present()
            Using g As Graphics = Window.CreateGraphics()
                g.DrawImageUnscaled(BackBuffer, 0, 0)
            End Using
            Dim wait As Long = 1000 \ 60 - Refresh.ElapsedMilliseconds
            If wait > 0 Then Threading.Thread.Sleep(CInt(wait))
            Refresh.Restart()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If BackBuffer IsNot Nothing Then BackBuffer.Dispose()
            BackBuffer = Nothing
        End Sub
    End Class

    Public Class Texture
        Implements IDisposable
        Public Picture As Bitmap
        Public Sub New(ByVal picture As Bitmap)
            Me.Picture = picture
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Picture.Dispose()
        End Sub
    End Class

    Public Class TextureLoader
        ''' <summary>Scales the picture to width x height (when given) and makes the colour key transparent.</summary>
        Private Shared Function Load(ByVal picture As Image, ByVal width As Integer, ByVal height As Integer, ByVal colorKey As Integer) As Texture
            If width <= 0 Then width = picture.Width
            If height <= 0 Then height = picture.Height
            Dim result As New Bitmap(picture, width, height)
            picture.Dispose()
            If colorKey <> 0 Then result.MakeTransparent(Color.FromArgb(colorKey))
            Return New Texture(result)
        End Function

        Public Shared Function FromFile(ByVal device As Device, ByVal fileName As String) As Texture
            Return Load(Image.FromFile(fileName), 0, 0, 0)
        End Function

        ''' <summary>
        ''' Mip levels, usage, format, pool and both filters are ignored in this stub; the real
        ''' loader applies them when it builds the texture.
        ''' </summary>
        Public Shared Function FromFile(ByVal device As Device, ByVal fileName As String, ByVal width As Integer, ByVal height As Integer, ByVal mipLevels As Integer, ByVal usage As Usage, ByVal format As Format, ByVal pool As Pool, ByVal filter As Filter, ByVal mipFilter As Filter, ByVal colorKey As Integer) As Texture
            Return Load(Image.FromFile(fileName), width, height, colorKey)
        End Function

        Public Shared Function FromStream(ByVal device As Device, ByVal stream As Stream, ByVal length As Integer, ByVal width As Integer, ByVal height As Integer, ByVal mipLevels As Integer, ByVal usage As Usage, ByVal format As Format, ByVal pool As Pool, ByVal filter As Filter, ByVal mipFilter As Filter, ByVal colorKey As Integer) As Texture
            Return Load(Image.FromStream(stream), width, height, colorKey)
        End Function
    End Class

    Public Class Sprite
        Private ReadOnly Owner As Device
        ''' <summary>Draws on the device's back buffer between Begin and End.</summary>
        Public Canvas As Graphics

        Public Sub New(ByVal device As Device)
            Owner = device
        End Sub

        Public Sub Begin(ByVal flags As SpriteFlags)
            Canvas = Graphics.FromImage(Owner.BackBuffer)
        End Sub

        ''' <summary>
        ''' The colour argument is ignored here, so textures are never tinted; the real Sprite
        ''' modulates each texel by that colour.
        ''' </summary>
        Public Sub Draw(ByVal texture As Texture, ByVal center As Vector3, ByVal position As Vector3, ByVal color As Integer)
            Canvas.DrawImage(texture.Picture, position.X - center.X, position.Y - center.Y)
        End Sub

        Public Sub Draw(ByVal texture As Texture, ByVal source As Rectangle, ByVal center As Vector3, ByVal position As Vector3, ByVal color As Integer)
            Canvas.DrawImage(texture.Picture, New RectangleF(position.X - center.X, position.Y - center.Y, source.Width, source.Height), source, GraphicsUnit.Pixel)
        End Sub

        Public Sub [End]()
            Canvas.Dispose()
        End Sub
    End Class

    Public Class Font
        Private ReadOnly Face As System.Drawing.Font

        Public Sub New(ByVal device As Device, ByVal face As System.Drawing.Font)
            Me.Face = face
        End Sub

        Public Sub DrawText(ByVal sprite As Sprite, ByVal text As String, ByVal rect As Rectangle, ByVal format As DrawTextFormat, ByVal color As Color)
            Using brush As New SolidBrush(color), layout As New StringFormat
                If (format And DrawTextFormat.Center) <> 0 Then layout.Alignment = StringAlignment.Center
                sprite.Canvas.DrawString(text, Face, brush, rect, layout)
            End Using
        End Sub

        Public Sub DrawText(ByVal sprite As Sprite, ByVal text As String, ByVal x As Integer, ByVal y As Integer, ByVal color As Color)
            Using brush As New SolidBrush(color)
                sprite.Canvas.DrawString(text, Face, brush, x, y)
            End Using
        End Sub
    End Class

End Namespace
