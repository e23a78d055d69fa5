' Holds one sprite's state in public fields, moves it along a direction vector scaled by speed on
' each update, and draws it rotated about its own centre.
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics

Namespace vroom
Public Class clscar


    Public _Texture As Texture2D
    Public _scale As Single
    Public _Position, _Direction As Vector2
    Public _Rotation As Single
    Public _speed As Single

    Public Sub New(ByVal texture As Texture2D, ByVal scale As Single, ByVal position As Vector2, ByVal direction As Vector2, ByVal rotation As Single, ByVal Speed As Single)
        _Texture = texture
        _Position = position
        _Direction = direction
        _Rotation = rotation
        _scale = scale
        _speed = Speed
    End Sub

    ''' <summary>
    ''' Moves once per call and ignores gametime, so direction (1,0) at speed 3 adds 3 units of X on
    ''' every call.
    ''' </summary>
    Public Sub Update(ByVal gametime As GameTime)
        _Position += _Direction * _speed
    End Sub

    Public Sub Draw(ByVal spriteBatch As SpriteBatch)

        ' A centre origin makes _Position the sprite's centre and its rotation pivot; "/" yields
        ' Double, so a width of 65 gives 32.5.
        Dim originvector As New Vector2(_Texture.Width / 2, _Texture.Height / 2)
        spriteBatch.Draw(_Texture, _Position, Nothing, Color.White, MathHelper.ToRadians(_Rotation), originvector, _scale, SpriteEffects.None, 0.0F)
    End Sub
End Class
End Namespace
