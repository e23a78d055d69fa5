' Stand-in for XNA 4.0's Microsoft.Xna.Framework value types: Vector2, Rectangle, Color and
' MathHelper, with the members the game calls.
Namespace Microsoft.Xna.Framework

Public Structure Vector2
    Public X As Single
    Public Y As Single

    Public Shared ReadOnly Zero As New Vector2(0, 0)

    Public Sub New(x_ As Single, y_ As Single)
        X = x_
        Y = y_
    End Sub

    ''' <summary>
    ''' Scales the vector to length 1.
    ''' </summary>
    Public Sub Normalize()
        Dim length As Single = CSng(Math.Sqrt(X * X + Y * Y))
        X /= length
        Y /= length
    End Sub

    Public Shared Operator +(a As Vector2, b As Vector2) As Vector2
        Return New Vector2(a.X + b.X, a.Y + b.Y)
    End Operator

    Public Shared Operator *(a As Vector2, factor As Single) As Vector2
        Return New Vector2(a.X * factor, a.Y * factor)
    End Operator
End Structure

Public Structure Rectangle
    Public X As Integer
    Public Y As Integer
    Public Width As Integer
    Public Height As Integer

    Public Sub New(x_ As Integer, y_ As Integer, width_ As Integer, height_ As Integer)
        X = x_
        Y = y_
        Width = width_
        Height = height_
    End Sub

    Public ReadOnly Property Left As Integer
        Get
            Return X
        End Get
    End Property

    Public ReadOnly Property Right As Integer
        Get
            Return X + Width
        End Get
    End Property

    Public ReadOnly Property Top As Integer
        Get
            Return Y
        End Get
    End Property

    Public ReadOnly Property Bottom As Integer
        Get
            Return Y + Height
        End Get
    End Property
End Structure

''' <summary>
''' A colour with alpha; as an Integer it is XNA's packed value A&lt;&lt;24 | B&lt;&lt;16 | G&lt;&lt;8 | R.
''' </summary>
Public Structure Color
    Friend ReadOnly Argb As Integer

    Friend Sub New(argb_ As Integer)
        Argb = argb_
    End Sub

    Public Shared ReadOnly Property White As New Color(&HFFFFFFFF)
    Public Shared ReadOnly Property Black As New Color(&HFF000000)
    Public Shared ReadOnly Property CornflowerBlue As New Color(&HFF6495ED)

    Public ReadOnly Property A As Byte
        Get
            Return CByte((Argb >> 24) And &HFF)
        End Get
    End Property

    ''' <summary>
    ''' XNA's packed value: red and blue trade places against the ARGB order.
    ''' </summary>
    Friend ReadOnly Property Packed As Integer
        Get
            Return (Argb And &HFF00FF00) Or ((Argb >> 16) And &HFF) Or ((Argb And &HFF) << 16)
        End Get
    End Property

    Friend Function ToDrawing() As System.Drawing.Color
        Return System.Drawing.Color.FromArgb(Argb)
    End Function
End Structure

Public Class MathHelper
    Public Shared Function ToRadians(degrees As Single) As Single
        Return CSng(degrees * Math.PI / 180)
    End Function
End Class

End Namespace
