' Stand-in for XNA 4.0's Microsoft.Xna.Framework.Graphics: a back-buffer bitmap drawn with
' System.Drawing, textures held as pixels, and fonts read from a font description. No GPU.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Namespace Microsoft.Xna.Framework.Graphics

Public Class GraphicsDevice
    Friend ReadOnly BackBuffer As Bitmap
    Friend ReadOnly Surface As System.Drawing.Graphics
    Public ReadOnly Property Viewport As Viewport

    Friend Sub New(width As Integer, height As Integer)
        BackBuffer = New Bitmap(width, height, PixelFormat.Format32bppArgb)
        Surface = System.Drawing.Graphics.FromImage(BackBuffer)
        Surface.InterpolationMode = InterpolationMode.NearestNeighbor
        Surface.PixelOffsetMode = PixelOffsetMode.Half
        Viewport = New Viewport With {.Width = width, .Height = height}
    End Sub

    Public Sub Clear(color As Color)
        Surface.Clear(color.ToDrawing())
    End Sub
End Class

Public Structure Viewport
    Public Property Width As Integer
    Public Property Height As Integer
End Structure

Public Class SpriteBatch
    Private ReadOnly surface As System.Drawing.Graphics

    Public Sub New(graphicsDevice As GraphicsDevice)
        surface = graphicsDevice.Surface
    End Sub

    Public Sub Begin()
    End Sub

    Public Sub Begin(sortMode As SpriteSortMode, blendState As BlendState)
    End Sub

    Public Sub [End]()
    End Sub

    ''' <summary>
    ''' Stretches the texture over the rectangle.
    ''' </summary>
    Public Sub Draw(texture As Texture2D, destinationRectangle As Rectangle, color As Color)
        With destinationRectangle
            surface.DrawImage(texture.Image, .X, .Y, .Width, .Height)
        End With
    End Sub

    ''' <summary>
    ''' Draws the texture rotated (radians) about origin, which lands on position, and scaled.
    ''' </summary>
    Public Sub Draw(texture As Texture2D, position As Vector2, sourceRectangle As Rectangle?, color As Color, rotation As Single, origin As Vector2, scale As Single, effects As SpriteEffects, layerDepth As Single)
        Dim saved As GraphicsState = surface.Save()
        surface.TranslateTransform(position.X, position.Y)
        surface.RotateTransform(CSng(rotation * 180 / Math.PI))
        surface.ScaleTransform(scale, scale)
        surface.DrawImage(texture.Image, -origin.X, -origin.Y, texture.Width, texture.Height)
        surface.Restore(saved)
    End Sub

    Public Sub DrawString(spriteFont As SpriteFont, text As String, position As Vector2, color As Color, rotation As Single, origin As Vector2, scale As Single, effects As SpriteEffects, layerDepth As Single)
        Using font As New Font(spriteFont.Family, spriteFont.Size * scale, GraphicsUnit.Point), brush As New SolidBrush(color.ToDrawing())
            surface.DrawString(text, font, brush, position.X - origin.X * scale, position.Y - origin.Y * scale)
        End Using
    End Sub
End Class

Public Class Texture2D
    Private ReadOnly pixels As Integer()
    Friend ReadOnly Image As Bitmap

    Public ReadOnly Property Width As Integer
    Public ReadOnly Property Height As Integer

    Public Sub New(graphicsDevice As GraphicsDevice, width_ As Integer, height_ As Integer, mipMap As Boolean, format As SurfaceFormat)
        Me.New(New Bitmap(width_, height_, PixelFormat.Format32bppArgb))
    End Sub

    ''' <summary>
    ''' Takes the picture's pixels as 32-bit ARGB.
    ''' </summary>
    Friend Sub New(picture As Bitmap)
        Width = picture.Width
        Height = picture.Height
        Image = New Bitmap(Width, Height, PixelFormat.Format32bppArgb)
        Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(Image)
            g.DrawImageUnscaled(picture, 0, 0)
        End Using
        ReDim pixels(Width * Height - 1)
        Dim bits As BitmapData = Image.LockBits(New System.Drawing.Rectangle(0, 0, Width, Height), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
        Marshal.Copy(bits.Scan0, pixels, 0, pixels.Length)
        Image.UnlockBits(bits)
    End Sub

    ''' <summary>
    ''' Sets every pixel, row by row, from Color values or XNA's packed Integers.
    ''' </summary>
    Public Sub SetData(Of T As Structure)(data As T())
        For i As Integer = 0 To pixels.Length - 1
            Dim value As Object = data(i)
            pixels(i) = If(TypeOf value Is Color, CType(value, Color).Argb, New Color(CInt(value)).Packed)
        Next
        Dim bits As BitmapData = Image.LockBits(New System.Drawing.Rectangle(0, 0, Width, Height), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb)
        Marshal.Copy(pixels, 0, bits.Scan0, pixels.Length)
        Image.UnlockBits(bits)
    End Sub

    Public Sub GetData(Of T As Structure)(data As T())
        GetData(0, Nothing, data, 0, data.Length)
    End Sub

    ''' <summary>
    ''' Reads the pixels of rect (the whole texture when Nothing), row by row, as Color values or
    ''' as XNA's packed Integers (opaque white -1, opaque black -16777216).
    ''' </summary>
    Public Sub GetData(Of T As Structure)(level As Integer, rect As Rectangle?, data As T(), startIndex As Integer, elementCount As Integer)
        Dim area As Rectangle = If(rect, New Rectangle(0, 0, Width, Height))
        For i As Integer = 0 To elementCount - 1
            Dim pixel As New Color(pixels((area.Y + i \ area.Width) * Width + area.X + i Mod area.Width))
            data(startIndex + i) = If(GetType(T) Is GetType(Color), CType(CObj(pixel), T), CType(CObj(pixel.Packed), T))
        Next
    End Sub
End Class

''' <summary>
''' A font named by an XNA font description (FontName, and Size in points).
''' </summary>
Public Class SpriteFont
    Friend ReadOnly Family As String
    Friend ReadOnly Size As Single

    Friend Sub New(family_ As String, size_ As Single)
        Family = family_
        Size = size_
    End Sub
End Class

Public Class BlendState
    Public Shared ReadOnly AlphaBlend As New BlendState()
End Class

Public Enum SpriteSortMode
    Deferred
End Enum

Public Enum SpriteEffects
    None
End Enum

Public Enum SurfaceFormat
    Color
End Enum

End Namespace
