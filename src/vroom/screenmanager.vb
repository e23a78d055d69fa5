Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics

Namespace vroom
Public Class screenmanager
	Implements IScreenManager, IUpdateable, IDrawable
	Public Game As Microsoft.Xna.Framework.Game
	Public SpriteBatch As SpriteBatch
    Dim screens As New List(Of screen)()
    Dim screensToDraw As Stack(Of screen)
    Public Width As Integer
    Public Height As Integer
    '
    ' The constructor creates the screen manager and
    ' loads any resources
    '
    Public Sub New(ByVal game_ As Microsoft.Xna.Framework.Game)
        Game = game_
        ' The graphics device must already exist when the manager is built.
        SpriteBatch = New SpriteBatch(game_.GraphicsDevice)
        screensToDraw = New Stack(Of screen)()
        ' Captured once and not refreshed if the viewport changes later.
        Width = game_.GraphicsDevice.Viewport.Width
        Height = game_.GraphicsDevice.Viewport.Height
    End Sub
    '
    ' Shows the screen, loading it first if it is new
    '
    Public Sub ShowScreen(ByVal Screen_ As screen)
        ' An already listed screen is moved to the end, on top, without reloading or reassigning
        ' its manager.
        If screens.Contains(Screen_) Then
            screens.Remove(Screen_)
        Else
            Screen_.ScreenManager = Me
            If Screen_.State = ScreenState.Uninitialized Then
                Screen_.Load(Nothing)
                ' we pass Nothing here to just
                ' load right away
            End If
        End If

        ' Always restarts the show transition, for new and existing screens alike.
        Screen_.Show()

        ' The screen is added to the end of the list,
        ' so that it will be drawn last and therefore
        ' appear on top.
        screens.Add(Screen_)
    End Sub
    '
    ' Phase out the specified screen
    '
    Public Sub HideScreen(ByVal screen_ As screen)
        ' The screen stays listed after hiding and is skipped once Inactive.
        screen_.Hide()
    End Sub
    '
    ' Close the screen and remove it
    '
    Public Sub CloseScreen(ByVal screen_ As screen)
        screen_.Close()
    End Sub
    '
    ' Called once per frame, we should be drawing
    ' the specified screen; SO WE'RE DRAWING IT.
    ' Pop it from the stack since we don't need to
    ' store it anymore. Then tell it to draw, making sure
    ' we call Begin and End since every screen will
    ' use sprite batch
    '
    Public Sub Draw(ByVal gameTime As GameTime) Implements Microsoft.Xna.Framework.IDrawable.Draw
        ' One Begin/End pair covers every screen, so screens must not call Begin or End
        ' themselves.
        SpriteBatch.Begin()

        ' Popping empties the stack, so a Draw without a preceding Update draws nothing. Update
        ' pushed the top screen first, so the bottom one is drawn first and the top one last.
        While screensToDraw.Count > 0
            Dim screen As screen = screensToDraw.Pop()
            screen.Draw(gameTime)
        End While

        SpriteBatch.[End]()
    End Sub
    Public ReadOnly Property DrawOrder() As Integer Implements Microsoft.Xna.Framework.IDrawable.DrawOrder
        Get
            Return 0
        End Get
    End Property
    Public Event DrawOrderChanged As EventHandler(Of EventArgs) Implements Microsoft.Xna.Framework.IDrawable.DrawOrderChanged
    Public ReadOnly Property Visible() As Boolean Implements Microsoft.Xna.Framework.IDrawable.Visible
        Get
            Return True
        End Get
    End Property
    Public Event VisibleChanged As EventHandler(Of EventArgs) Implements Microsoft.Xna.Framework.IDrawable.VisibleChanged
    Public Sub Initialize() Implements Microsoft.Xna.Framework.IGameComponent.Initialize
    End Sub
    Public ReadOnly Property Enabled() As Boolean Implements Microsoft.Xna.Framework.IUpdateable.Enabled
        Get
            Return True
        End Get
    End Property
    Public Event EnabledChanged As EventHandler(Of EventArgs) Implements Microsoft.Xna.Framework.IUpdateable.EnabledChanged
    '
    ' Updates screens. It goes through the screens in reverse
    ' order (from top of stack to bottom of stack). For each
    ' screen we call its Update() function, then push it onto
    ' the stack so that we know which screens to draw later.
    ' If a screen is not IsPopup, then it's the last screen we
    ' should draw.
    '
    Public Sub Update(ByVal gameTime As Microsoft.Xna.Framework.GameTime) Implements Microsoft.Xna.Framework.IUpdateable.Update
        ' Stop drawing old screens
        screensToDraw.Clear()

        ' Walking downward keeps RemoveAt from shifting unvisited indices, and screens shown
        ' during this pass land above i and wait for the next frame.
        For i As Integer = screens.Count - 1 To 0 Step -1
            Dim screen = screens(i)
            screen.Update(gameTime)
            ' Inactive screens are not drawn but do not block the screens beneath them.
            If (screen.State <> ScreenState.Inactive) And (screen.State <> ScreenState.Closed) Then
                screensToDraw.Push(screen)
                ' A visible non-popup also stops the screens below it from being updated, not just
                ' drawn.
                If Not screen.IsPopup Then
                    Exit For
                End If
            End If
            ' If it was completely closed, remove it from
            ' our list
            If screen.State = ScreenState.Closed Then
                screens.RemoveAt(i)
            End If
        Next
    End Sub
    Public ReadOnly Property UpdateOrder() As Integer Implements Microsoft.Xna.Framework.IUpdateable.UpdateOrder
        Get
            Return 1
        End Get
    End Property
    Public Event UpdateOrderChanged As EventHandler(Of EventArgs) Implements Microsoft.Xna.Framework.IUpdateable.UpdateOrderChanged
End Class
End Namespace
