' Stand-in for XNA 4.0's Microsoft.Xna.Framework.Audio. There is no sound device: sounds keep their
' state (playing, paused, stopped) and play nothing.
Namespace Microsoft.Xna.Framework.Audio

Public Class SoundEffect
    Friend Sub New()
    End Sub

    Public Function Play() As Boolean
        Return True
    End Function

    Public Function CreateInstance() As SoundEffectInstance
        Return New SoundEffectInstance()
    End Function
End Class

Public Class SoundEffectInstance
    Public ReadOnly Property State As SoundState = SoundState.Stopped
    Public Property Volume As Single = 1
    Public Property IsLooped As Boolean

    Friend Sub New()
    End Sub

    Public Sub Play()
        _State = SoundState.Playing
    End Sub

    Public Sub Pause()
        _State = SoundState.Paused
    End Sub

    Public Sub [Resume]()
        _State = SoundState.Playing
    End Sub
End Class

Public Enum SoundState
    Playing
    Paused
    Stopped
End Enum

End Namespace
