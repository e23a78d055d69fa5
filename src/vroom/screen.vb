Imports Microsoft.Xna.Framework

Namespace vroom
Public Class screen
	
	''' <summary>
	''' ShowScreen loads a screen only while it is still Uninitialized.
	''' </summary>
	Public State As ScreenState = ScreenState.Uninitialized
    Public ScreenManager As screenmanager
    Public IsPopup As Boolean
    '
    ' Time value for use in transitions
    '
    Protected TransitionTime As Single
    ''' <summary>
    ''' +1 while showing, -1 while hiding.
    ''' </summary>
    Protected TransitionDirection As Integer
	Protected TransitionDuration As Integer = 1
    '
    ' Called when the screen is being shown with transition
    '
    Protected Overridable Sub OnShow()

    End Sub
    '
    ' Shows the screen
    '
    Public Sub Show()
        ' TransitionTime is not reset, so showing a fully shown screen reactivates it on the next
        ' update.
        State = ScreenState.Transitioning
        TransitionDirection = 1
        OnShow()
    End Sub
	'
    ' Called when the screen is being hidden with a transition
    '
    Protected Overridable Sub OnHide()

    End Sub
    '
    ' Hides the screen
    '
    Public Sub Hide()
        State = ScreenState.Transitioning
        TransitionDirection = -1
        OnHide()
    End Sub
	'
    ' Called by the screen manager to load content
    '
    Friend Sub Load(ByVal callback As Action)
        ' If OnLoad throws, State stays LoadingContent.
        State = ScreenState.LoadingContent
        OnLoad()
        State = ScreenState.ContentLoaded
    End Sub
    '
    ' Called by the screen manager to load content
    '
    Protected Overridable Sub OnLoad()

    End Sub
	'
    ' Called when the screen is activated
    '
    Friend Sub Activate()
        State = ScreenState.Active
        OnActivate()
    End Sub
    '
    ' Called when the screen is activated
    '
    Protected Overridable Sub OnActivate()

    End Sub
    '
    ' Called when the screen is deactivated
    '
    Friend Sub Deactivate()
        State = ScreenState.Inactive
        OnDeactivate()
    End Sub
    '
    ' Called when the screen is deactivated
    '
    Protected Overridable Sub OnDeactivate()

    End Sub
	'
    ' Called every frame, call to update the screen
    '
    Protected Overridable Sub OnUpdate(ByVal gameTime As Microsoft.Xna.Framework.GameTime)

    End Sub
    '
    ' Update should be called every frame by the
    ' Screen Manager
    '
    Public Sub Update(ByVal gameTime As Microsoft.Xna.Framework.GameTime)
        ' If we are transitioning, then update time values
        If State = ScreenState.Transitioning Then
            ' Example: a duration of 1 at 60 frames per second adds about 1/60 each frame, so a
            ' full transition takes about a second.
            TransitionTime += CSng(gameTime.ElapsedGameTime.TotalSeconds * TransitionDirection / TransitionDuration)
            ' Strictly greater, so a value landing exactly on 1 activates one frame later.
            If TransitionTime > 1 Then
                TransitionTime = 1
                Activate()
            End If
            If TransitionTime < 0 Then
                TransitionTime = 0
                Deactivate()
            End If
        End If
        ' Runs in every state, including while transitioning.
        OnUpdate(gameTime)
    End Sub
	'
    ' Called every frame, draw screen contents
    '
    Protected Overridable Sub OnDraw(ByVal gameTime As Microsoft.Xna.Framework.GameTime)

    End Sub
	'
    ' Draw should be called every frame by the
    ' Screen Manager
    '
    Public Sub Draw(ByVal gameTime As Microsoft.Xna.Framework.GameTime)
        OnDraw(gameTime)
    End Sub
	'
    ' Called to close the screen. Once closed, the
    ' screen will no longer be drawn or updated
    '
    Friend Sub Close()
        ' Only marks the state; the manager removes the screen when its update pass reaches it.
        State = ScreenState.Closed
    End Sub
End Class
End Namespace
