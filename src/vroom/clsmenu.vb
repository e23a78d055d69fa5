' Menu screen that loads a font and a background and then polls the keyboard every update. F1 or
' F2 starts a clsGame with bmplayer set to False or True, F5 opens the controls screen, and Escape
' exits. Each of these keys hands off through the screen manager and then closes the menu. Drawing
' stretches the background over the viewport and lists the keys, inside the sprite batch Begin and
' End that the manager opens.
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics
Imports Microsoft.Xna.Framework.Input

Namespace vroom
Public Class clsmenu
	Inherits screen
	
	Dim game As Microsoft.Xna.Framework.Game
	Dim font1 As SpriteFont
	Dim mygame As clsGame
	Dim mycontrols As clscontrols
	Dim tx_background As Texture2D
	
	Public Sub New(game_ As Microsoft.Xna.Framework.Game)
		game = game_
		' A zero duration makes the transition step divide by zero, so with nonzero elapsed time
		' the first update clamps to 1 and activates the screen.
		IsPopup = True
		TransitionDuration = 0
		game_.Window.Title = "Menu"
	End Sub
	
	Protected Overrides Sub OnLoad()
		font1 = game.Content.Load(Of SpriteFont)("xnb\myfont")
		tx_background = game.Content.Load(Of Texture2D)("xnb\menu")
		MyBase.OnLoad
	End Sub
	
	Private Sub updateinput(ByVal gameTime As GameTime)
		Dim state_ As Microsoft.Xna.Framework.Input.KeyboardState
		state_ = Microsoft.Xna.Framework.Input.Keyboard.GetState
		
		If (state_.IsKeyDown(Keys.F1)) Then
			' If F1 and F2 are held together, only F1's one-player game is created, because F2
			' finds mygame already set.
			If mygame Is Nothing Then
					mygame = New clsGame(game)
					mygame.bmplayer = False
					ScreenManager.ShowScreen(mygame)
					' Close only marks the state, and the manager's update loop then drops the
					' menu from its list.
					MyBase.Close
				End If
		End If
		If (state_.IsKeyDown(Keys.F2)) Then
			If mygame Is Nothing Then
					mygame = New clsGame(game)
					mygame.bmplayer = True
					ScreenManager.ShowScreen(mygame)
					MyBase.Close
				End If
		End If
		
		If (state_.IsKeyDown(Keys.F5)) Then
			If mycontrols Is Nothing Then
					mycontrols = New clscontrols(game)
					ScreenManager.ShowScreen(mycontrols)
					MyBase.Close
				End If
		End If
		
		If (state_.IsKeyDown(Keys.Escape)) Then
			System.Windows.Forms.Application.Exit
		End If
	End Sub
	
	Protected Overrides Sub OnUpdate(ByVal gameTime As GameTime)
		updateinput(gameTime)
		MyBase.OnUpdate(gameTime)
	End Sub
	
	Private Sub DrawBackGround()
		Dim fullscreen_ As Rectangle
		' The rectangle follows the current viewport, so the texture is stretched to fill it
		' whatever its own size.
		fullscreen_ = New Rectangle(0, 0, Me.game.GraphicsDevice.Viewport.Width, Me.game.GraphicsDevice.Viewport.Height)
		ScreenManager.SpriteBatch.Draw(tx_background, fullscreen_, Color.White)
	End Sub
	
	Protected Overrides Sub OnDraw(ByVal gameTime As GameTime)
		game.GraphicsDevice.Clear(Color.Black)
		DrawBackGround
		' The labels sit 20 pixels apart at three-quarter scale.
		ScreenManager.SpriteBatch.DrawString(font1, "F1 - 1 player game", New Vector2(100F, 100F), Color.White, 0F, Vector2.Zero, 0.75F, SpriteEffects.None, 0F)
		ScreenManager.SpriteBatch.DrawString(font1, "F2 - 2 players game", New Vector2(100F, 120F), Color.White, 0F, Vector2.Zero, 0.75F, SpriteEffects.None, 0F)
		ScreenManager.SpriteBatch.DrawString(font1, "F5 - Controls", New Vector2(100F, 140F), Color.White, 0F, Vector2.Zero, 0.75F, SpriteEffects.None, 0F)
		ScreenManager.SpriteBatch.DrawString(font1, "ESC - Exit Game", New Vector2(100F, 160F), Color.White, 0F, Vector2.Zero, 0.75F, SpriteEffects.None, 0F)
		MyBase.OnDraw(gameTime)
	End Sub
End Class
End Namespace
