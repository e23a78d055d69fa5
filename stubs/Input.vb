' Stand-in for XNA 4.0's Microsoft.Xna.Framework.Input: the keyboard is the keys held in the
' game's window; there is no game-pad device, so every pad button reads Released.
Namespace Microsoft.Xna.Framework.Input

Public Class Keyboard
    ''' <summary>
    ''' Filled by the game's window from its KeyDown and KeyUp, emptied when it loses focus.
    ''' </summary>
    Friend Shared ReadOnly Held As New HashSet(Of Keys)()

    Public Shared Function GetState() As KeyboardState
        Return New KeyboardState(Held.ToArray())
    End Function
End Class

Public Structure KeyboardState
    Private ReadOnly down As Keys()

    Friend Sub New(down_ As Keys())
        down = down_
    End Sub

    Public Function IsKeyDown(key As Keys) As Boolean
        Return down IsNot Nothing AndAlso down.Contains(key)
    End Function
End Structure

''' <summary>
''' Windows key codes, as XNA keeps them.
''' </summary>
Public Enum Keys
    Escape = 27
    Left = 37
    Up = 38
    Right = 39
    Down = 40
    D = 68
    Q = 81
    S = 83
    Z = 90
    F1 = 112
    F2 = 113
    F3 = 114
    F5 = 116
    F10 = 121
End Enum

Public Class GamePad
    Public Shared Function GetState(playerIndex As PlayerIndex) As GamePadState
        Return New GamePadState()
    End Function
End Class

Public Structure GamePadState
    Public ReadOnly Property Buttons As GamePadButtons
End Structure

Public Structure GamePadButtons
    Public ReadOnly Property Back As ButtonState
    Public ReadOnly Property A As ButtonState
    Public ReadOnly Property X As ButtonState
    Public ReadOnly Property Y As ButtonState
    Public ReadOnly Property LeftShoulder As ButtonState
    Public ReadOnly Property RightShoulder As ButtonState
End Structure

Public Enum ButtonState
    Released
    Pressed
End Enum

End Namespace
