' A popup screen that lists the keyboard and gamepad bindings as text and leaves to the menu
' screen when F10 is held. OnLoad fetches the font that OnDraw needs, so loading must come before
' drawing. Each update polls the keyboard; on F10 it creates one menu screen, shows it through
' ScreenManager and closes itself. Drawing clears the device to black and writes every line with
' ScreenManager's shared SpriteBatch.
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Content
Imports Microsoft.Xna.Framework.Graphics
Imports Microsoft.Xna.Framework.Input
Imports System.IO.IsolatedStorage
Imports System.Xml.Serialization
Imports XNA_BASE1.vroom

Namespace vroom
Public Class clscontrols
    Inherits screen

    Private game As Microsoft.Xna.Framework.Game
    Private font1 As SpriteFont
    Private mymenu As clsmenu

    Public Sub New(ByVal game_ As Microsoft.Xna.Framework.Game)

        game = game_
        Me.IsPopup = True
        Me.TransitionDuration = 0
        ' The title is set when the screen is constructed, not when it loads or is shown.
        game_.Window.Title = "Controls"
    End Sub

    Protected Overrides Sub OnLoad()
        ' Loaded through the game's ContentManager; OnDraw uses font1, so it fails if this has not
        ' run.
        font1 = game.Content.Load(Of SpriteFont)("xnb\myfont")
        MyBase.OnLoad()
    End Sub

    Private Sub updateinput(ByVal gameTime As GameTime)
        Dim keyboardState As KeyboardState = Keyboard.GetState()

        ' F10 stays down across several update calls, and mymenu is never cleared, so this guard
        ' lets one screen instance create and show a menu at most once.
        If keyboardState.IsKeyDown(Keys.F10) = True AndAlso mymenu Is Nothing Then
            mymenu = New clsmenu(game)
            ScreenManager.ShowScreen(mymenu)
            ' The menu is shown before this screen is closed.
            Close()
        End If
    End Sub

    Protected Overrides Sub OnUpdate(ByVal gameTime As GameTime)
        updateinput(gameTime)
        MyBase.OnUpdate(gameTime)
    End Sub

    Protected Overrides Sub OnDraw(ByVal gameTime As GameTime)
        ' Clears the whole render target, so anything drawn earlier in the frame is erased.
        game.GraphicsDevice.Clear(Color.Black)

        ' Lines sit 20 pixels apart at 0.75 scale, and each group starts 40 pixels below the end
        ' of the one before.
        ScreenManager.SpriteBatch.DrawString(font1, "Player 1", New Vector2(100, 80), Color.White, 0, Vector2.Zero, 0.75F, SpriteEffects.None, 0)
        ScreenManager.SpriteBatch.DrawString(font1, "UP (or PAD 1 Right Shoulder) - Speed UP", New Vector2(100, 100), Color.White, 0, Vector2.Zero, 0.75F, SpriteEffects.None, 0)
        ScreenManager.SpriteBatch.DrawString(font1, "Down (or PAD 1 Left Shoulder) - Speed Down", New Vector2(100, 120), Color.White, 0, Vector2.Zero, 0.75F, SpriteEffects.None, 0)
        ScreenManager.SpriteBatch.DrawString(font1, "Left (or PAD 1 Button A)  - Rotate Left", New Vector2(100, 140), Color.White, 0, Vector2.Zero, 0.75F, SpriteEffects.None, 0)
        ScreenManager.SpriteBatch.DrawString(font1, "Right (or PAD 1 Button X) - Rotate Right", New Vector2(100, 160), Color.White, 0, Vector2.Zero, 0.75F, SpriteEffects.None, 0)


        ScreenManager.SpriteBatch.DrawString(font1, "Player 2", New Vector2(100, 200), Color.White, 0, Vector2.Zero, 0.75F, SpriteEffects.None, 0)
        ScreenManager.SpriteBatch.DrawString(font1, "Z (or PAD 2 Right Shoulder) - Speed UP", New Vector2(100, 220), Color.White, 0, Vector2.Zero, 0.75F, SpriteEffects.None, 0)
        ScreenManager.SpriteBatch.DrawString(font1, "S (or PAD 2 Left Shoulder) - Speed Down", New Vector2(100, 240), Color.White, 0, Vector2.Zero, 0.75F, SpriteEffects.None, 0)
        ScreenManager.SpriteBatch.DrawString(font1, "Q (or PAD 2 Button A)  - Rotate Left", New Vector2(100, 260), Color.White, 0, Vector2.Zero, 0.75F, SpriteEffects.None, 0)
        ScreenManager.SpriteBatch.DrawString(font1, "D (or PAD 2 Button X) - Rotate Right", New Vector2(100, 280), Color.White, 0, Vector2.Zero, 0.75F, SpriteEffects.None, 0)

        ScreenManager.SpriteBatch.DrawString(font1, "General", New Vector2(100, 320), Color.White, 0, Vector2.Zero, 0.75F, SpriteEffects.None, 0)
        ScreenManager.SpriteBatch.DrawString(font1, "F3 - Start Game", New Vector2(100, 340), Color.White, 0, Vector2.Zero, 0.75F, SpriteEffects.None, 0)
        ScreenManager.SpriteBatch.DrawString(font1, "F10 - Back to main menu", New Vector2(100, 360), Color.White, 0, Vector2.Zero, 0.75F, SpriteEffects.None, 0)

        ' The exit hint is drawn at half scale, 60 pixels below the last binding.
        ScreenManager.SpriteBatch.DrawString(font1, "Press F10 to leave this screen", New Vector2(100, 420), Color.White, 0, Vector2.Zero, 0.5F, SpriteEffects.None, 0)

        ' The base draw runs after this screen's own text.
        MyBase.OnDraw(gameTime)
    End Sub
End Class
End Namespace
