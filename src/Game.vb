Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Audio
Imports Microsoft.Xna.Framework.Content
Imports Microsoft.Xna.Framework.GamerServices
Imports Microsoft.Xna.Framework.Graphics
Imports Microsoft.Xna.Framework.Input
Imports Microsoft.Xna.Framework.Media

''' <summary>
''' This is the main type for your game
''' </summary>
Public Class Game
    Inherits Microsoft.Xna.Framework.Game

    ''' <summary>
    ''' True while no lap is running: updateinput returns before moving the car, and F1 clears
    ''' it.
    ''' </summary>
    Dim bover As Boolean = True
    Dim graphics As GraphicsDeviceManager
    Dim spriteBatch As SpriteBatch
    Dim tx_voiture As Texture2D
    Dim pos_voiture As Vector2 = Vector2.Zero
    Dim Rotate_voiture As Single = 0
    ''' <summary>
    ''' The car is drawn at a tenth of its texture size.
    ''' </summary>
    Dim scale As Single = 0.1
    ''' <summary>
    ''' Speed in pixels per update. Up raises it by 0.05 while below 4, so it stays roughly
    ''' between 0 and 4.
    ''' </summary>
    Dim intstep As Single = 0
    ''' <summary>
    ''' Degrees turned per update. Speed adds a tenth of itself, so at speed 4 a turn is 3.4
    ''' degrees.
    ''' </summary>
    Dim introtate As Single = 3
    Dim tx_background As Texture2D
    Dim msg1 As String = "."
    Dim msg2 As String = "."
    Dim font1 As SpriteFont
    Dim klaxon As SoundEffect
    Dim accelere As SoundEffect
    Dim accelereinstance As SoundEffectInstance
    Dim rcline As Rectangle

    Dim start As Integer
    Dim lapse As Single

    ''' <summary>
    ''' Runs from 1 to 8, and the content folder needs a matching background1 to background8.
    ''' </summary>
    Dim track As Integer = 1 ' starting track

    Public Sub New()
        graphics = New GraphicsDeviceManager(Me)
        Window.Title = "Vrooom"
        graphics.PreferredBackBufferWidth = 800
        graphics.PreferredBackBufferHeight = 500
    End Sub

    ''' <summary>
    ''' Allows the game to perform any initialization it needs to before starting to run.
    ''' This is where it can query for any required services and load any non-graphic
    ''' related content.  Calling base.Initialize will enumerate through any components
    ''' and initialize them as well.
    ''' </summary>
    Protected Overrides Sub Initialize()
        spriteBatch = New SpriteBatch(GraphicsDevice)
        ' startx, starty and rcline are read only after set_track, so the car starts on
        ' whatever track it leaves.
        set_track(track)
        pos_voiture.X = startx
        pos_voiture.Y = starty
        rcline = mdlcircuit.rcline
        MyBase.Initialize()
    End Sub

    ''' <summary>
    ''' LoadContent will be called once per game and is the place to load
    ''' all of your content.
    ''' </summary>
    Protected Overrides Sub LoadContent()
        MyBase.LoadContent()
        tx_background = Content.Load(Of Texture2D)("xnb\background" + track.ToString)
        tx_voiture = Content.Load(Of Texture2D)("xnb\car_rouge")
        font1 = Content.Load(Of SpriteFont)("xnb\myfont")
        klaxon = Content.Load(Of SoundEffect)("xnb\klaxon")
        accelere = Content.Load(Of SoundEffect)("xnb\accelere2")
        accelereinstance = accelere.CreateInstance
    End Sub

    ''' <summary>
    ''' UnloadContent will be called once per game and is the place to unload
    ''' all content.
    ''' </summary>
    Protected Overrides Sub UnloadContent()
        MyBase.UnloadContent()
    End Sub

    ' mouvement and rotation
    Private Sub MoveEntity(speed As Single)
        ' Angle 0 points along +X. Because screen Y grows downward, rising angles turn the car
        ' clockwise.
        Dim movement As Vector2 = New Vector2(Math.Cos(MathHelper.ToRadians(Rotate_voiture)), Math.Sin(MathHelper.ToRadians(Rotate_voiture)))
        movement.Normalize()
        ' Movement happens before the keys are read, so a speed change applies from the next
        ' update.
        pos_voiture += movement * speed
    End Sub

    ''' <summary>
    ''' Stops the lap and pauses the engine sound without touching start. The next F1 stamps a
    ''' new start time.
    ''' </summary>
    Private Sub over()
        pos_voiture.X = startx
        pos_voiture.Y = starty
        Rotate_voiture = 0
        intstep = 0
        bover = True
        If accelereinstance.State = SoundState.Playing Then accelereinstance.Pause()
    End Sub

    ''' <summary>
    ''' Runs on every update while F1 is held, so holding it keeps restarting the timer.
    ''' </summary>
    Private Sub startme()
        start = Environment.TickCount
        pos_voiture.X = startx
        pos_voiture.Y = starty
        Rotate_voiture = 0
        intstep = 0
        bover = False
    End Sub

    ''' <summary>
    ''' Leaves rotation and speed alone, because over() has already zeroed them by this point.
    ''' </summary>
    Private Sub resetme()
        pos_voiture.X = startx
        pos_voiture.Y = starty
        rcline = mdlcircuit.rcline
    End Sub

    Private Sub save_scores()
        ' Append creates scores.txt if it is missing and adds one line per finished lap.
        Dim fs As New System.IO.FileStream(System.Windows.Forms.Application.StartupPath + "\scores.txt", IO.FileMode.Append)
        Dim sw As New IO.StreamWriter(fs)
        ' Now and lapse use the current culture, so date and decimal separators vary by
        ' machine.
        sw.WriteLine("player1;" + Now.ToString + ";" + track.ToString + ";" + lapse.ToString)
        sw.Close()
        fs.Close()
    End Sub

    Private Sub updateinput(gameTime As GameTime)
        Dim kstate As KeyboardState = Keyboard.GetState()
        Dim pixelV(1) As Integer

        If kstate.IsKeyDown(Keys.F1) Then
            startme()
        End If

        If kstate.IsKeyDown(Keys.F10) Then
            msg1 = "."
            msg2 = "."
            over()
        End If

        If bover Then
            Return
        End If

        MoveEntity(intstep)

        If intstep > 0 Then
            If accelereinstance.State = SoundState.Stopped Then
                accelereinstance.Volume = 0.75
                accelereinstance.IsLooped = True
                accelereinstance.Play()
            Else
                accelereinstance.Resume()
            End If
        End If
        If intstep <= 0 Then
            If accelereinstance.State = SoundState.Playing Then
                accelereinstance.Pause()
            End If
        End If

        If kstate.IsKeyDown(Keys.Right) Then
            Rotate_voiture += introtate + intstep / 10
            ' Keeps the angle between 0 and 360 so it never grows without bound.
            If Rotate_voiture > 360 Then
                Rotate_voiture = Rotate_voiture - 360
            End If
        End If
        If kstate.IsKeyDown(Keys.Left) Then
            Rotate_voiture -= introtate + intstep / 10
            If Rotate_voiture < 0 Then
                Rotate_voiture = Rotate_voiture + 360

            End If
        End If
        If kstate.IsKeyDown(Keys.Up) Then
            If intstep < 4 Then
                intstep += 0.05
            End If
        End If
        If kstate.IsKeyDown(Keys.Down) Then
            If intstep > 0 Then
                intstep -= 0.05
            End If
        End If


        ' The bounds are inclusive. startx,starty must lie outside rcline, or the lap ends on
        ' the first update.
        If pos_voiture.X >= rcline.X And pos_voiture.X <= rcline.X + rcline.Width Then
            If pos_voiture.Y >= rcline.Y And pos_voiture.Y <= rcline.Y + rcline.Height Then
                over()
                ' TickCount is in milliseconds, so 83450 ms gives 83.45 seconds.
                lapse = (Environment.TickCount - start) / 1000
                save_scores()
                ' The modal box blocks the game loop until the player answers.
                Dim res As MsgBoxResult = MsgBox("Voulez - vous Continuer ?", MsgBoxStyle.Critical + MsgBoxStyle.YesNo, "Vrooom")
                If res = vbYes Then
                    track += 1
                    ' After track 8 the game wraps back to track 1.
                    If track = 9 Then
                        track = 1
                    End If
                    set_track(track)
                    resetme()
                    tx_background = Content.Load(Of Texture2D)("xnb\background" + track.ToString)
                Else
                    System.Windows.Forms.Application.Exit()
                End If
            End If
        End If

        ' The pixel is sampled in texture coordinates, so the background should match the
        ' 800x500 drawing size to line up with what is shown.
        If pos_voiture.X >= 0 And pos_voiture.X < tx_background.Width And pos_voiture.Y >= 0 And pos_voiture.Y < tx_background.Height Then
            ' Reads the pixel as one packed 32-bit value. For a Color texture, opaque white
            ' reads as -1 and passes, while opaque black reads as -16777216 and counts as a
            ' hit.
            ' Int keeps the pixel inside the texture, where rounding could reach its width or height.
            tx_background.GetData(0, New Rectangle(Int(pos_voiture.X), Int(pos_voiture.Y), 1, 1), pixelV, 0, 1)
            If pixelV(0) * -1 > 1000 Then
                klaxon.Play()
                ' Speed drops to 0.5 rather than zero, so the car can still crawl off the bad
                ' pixel.
                intstep = 0.5
            End If
        End If

    End Sub

    ''' <summary>
    ''' Allows the game to run logic such as updating the world,
    ''' checking for collisions, gathering input, and playing audio.
    ''' </summary>
    ''' <param name="gameTime">Provides a snapshot of timing values.</param>
    Protected Overrides Sub Update(gameTime As GameTime)
        ' Allows the game to exit
        If GamePad.GetState(PlayerIndex.One).Buttons.Back = ButtonState.Pressed Then
            Me.Exit()
        End If

        updateinput(gameTime)

        If bover = False Then
            msg1 = "Time: " + ((Environment.TickCount - start) / 1000).ToString
            msg2 = "Speed: " + FormatNumber(intstep.ToString, 2)
        End If

        MyBase.Update(gameTime)
    End Sub

    Private Sub DrawBackGround()
        ' Stretches the background over the whole viewport, whatever the texture size.
        Dim rc_background As Rectangle = New Rectangle(0, 0, GraphicsDevice.Viewport.Width, GraphicsDevice.Viewport.Height)
        spriteBatch.Draw(tx_background, rc_background, Color.White)
    End Sub

    ''' <summary>
    ''' This is called when the game should draw itself.
    ''' </summary>
    ''' <param name="gameTime">Provides a snapshot of timing values.</param>
    Protected Overrides Sub Draw(gameTime As GameTime)
        Dim origine As Vector2
        Static texline As Texture2D

        GraphicsDevice.Clear(Color.Black)


        ' A centred origin makes the car rotate about its middle, so pos_voiture is the car's
        ' centre.
        origine = New Vector2(tx_voiture.Width / 2, tx_voiture.Height / 2)

        ' rc pour la ligne de départ, made on the first draw and kept for the next ones
        If texline Is Nothing Then
            texline = New Texture2D(GraphicsDevice, 1, 1, False, SurfaceFormat.Color)
            texline.SetData(Of Color)(New Color() {Color.White})
        End If

        spriteBatch.Begin(SpriteSortMode.Deferred, BlendState.AlphaBlend)
        ' draw le background
        Me.DrawBackGround()

        spriteBatch.DrawString(font1, msg1, New Vector2(windowx, windowy), Color.White, 0, Vector2.Zero, 0.75, SpriteEffects.None, 0)
        spriteBatch.DrawString(font1, "Track: " + track.ToString, New Vector2(windowx, windowy + 20), Color.White, 0, Vector2.Zero, 0.75, SpriteEffects.None, 0)
        spriteBatch.DrawString(font1, msg2, New Vector2(windowx, windowy + 40), Color.White, 0, Vector2.Zero, 0.75, SpriteEffects.None, 0)
        ' The 1x1 white texture is stretched over rcline to paint the line as a solid box.
        spriteBatch.Draw(texline, rcline, Color.White)
        spriteBatch.Draw(tx_voiture, pos_voiture, Nothing, Color.White, MathHelper.ToRadians(Rotate_voiture), origine, scale, SpriteEffects.None, 0)
        spriteBatch.End()

        MyBase.Draw(gameTime)
    End Sub

    Private Sub detect_collision()
        Dim x_voiture, y_voiture As Integer
        Dim largeur_voiture, hauteur_voiture As Integer

        x_voiture = CInt(pos_voiture.X)
        y_voiture = CInt(pos_voiture.Y)

        largeur_voiture = tx_voiture.Width * scale
        hauteur_voiture = tx_voiture.Height * scale
        Dim rc_voiture As Rectangle = New Rectangle(x_voiture, y_voiture, largeur_voiture, hauteur_voiture)

        Dim rgb_voiture((tx_voiture.Height * tx_voiture.Width) - 1) As Color
        tx_voiture.GetData(rgb_voiture)

        Dim rc_background As Rectangle = New Rectangle(0, 0, tx_background.Width, tx_background.Height)
        Dim rgb_background((tx_background.Height * tx_background.Width) - 1) As Color
        tx_background.GetData(rgb_background)

        If IntersectPixels(rc_voiture, rgb_voiture, rc_background, rgb_background) Then
            msg1 = "NOK " & CInt(pos_voiture.X) & "," & CInt(pos_voiture.Y) & "," & Rotate_voiture.ToString
        Else
            msg1 = "ok " & CInt(pos_voiture.X) & "," & CInt(pos_voiture.Y) & "," & Rotate_voiture.ToString
        End If
    End Sub

    Private Function IntersectPixels(ByVal rectangleA As Rectangle, ByVal dataA() As Color, ByVal rectangleB As Rectangle, ByVal dataB() As Color) As Boolean ' this only works if png contain alpha
        Dim top As Integer = Math.Max(rectangleA.Top, rectangleB.Top)
        Dim bottom As Integer = Math.Min(rectangleA.Bottom, rectangleB.Bottom)
        Dim left As Integer = Math.Max(rectangleA.Left, rectangleB.Left)
        Dim right As Integer = Math.Min(rectangleA.Right, rectangleB.Right)

        ' For each row of pixels in the intersecting rectangle.
        For y As Integer = top To bottom
            ' For each pixel with the row of the intersecting rectangle.
            For x As Integer = left To right
                ' Get the color of the current pixel in each object.
                Dim indexA As Integer = (x - rectangleA.Left) + (y - rectangleA.Top) * rectangleA.Width
                Dim indexB As Integer = (x - rectangleB.Left) + (y - rectangleB.Top) * rectangleB.Width

                If indexA >= dataA.Count Then
                    indexA = dataA.Count - 1
                End If
                If indexB >= dataB.Count Then
                    indexB = dataB.Count - 1
                End If

                Dim colorA As Color = dataA(indexA)
                Dim colorB As Color = dataB(indexB)

                ' If both pixels are not completely transparent,
                If (colorA.A <> 0) And (colorB.A <> 0) Then
                    ' then an intersection has been found.
                    Return True
                End If
            Next
        Next

        ' No intersection found.
        Return False

    End Function
End Class
