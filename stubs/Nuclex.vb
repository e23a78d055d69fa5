' Stand-in for Nuclex.Input: an input manager that registers itself as the game's input service
' and hands game-pad reads on to XNA's GamePad (pad 1 = Five = PlayerIndex.One, pad 2 = Six).
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Input

Namespace Nuclex.Input

Public Interface IInputService
End Interface

Public Enum ExtendedPlayerIndex
    One
    Two
    Three
    Four
    Five
    Six
    Seven
    Eight
End Enum

Public Interface IGamePad
    Function GetState() As GamePadState
End Interface

Public Class InputManager
    Implements IInputService, IGameComponent

    Public Sub New(services As GameServiceContainer, windowHandle As IntPtr)
        services.AddService(GetType(IInputService), Me)
    End Sub

    Public Sub Initialize() Implements IGameComponent.Initialize
    End Sub

    ''' <summary>
    ''' Five to Eight are XNA's pads One to Four (and so are One to Four).
    ''' </summary>
    Public Function GetGamePad(playerIndex As ExtendedPlayerIndex) As IGamePad
        Return New XnaGamePad(CType(playerIndex Mod 4, PlayerIndex))
    End Function

    Private Class XnaGamePad
        Implements IGamePad

        Private ReadOnly index As PlayerIndex

        Public Sub New(index_ As PlayerIndex)
            index = index_
        End Sub

        Public Function GetState() As GamePadState Implements IGamePad.GetState
            Return GamePad.GetState(index)
        End Function
    End Class
End Class

End Namespace
