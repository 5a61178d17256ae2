' Loads Direct3D textures for a Windows Mobile device, either from image files in the Data folder
' beside the running assembly or from in-memory bitmaps. Every file loader builds its path from
' GetAPP_Path. The sized loaders and the stream loaders pass opaque pure green as the color key,
' so pixels of exactly that color load as transparent black.
Imports System
Imports System.Drawing
Imports System.IO
Imports System.Drawing.Imaging
Imports Microsoft.WindowsMobile.DirectX
Imports System.Reflection
Imports Microsoft.WindowsMobile.DirectX.Direct3D


Module MRLib

    ''' <summary>
    ''' CodeBase names the running assembly file as a URI; its local path without the file name is
    ''' the folder that holds Data and the Score file.
    ''' </summary>
    Public Function GetAPP_Path() As String

        GetAPP_Path = Path.GetDirectoryName _
          (New Uri(Assembly.GetExecutingAssembly.GetName.CodeBase).LocalPath)

    End Function

    ''' <summary>
    ''' Loads at the file's own size with the loader's default options and no color key.
    ''' </summary>
    Function Load_Textures(ByVal XDevice As Device, ByVal str1 As String) As Texture
        Return TextureLoader.FromFile(XDevice, GetAPP_Path() & "\Data\" & str1)
    End Function

    Function Load_Texture_X(ByVal XDEvice As Device, ByVal str1 As String, ByVal w1 As Integer, ByVal h1 As Integer) As Texture
        Dim c As Color = Color.FromArgb(0, 255, 0)
        ' Passing -1 as the mip level count and 128 cast to Usage, the managed pool, and no
        ' filtering, so the image is not smoothed when fitted to w1 by h1.
        Return TextureLoader.FromFile(XDEvice, GetAPP_Path() & "\data\" & str1, w1, h1, -1, CType(128, Usage), Format.Unknown, Pool.Managed, Filter.None, Filter.None, c.ToArgb)
    End Function

    Function Load_Trans_Texture(ByVal XDEvice As Device, ByVal str1 As String, ByVal w1 As Integer, ByVal h1 As Integer) As Texture
        Dim c As Color = Color.FromArgb(0, 255, 0)
        ' This matches Load_Texture_X except that it passes Usage.None.
        Return TextureLoader.FromFile(XDEvice, GetAPP_Path() & "\data\" & str1, w1, h1, -1, Usage.None, Format.Unknown, Pool.Managed, Filter.None, Filter.None, c.ToArgb)
    End Function

    ''' <summary>
    ''' There is no declared return type, so callers receive the texture as an Object.
    ''' </summary>
    Function Load_Texture_Stream(ByVal Xdevice As Device, ByVal img As Bitmap, ByVal w1 As Integer, ByVal h1 As Integer, ByVal im1 As ImageFormat)
        Dim Stream As New IO.MemoryStream
        Dim c As Color = Color.FromArgb(0, 255, 0)
        img.Save(Stream, im1)
        ' Saving leaves the stream positioned at its end, so it is rewound before FromStream reads
        ' Stream.Length bytes from the start.
        Stream.Position = 0

        Return TextureLoader.FromStream(Xdevice, Stream, CInt(Stream.Length), w1, h1, 0, Usage.None, Format.Unknown, Pool.Managed, Filter.None, Filter.None, c.ToArgb)

    End Function
    Function Load_Texture_Stream_Transparent(ByVal Xdevice As Device, ByVal img As Bitmap, ByVal w1 As Integer, ByVal h1 As Integer, ByVal im1 As ImageFormat)
        Dim Stream As New IO.MemoryStream
        Dim c As Color = Color.FromArgb(0, 255, 0)
        img.Save(Stream, im1)
        Stream.Position = 0

        Return TextureLoader.FromStream(Xdevice, Stream, CInt(Stream.Length), w1, h1, 0, Usage.None, Format.Unknown, Pool.Managed, Filter.None, Filter.None, c.ToArgb)

    End Function


End Module
