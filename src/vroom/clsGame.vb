' Runs the race screen for one car, or two when bmplayer is set, on a track picture whose start
' point and finish rectangle come from mdlcircuit. Each frame OnUpdate polls the control keys,
' then the player 1 handler and, if enabled, the player 2 handler; OnDraw then paints the
' background, the timer text, the finish line and the cars. The handlers share bover, which stops
' all driving while True, and start, track and rcline. Driving into rcline ends the race, appends
' the time to a scores file and asks whether to continue on the next track.
Imports System.IO
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics
Imports Microsoft.Xna.Framework.Audio
Imports Microsoft.Xna.Framework.Input

Namespace vroom

Public Class clsGame
    Inherits screen


    ''' <summary>
    ''' True while no race is running; both driving handlers return at once on it, so nothing moves
    ''' until startme clears it.
    ''' </summary>
    Private bover As Boolean = True
    Private game As Microsoft.Xna.Framework.Game
    Private input As Nuclex.Input.InputManager
    ''' <summary>
    ''' Draw scale for both cars, also used to shrink the texture size in the right and bottom wall
    ''' tests.
    ''' </summary>
    Private scale As Single = 0.1F
    ''' <summary>
    ''' Base turn in degrees per frame; speed/10 is added to it, so at the top speed of 4 a car
    ''' turns 3.4 degrees a frame.
    ''' </summary>
    Private introtate As Single = 3.0F
    Private tx_voiture2 As Texture2D
    Private pos_voiture2 As Vector2 = Vector2.Zero
    Private Rotate_voiture2 As Single = 0.0F
    ''' <summary>
    ''' Speed of the second car in pixels per frame, changed in 0.05 steps up to about 4.
    ''' </summary>
    Private intstep2 As Single = 0.0F
    Private tx_background As Texture2D
    Private msg1 As String = "0.0"
    Private msg2 As String = "0.0"
    Private font1 As SpriteFont
    Private klaxon As SoundEffect
    Private accelere As SoundEffect
    Private accelereinstance As SoundEffectInstance
    Private rcline As Rectangle
    ''' <summary>
    ''' Environment.TickCount in milliseconds when the race was started; the lap time and the
    ''' on-screen timer are measured from it.
    ''' </summary>
    Private start As Integer
    Private lapse As Single
    ''' <summary>
    ''' Track number from 1 to 8; it picks both the background asset and the data
    ''' mdlcircuit.set_track loads.
    ''' </summary>
    Private track As Integer = 1
    Private voiture As clscar
    Private mymenu As clsmenu
    ''' <summary>
    ''' When True the second car is updated and drawn; otherwise pos_voiture2 and intstep2 are left
    ''' untouched.
    ''' </summary>
    Public bmplayer As Boolean = False

    Public Sub New(ByVal game_ As Microsoft.Xna.Framework.Game)


        MyBase.New()
        game = game_
        Me.IsPopup = True
        Me.TransitionDuration = 0
        ' Reuses an input service already registered on the game, so a new game screen does not
        ' add a second InputManager component; the cast requires that service to be an
        ' InputManager.
        If game_.Services.GetService(GetType(Nuclex.Input.IInputService)) Is Nothing Then
            input = New Nuclex.Input.InputManager( _
                    game_.Services, game_.Window.Handle)
            game_.Components.Add(input)
        Else
            input = CType( _
                game_.Services.GetService( _
                    GetType(Nuclex.Input.IInputService) _
                ), Nuclex.Input.InputManager _
            )
        End If

        game_.Window.Title = "Vrooom"


    End Sub

    Protected Overrides Sub OnLoad()

        ''''''background
        tx_background = game.Content.Load(Of Texture2D)("xnb\background" & track.ToString)

        ' The player 1 car must exist before resetme runs below, because resetme writes its
        ' position, speed and rotation.
        voiture = New clscar(game.Content.Load(Of Texture2D)("xnb\car_vert"), _
                      scale, New Vector2(mdlcircuit.startx, mdlcircuit.starty), Vector2.Zero, 0, 0)


        tx_voiture2 = game.Content.Load(Of Texture2D)("xnb\car_bleu")
        font1 = game.Content.Load(Of SpriteFont)("xnb\myfont")
        klaxon = game.Content.Load(Of SoundEffect)("xnb\klaxon")
        accelere = game.Content.Load(Of SoundEffect)("xnb\accelere2")
        accelereinstance = accelere.CreateInstance()
        ' Loads the current track into mdlcircuit and puts both cars on its start; bover stays
        ' True, so they wait for F3.
        resetme()
        MyBase.OnLoad()

    End Sub

    ''' <summary>
    ''' Moves the second car speed pixels along its heading. With Y growing downward, 0 degrees
    ''' heads right and 90 degrees gives (0,1), heading down the screen.
    ''' </summary>
    Private Sub MoveEntity2(ByVal speed As Single)
        Dim velocity As New Vector2( _
             Math.Cos(MathHelper.ToRadians(Me.Rotate_voiture2)), _
             Math.Sin(MathHelper.ToRadians(Me.Rotate_voiture2)))
        velocity.Normalize()
        pos_voiture2 += velocity * speed
    End Sub

    ''' <summary>
    ''' Stops the race, pauses the engine sound and puts both cars back on the start; start is left
    ''' unchanged so the lap time can still be read from it.
    ''' </summary>
    Private Sub end_track()
        resetme()
        bover = True
        If accelereinstance.State = SoundState.Playing Then accelereinstance.Pause()

    End Sub

    ''' <summary>
    ''' Takes the tick count before resetting, then lets the handlers drive. Pressing F3 during a
    ''' race restarts both the timer and the car positions.
    ''' </summary>
    Private Sub startme()
        start = Environment.TickCount
        resetme()
        bover = False
    End Sub

    Private Sub resetme()
        ' set_track must run first, since startx, starty and rcline read below come from the track
        ' it loads.
        mdlcircuit.set_track(track)
        msg1 = ""
        msg2 = ""
        ' The two cars start 10 pixels above and below the start point, both facing 0 degrees
        ' (right).
        voiture._Position.X = mdlcircuit.startx
        voiture._Position.Y = mdlcircuit.starty - 10
        pos_voiture2.X = mdlcircuit.startx
        pos_voiture2.Y = mdlcircuit.starty + 10
        voiture._speed = 0.0F
        intstep2 = 0.0F
        voiture._Rotation = 0.0F
        Rotate_voiture2 = 0.0F
        rcline = mdlcircuit.rcline
    End Sub

    ''' <summary>
    ''' Appends one line, name;current date and time;track;seconds, to scores.txt in the application
    ''' folder, for example player2;…;3;42.5. FileMode.Append creates the file when it does not
    ''' exist yet.
    ''' </summary>
    Private Sub save_scores(ByVal playername As String)
        Dim fs As New FileStream(System.Windows.Forms.Application.StartupPath & "\scores.txt", FileMode.Append)
        Dim w As New StreamWriter(fs)

        w.WriteLine(playername & ";" & Now.ToString & ";" & track.ToString & _
                    ";" & lapse.ToString)
        w.Close()
        fs.Close()
    End Sub

    'le 2eme joueur
    Private Sub updateinput2(ByVal gameTime As GameTime)

        Dim keystate As KeyboardState = Keyboard.GetState()
        Dim pixelV(1) As Integer

        If bover = True Then Return

        ' Moves with the speed left from the previous frame, before this frame's keys change it.
        MoveEntity2(intstep2)
        ' Both players drive the same looping engine sound: it is started at 0.75 volume when
        ' stopped, else resumed, and paused below when speed is zero.
        If intstep2 > 0 Then
            'gestion du son lors de l'accelération
            If accelereinstance.State = SoundState.Stopped Then
                accelereinstance.Volume = 0.75F
                accelereinstance.IsLooped = True
                accelereinstance.Play()
            Else
                accelereinstance.Resume()
            End If
        End If

        If intstep2 <= 0 Then
            If accelereinstance.State = SoundState.Playing Then accelereinstance.Pause()
        End If


        ' Player 2 uses D, Q, Z and S or gamepad Six. Or does not short-circuit, so the gamepad
        ' state is read even when the key is down.
        If keystate.IsKeyDown(Keys.D) Or _
            input.GetGamePad(Nuclex.Input.ExtendedPlayerIndex.Six).GetState.Buttons.X = ButtonState.Pressed Then

            ' At intstep2 = 2 this turns 3 + 0.2 = 3.2 degrees; the wrap keeps the angle between 0
            ' and 360.
            Rotate_voiture2 += (introtate + intstep2 / 10)
            If Rotate_voiture2 > 360 Then
                Rotate_voiture2 -= 360
            End If
        End If


        If keystate.IsKeyDown(Keys.Q) Or _
           input.GetGamePad(Nuclex.Input.ExtendedPlayerIndex.Six).GetState.Buttons.A = ButtonState.Pressed Then

            Rotate_voiture2 -= (introtate + intstep2 / 10)
            If Rotate_voiture2 < 0 Then
                Rotate_voiture2 += 360
            End If
        End If


        If keystate.IsKeyDown(Keys.Z) Or _
           input.GetGamePad(Nuclex.Input.ExtendedPlayerIndex.Six).GetState.Buttons.RightShoulder = ButtonState.Pressed Then

            ' Speed grows 0.05 a frame while held, so reaching 4 from a stop takes about 80
            ' frames.
            If intstep2 < 4 Then intstep2 += 0.05
        End If


        If keystate.IsKeyDown(Keys.S) Or _
           input.GetGamePad(Nuclex.Input.ExtendedPlayerIndex.Six).GetState.Buttons.LeftShoulder = ButtonState.Pressed Then

            If intstep2 > 0 Then intstep2 -= 0.05
        End If


        'cloture
        If pos_voiture2.X >= rcline.X And pos_voiture2.X <= (rcline.X + rcline.Width) _
           And pos_voiture2.Y >= rcline.Y And pos_voiture2.Y <= (rcline.Y + rcline.Height) Then

            ' end_track sets bover and resets the cars but leaves start alone, so the lap time
            ' below is still measured from the race start.
            end_track()
            ' VB's / divides as floating point, so 42500 ms gives 42.5 seconds.
            lapse = (Environment.TickCount - start) / 1000

            save_scores("player2")
            ' MsgBox blocks the game loop until answered; No closes the whole application.
            If (MsgBox("Player2 Gagne - Continuer ?", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "Vrooom")) = MsgBoxResult.Yes Then

                track += 1
                ' Track 8 plus one wraps back to 1, so play cycles through tracks 1 to 8.
                If track = 9 Then track = 1

                ' Loads the new track's data and finish line before its background; the race stays
                ' stopped until F3.
                resetme()
                tx_background = game.Content.Load(Of Texture2D)("xnb\background" & track.ToString)

            Else
                System.Windows.Forms.Application.Exit()

            End If

        End If

        'test collision mur

        If pos_voiture2.X > game.GraphicsDevice.Viewport.Width - (tx_voiture2.Width * scale) Then
            ' A car past the right edge, e.g. 800 wide, is put back at 760 and stopped; the other
            ' three walls do the same 40 pixels from their edge.
            pos_voiture2.X = game.GraphicsDevice.Viewport.Width - 40
            intstep2 = 0
        End If

        If pos_voiture2.X <= 0 Then
            pos_voiture2.X = 40
            intstep2 = 0
        End If

        If pos_voiture2.Y >= game.GraphicsDevice.Viewport.Height - (tx_voiture2.Height * scale) Then
            pos_voiture2.Y = game.GraphicsDevice.Viewport.Height - 40
            intstep2 = 0
        End If

        If pos_voiture2.Y <= 0 Then
            pos_voiture2.Y = 40
            intstep2 = 0
        End If


        If pos_voiture2.X >= 0 And pos_voiture2.X < Me.tx_background.Width And _
           pos_voiture2.Y >= 0 And pos_voiture2.Y < Me.tx_background.Height Then

            ' Reads the one background pixel under the car's point as a packed Integer, only when
            ' that point lies inside the texture.
            Me.tx_background.GetData(Of Integer)(0, New Rectangle(pos_voiture2.X, pos_voiture2.Y, 1, 1), pixelV, 0, 1)
            ' When that packed value is below -1000 the speed is forced to 0.5, so on such pixels
            ' the car crawls at that speed whatever the keys do.
            If pixelV(0) * (-1) > 1000 Then
                intstep2 = 0.5
            End If
        End If


    End Sub

    ''' <summary>
    ''' Same rules as the player 2 handler, but on the clscar fields with the arrow keys and gamepad
    ''' Five. It sets _Direction instead of moving the car; voiture.Update is called at the end of
    ''' OnUpdate.
    ''' </summary>
    Private Sub updateinput(ByVal gameTime As GameTime)

        Dim keystate As KeyboardState = Keyboard.GetState()
        Dim pixelV(1) As Integer

        If bover = True Then Return

        If voiture._speed > 0 Then 'gestion du son lors de l'accelération

            If accelereinstance.State = SoundState.Stopped Then
                accelereinstance.Volume = 0.75F
                accelereinstance.IsLooped = True
                accelereinstance.Play()
            Else
                accelereinstance.Resume()
            End If
        End If

        If voiture._speed <= 0 Then
            If accelereinstance.State = SoundState.Playing Then accelereinstance.Pause()
        End If


        If keystate.IsKeyDown(Keys.Right) Or _
            input.GetGamePad(Nuclex.Input.ExtendedPlayerIndex.Five).GetState.Buttons.X = ButtonState.Pressed Then

            voiture._Rotation += (introtate + voiture._speed / 10)
            If voiture._Rotation > 360 Then
                voiture._Rotation -= 360
            End If
        End If


        If keystate.IsKeyDown(Keys.Left) Or _
           input.GetGamePad(Nuclex.Input.ExtendedPlayerIndex.Five).GetState.Buttons.A = ButtonState.Pressed Then

            voiture._Rotation -= (introtate + voiture._speed / 10)
            If voiture._Rotation < 0 Then
                voiture._Rotation += 360
            End If
        End If


        If keystate.IsKeyDown(Keys.Up) Or _
           input.GetGamePad(Nuclex.Input.ExtendedPlayerIndex.Five).GetState.Buttons.RightShoulder = ButtonState.Pressed Then

            If voiture._speed < 4 Then voiture._speed += 0.05
        End If


        If keystate.IsKeyDown(Keys.Down) Or _
           input.GetGamePad(Nuclex.Input.ExtendedPlayerIndex.Five).GetState.Buttons.LeftShoulder = ButtonState.Pressed Then

            If voiture._speed > 0 Then voiture._speed -= 0.05
        End If


        ' Turns the heading in degrees into a unit vector, e.g. 180 degrees gives (-1,0).
        Dim direction As Vector2 = New Vector2( _
            Math.Cos(MathHelper.ToRadians(voiture._Rotation)), _
            Math.Sin(MathHelper.ToRadians(voiture._Rotation)))

        direction.Normalize()
        voiture._Direction = direction


        'cloture
        If voiture._Position.X >= rcline.X And voiture._Position.X <= (rcline.X + rcline.Width) _
           And voiture._Position.Y >= rcline.Y And voiture._Position.Y <= (rcline.Y + rcline.Height) Then

            end_track()
            lapse = (Environment.TickCount - start) / 1000
            save_scores("player1")
            If (MsgBox("Player1 Gagne - Continuer ?", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "Vrooom")) = MsgBoxResult.Yes Then

                track += 1
                If track = 9 Then track = 1

                resetme()

                tx_background = game.Content.Load(Of Texture2D)("xnb\background" & track.ToString)

            Else
                System.Windows.Forms.Application.Exit()

            End If

        End If

        'test collision mur


        If voiture._Position.X > game.GraphicsDevice.Viewport.Width - (voiture._Texture.Width * scale) Then
            voiture._Position.X = game.GraphicsDevice.Viewport.Width - 40
            voiture._speed = 0
        End If

        If voiture._Position.X <= 0 Then
            voiture._Position.X = 40
            voiture._speed = 0
        End If

        If voiture._Position.Y >= game.GraphicsDevice.Viewport.Height - (voiture._Texture.Height * scale) Then
            voiture._Position.Y = game.GraphicsDevice.Viewport.Height - 40
            voiture._speed = 0
        End If

        If voiture._Position.Y <= 0 Then
            voiture._Position.Y = 40
            voiture._speed = 0
        End If


        If voiture._Position.X >= 0 And voiture._Position.X < Me.tx_background.Width And _
           voiture._Position.Y >= 0 And voiture._Position.Y < Me.tx_background.Height Then

            Me.tx_background.GetData(Of Integer)(0, New Rectangle(voiture._Position.X, voiture._Position.Y, 1, 1), pixelV, 0, 1)

            If pixelV(0) * (-1) > 1000 Then
                voiture._speed = 0.5
            End If

        End If


    End Sub

    ''' <summary>
    ''' Runs every frame even with no race going, so it is the only way to start one or leave for
    ''' the menu. Holding F3 calls startme on every frame it is held.
    ''' </summary>
    Public Sub updateinput0()
        Dim keystate As KeyboardState = Keyboard.GetState()

        If keystate.IsKeyDown(Keys.F3) Or _
            input.GetGamePad(Nuclex.Input.ExtendedPlayerIndex.Five).GetState.Buttons.Y = ButtonState.Pressed Then
            startme()

        End If

        If keystate.IsKeyDown(Keys.F10) Then

            ' mymenu is set only once, so holding F10 over several frames opens a single menu.
            If mymenu Is Nothing Then

                mymenu = New clsmenu(game)
                ScreenManager.ShowScreen(mymenu)
                ' Stops the race, so its engine sound does not go on under the menu.
                end_track()
                Me.Close()

            End If

        End If

    End Sub

    ''' <summary>
    ''' Order per frame: control keys, player 1, player 2 if enabled, timer text while racing, then
    ''' voiture.Update, which runs even when the race is stopped.
    ''' </summary>
    Protected Overrides Sub OnUpdate(ByVal gameTime As GameTime)

        MyBase.OnUpdate(gameTime)

        updateinput0()

        updateinput(gameTime)

        If bmplayer = True Then
            updateinput2(gameTime)
        End If


        If bover = False Then

            ' 12345 ms since start shows as "Time: 12.345".
            msg1 = "Time: " & ((Environment.TickCount - start) / 1000).ToString

        End If


        voiture.Update(gameTime)

    End Sub

    ''' <summary>
    ''' Stretches the track picture over the whole viewport, whatever the texture size.
    ''' </summary>
    Private Sub DrawBackGround()

        Dim rect As Rectangle = New Rectangle(0, 0, game.GraphicsDevice.Viewport.Width, game.GraphicsDevice.Viewport.Height)
        ScreenManager.SpriteBatch.Draw(tx_background, rect, Color.White)

    End Sub


    Protected Overrides Sub OnDraw(ByVal gameTime As Microsoft.Xna.Framework.GameTime)

        game.GraphicsDevice.Clear(Color.Black)

        Static tx_line As Texture2D
        ' Centre of the blue car texture, so the second car turns about its middle.
        Dim origin As Vector2 = New Vector2(tx_voiture2.Width / 2, tx_voiture2.Height / 2)
        ' 1x1 white texture stretched over rcline to show the finish line, made on the first draw
        ' and kept for the next ones.
        If tx_line Is Nothing Then
            tx_line = New Texture2D(game.GraphicsDevice, 1, 1, False, SurfaceFormat.Color)
            tx_line.SetData(New Color() {Color.White})
        End If

        DrawBackGround()

        ScreenManager.SpriteBatch.DrawString(font1, msg1, New Vector2(mdlcircuit.windowx, mdlcircuit.windowy), Color.White, 0, Vector2.Zero, 0.75, SpriteEffects.None, 0)
        ScreenManager.SpriteBatch.DrawString(font1, "Track: " & track.ToString, New Vector2(mdlcircuit.windowx, mdlcircuit.windowy + 20), Color.White, 0, Vector2.Zero, 0.75, SpriteEffects.None, 0)
        ScreenManager.SpriteBatch.Draw(tx_line, rcline, Color.White)

        voiture.Draw(ScreenManager.SpriteBatch)

        If bmplayer = True Then
            ScreenManager.SpriteBatch.Draw(tx_voiture2, pos_voiture2, Nothing, Color.White, MathHelper.ToRadians(Rotate_voiture2), origin, scale, SpriteEffects.None, 0)
        End If

        MyBase.OnDraw(gameTime)

    End Sub

    ''' <summary>
    ''' Tests the player 1 car's texture against the whole background with IntersectPixels and
    ''' writes NOK or ok, the rounded position and the rotation into msg1. The rectangle uses the
    ''' scaled size while the pixel array is the full texture.
    ''' </summary>
    Private Sub detect_collision()

        Dim h As Integer = CType(voiture._Position.X, Integer)
        Dim v As Integer = CType(voiture._Position.Y, Integer)
        Dim w As Integer = CType(voiture._Texture.Width * scale, Integer)
        Dim height As Integer = CType(voiture._Texture.Height * scale, Integer)

        Dim rgb_voiture() As Color
        Dim rc_voiture As Rectangle = New Rectangle(h, v, w, height)
        ReDim rgb_voiture((voiture._Texture.Height * voiture._Texture.Width) - 1)
        voiture._Texture.GetData(Of Color)(rgb_voiture)

        Dim rc_background As Rectangle = New Rectangle(0, 0, Me.tx_background.Width, Me.tx_background.Height)
        Dim rgb_background() As Color
        ReDim rgb_background((Me.tx_background.Height * Me.tx_background.Width) - 1)
        Me.tx_background.GetData(Of Color)(rgb_background)

        If IntersectPixels(rc_voiture, rgb_voiture, rc_background, rgb_background) = True Then
            Me.msg1 = "NOK " & CType(voiture._Position.X, Integer).ToString & "," & CType(voiture._Position.Y, Integer).ToString & "," & voiture._Rotation.ToString
        Else
            Me.msg1 = "ok " & CType(voiture._Position.X, Integer).ToString & "," & CType(voiture._Position.Y, Integer).ToString & "," & voiture._Rotation.ToString
        End If

    End Sub

    ''' <summary>
    ''' Walks the overlap of the two rectangles and returns True at the first point where both
    ''' pixels have non-zero alpha. When they do not overlap, top exceeds bottom or left exceeds
    ''' right, the loops never run and the result is False.
    ''' </summary>
    Private Function IntersectPixels(ByVal rectangleA As Rectangle, _
                                     ByVal dataA() As Color, _
                                     ByVal rectangleB As Rectangle, _
                                     ByVal dataB() As Color) As Boolean
        Dim top As Integer = _
                Math.Max(rectangleA.Top, rectangleB.Top)
        Dim bottom As Integer = _
                Math.Min(rectangleA.Bottom, rectangleB.Bottom)
        Dim left As Integer = _
                Math.Max(rectangleA.Left, rectangleB.Left)
        Dim right As Integer = _
                Math.Min(rectangleA.Right, rectangleB.Right)
        For y As Integer = top To bottom
            For x As Integer = left To right
                Dim colorA As Color
                Dim colorB As Color
                ' Row-major index into A: for A at (10,20) with width 5, point (12,21) gives 2 +
                ' 1*5 = 7. An index past the array end is clamped to its last element.
                Dim indexA As Integer = _
                            x - rectangleA.Left + _
                            (y - rectangleA.Top) * _
                            rectangleA.Width
                If indexA >= dataA.Count Then
                    indexA = dataA.Count - 1
                End If
                Dim indexB As Integer = _
                            x - rectangleB.Left + _
                            (y - rectangleB.Top) * _
                            rectangleB.Width
                If indexB >= dataB.Count Then
                    indexB = dataB.Count - 1
                End If
                colorA = dataA(indexA)
                colorB = dataB(indexB)
                If colorA.A <> 0 And _
                               colorB.A <> 0 Then
                    Return True
                End If
            Next
        Next
        Return False
    End Function


End Class

End Namespace
