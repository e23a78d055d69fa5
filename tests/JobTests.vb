Imports System.Diagnostics
Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Audio
Imports Microsoft.Xna.Framework.Graphics
Imports XNA_BASE1.vroom

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One test for each thing the program does, each on clsmain started as vroom.mdlmain starts it.
''' </summary>
Public Class JobTests

    ''' <summary>
    ''' Gives the race's player car, read through RunningGame.Field under the member name voiture,
    ''' so a test can read or set its position, speed and rotation.
    ''' </summary>
    Private Shared Function Car(race As clsGame) As clscar
        Return CType(RunningGame.Field(race, "voiture"), clscar)
    End Function

    ''' <summary>
    ''' Gives the race's engine sound instance, stored under accelereinstance. Because the audio
    ''' stub only records state, tests check State, Volume and IsLooped rather than any sound.
    ''' </summary>
    Private Shared Function EngineSound(race As clsGame) As SoundEffectInstance
        Return CType(RunningGame.Field(race, "accelereinstance"), SoundEffectInstance)
    End Function

    ''' <summary>
    ''' F10 replaces the screen with a new menu, the one screen left.
    ''' </summary>
    Private Shared Sub F10GivesANewMenu(run As RunningGame, first As vroom.screen)
        ' The wait ends only when the top screen is a menu and it is the only screen, so the
        ' screen that was open must have been removed, not covered. NotSame then proves the menu
        ' is a new instance, not the first one brought back.
        run.Hold(Keys.F10, Function() TypeOf run.Top Is clsmenu AndAlso run.Screens.Count = 1)
        Assert.NotSame(first, run.Top)
        Assert.Equal("Menu", run.Title)
    End Sub

    <Fact>
    Public Sub StartShowsTheMenu()
        Using run As New RunningGame()
            Assert.Equal("Menu", run.Title)
            ' The menu shows its title at once, but the test also waits until the screen has
            ' reached the Active state.
            run.WaitFor(Function() run.Top.State = ScreenState.Active)
        End Using
    End Sub

    <Fact>
    Public Sub OnePlayerRaceStartsOnF3AndDrives()
        Using run As New RunningGame()
            ' F1 held over many updates makes one race.
            Dim held As Stopwatch = Stopwatch.StartNew()
            ' F1 stays down for over 300 ms, which spans many 16 ms ticks; the next line expects
            ' exactly one screen, so holding the key must not start a race per tick.
            run.Hold(Keys.F1, Function() held.ElapsedMilliseconds > 300)
            Assert.Equal(1, run.Screens.Count)
            Dim race As clsGame = CType(run.Top, clsGame)
            Dim voiture As clscar = Car(race)
            Assert.Equal("Vrooom", run.Title)
            Assert.False(race.bmplayer)
            ' Player one starts 10 pixels above the circuit's start point; in the two-player test,
            ' car two starts 10 below it.
            Assert.Equal(New Vector2(mdlcircuit.startx, mdlcircuit.starty - 10), run.OnUI(Function() voiture._Position))

            ' Before F3 the keys move nothing.
            held.Restart()
            ' Up is held for 200 ms before F3, and the speed must still be exactly 0.
            run.Hold(Keys.Up, Function() held.ElapsedMilliseconds > 200)
            Assert.Equal(0.0F, run.OnUI(Function() voiture._speed))

            ' F3 starts the race; the race's msg1 text then begins with "Time: ".
            run.Hold(Keys.F3, Function() CStr(RunningGame.Field(race, "msg1")).StartsWith("Time: "))
            run.Hold(Keys.Up, Function() voiture._speed >= 0.2F)
            run.WaitFor(Function() voiture._Position.X > mdlcircuit.startx)
            Dim speed As Single = run.OnUI(Function() voiture._speed)
            ' Speed must be a whole number of 0.05 steps; for example, 0.2 / 0.05 = 4, and the
            ' check allows an error in the third decimal place.
            Assert.Equal(Math.Round(speed / 0.05), speed / 0.05, 3)
            run.Hold(Keys.Right, Function() voiture._Rotation > 0)
            ' Rotation must be a whole multiple of 3 + speed / 10. At speed 0.2 a turn step is
            ' 3.02, so two steps give 6.04 and 6.04 / 3.02 = 2. This uses the speed read before
            ' Right was held.
            Dim turns As Single = run.OnUI(Function() voiture._Rotation) / (3 + speed / 10)
            Assert.Equal(Math.Round(turns), turns, 3)
        End Using
    End Sub

    <Fact>
    Public Sub TwoPlayerRaceDrivesTheBlueCarWithZQSD()
        Using run As New RunningGame()
            Dim race As clsGame = run.StartRace(Keys.F2)
            Assert.True(race.bmplayer)
            Dim start As Vector2 = run.OnUI(Function() CType(RunningGame.Field(race, "pos_voiture2"), Vector2))
            Assert.Equal(New Vector2(mdlcircuit.startx, mdlcircuit.starty + 10), start)
            ' Z is the forward key for car two; its intstep2 goes above 0, and then its X moves
            ' past the start.
            run.Hold(Keys.Z, Function() CSng(RunningGame.Field(race, "intstep2")) > 0)
            run.WaitFor(Function() CType(RunningGame.Field(race, "pos_voiture2"), Vector2).X > start.X)
            ' Q turns car two until Rotate_voiture2 passes 300. Car one's speed is still 0
            ' afterwards, so the ZQSD keys never drive car one.
            run.Hold(Keys.Q, Function() CSng(RunningGame.Field(race, "Rotate_voiture2")) > 300)
            Assert.Equal(0.0F, run.OnUI(Function() Car(race)._speed))
        End Using
    End Sub

    <Fact>
    Public Sub FinishedLapSavesTheScoreAndYesGivesTheNextTrack()
        ' Counts the score lines from before the run, taking 0 when the file does not exist yet,
        ' so that exactly one new line can be expected after the lap.
        Dim before As Integer = If(File.Exists(RunningGame.Scores), File.ReadAllLines(RunningGame.Scores).Length, 0)
        Using run As New RunningGame()
            Dim race As clsGame = run.StartRace(Keys.F1)
            Dim voiture As clscar = Car(race)
            Dim engine As SoundEffectInstance = EngineSound(race)
            ' Driven into the box, with the engine running.
            run.OnUI(Sub()
                         ' Puts the car 5 pixels right of and 30 pixels below the corner of
                         ' rcline, with speed 1 so the race treats it as moving.
                         voiture._Position = New Vector2(mdlcircuit.rcline.X + 5, mdlcircuit.rcline.Y + 30)
                         voiture._speed = 1
                     End Sub)
            ' Answers the question the race asks at the end of the lap; Yes goes on to the next
            ' track.
            run.Answer(DialogResult.Yes)

            Dim lines As String() = File.ReadAllLines(RunningGame.Scores)
            Assert.Equal(before + 1, lines.Length)
            Dim fields As String() = lines.Last().Split(";"c)
            ' Only fields 0 and 2 are checked (player1 and 1); field 1 is left unchecked.
            Assert.Equal({"player1", "1"}, {fields(0), fields(2)})
            ' Yes loads track 2. The checks below then expect the car back at the start point,
            ' rcline taken from mdlcircuit, the second background, and a paused engine.
            run.WaitFor(Function() CInt(RunningGame.Field(race, "track")) = 2)
            run.OnUI(Sub()
                         Assert.Equal(New Vector2(mdlcircuit.startx, mdlcircuit.starty - 10), voiture._Position)
                         Assert.Equal(mdlcircuit.rcline, CType(RunningGame.Field(race, "rcline"), Rectangle))
                         ' Assert.Same works because ContentManager keeps each asset by name and
                         ' hands back the same object on every later Load.
                         Assert.Same(run.Game.Content.Load(Of Texture2D)("xnb\background2"), RunningGame.Field(race, "tx_background"))
                         Assert.True(CBool(RunningGame.Field(race, "bover")))
                         Assert.Equal(SoundState.Paused, engine.State)
                     End Sub)

            ' No ends the program.
            run.Hold(Keys.F3, Function() Not CBool(RunningGame.Field(race, "bover")))
            run.OnUI(Sub() voiture._Position = New Vector2(mdlcircuit.rcline.X + 5, mdlcircuit.rcline.Y + 30))
            run.Answer(DialogResult.No)
            Assert.True(run.Ended())
        End Using
    End Sub

    <Fact>
    Public Sub OffTheRoadTheSpeedDropsToHalf()
        Using run As New RunningGame()
            run.OnUI(Sub()
                         Dim background As Texture2D = run.Game.Content.Load(Of Texture2D)("xnb\background1")
                         ' Blackens the cached background1 before the race loads it. Load returns
                         ' that same texture, so the race reads black under the car everywhere,
                         ' and with Up held the speed stays at 0.5.
                         background.SetData(Enumerable.Repeat(Color.Black, background.Width * background.Height).ToArray())
                     End Sub)
            Dim race As clsGame = run.StartRace(Keys.F1)
            Dim voiture As clscar = Car(race)
            run.Hold(Keys.Up, Function() voiture._Position.X > mdlcircuit.startx + 2)
            Assert.Equal(0.5F, run.OnUI(Function() voiture._speed))
        End Using
    End Sub

    <Fact>
    Public Sub AtTheWallsTheCarIsPutBackAndStops()
        Using run As New RunningGame()
            Dim voiture As clscar = Car(run.StartRace(Keys.F1))
            run.OnUI(Sub()
                         ' The car is pushed one pixel short of X 800 at speed 2; the race puts it
                         ' back to X 760 and stops it.
                         voiture._Position = New Vector2(799, 250)
                         voiture._speed = 2
                     End Sub)
            run.WaitFor(Function() voiture._speed = 0)
            Assert.Equal(New Vector2(760, 250), run.OnUI(Function() voiture._Position))

            ' Turned round, it drives away from the right wall.
            run.OnUI(Sub() voiture._Rotation = 180)
            run.Hold(Keys.Up, Function() voiture._Position.X < 755)

            ' Above the top edge at Y -1, the car is put back to Y 40 and stops.
            run.OnUI(Sub() voiture._Position = New Vector2(400, -1))
            run.WaitFor(Function() voiture._speed = 0)
            Assert.Equal(40.0F, run.OnUI(Function() voiture._Position.Y))
        End Using
    End Sub

    <Fact>
    Public Sub TheEngineSoundsWhileTheCarMoves()
        Using run As New RunningGame()
            Dim race As clsGame = run.StartRace(Keys.F1)
            Dim engine As SoundEffectInstance = EngineSound(race)
            ' Up starts the engine sound; the sound plays looped at volume 0.75, and Down pauses
            ' it.
            run.Hold(Keys.Up, Function() engine.State = SoundState.Playing)
            Assert.Equal(0.75F, run.OnUI(Function() engine.Volume))
            Assert.True(run.OnUI(Function() engine.IsLooped))
            run.Hold(Keys.Down, Function() engine.State = SoundState.Paused)
        End Using
    End Sub

    <Fact>
    Public Sub F10InARaceGoesBackToANewMenu()
        Using run As New RunningGame()
            Dim menu As vroom.screen = run.Top
            Dim race As clsGame = run.StartRace(Keys.F1)
            Dim engine As SoundEffectInstance = EngineSound(race)
            run.Hold(Keys.Up, Function() engine.State = SoundState.Playing)
            F10GivesANewMenu(run, menu)
            ' The engine of the closed race is paused.
            Assert.Equal(SoundState.Paused, run.OnUI(Function() engine.State))
        End Using
    End Sub

    <Fact>
    Public Sub F5ShowsTheControlsAndF10GoesBack()
        Using run As New RunningGame()
            Dim menu As vroom.screen = run.Top
            ' F5 replaces the menu with the controls screen as the only screen; F10 then gives a
            ' new menu, as it does from a race.
            run.Hold(Keys.F5, Function() TypeOf run.Top Is clscontrols AndAlso run.Screens.Count = 1)
            Assert.Equal("Controls", run.Title)
            F10GivesANewMenu(run, menu)
        End Using
    End Sub

    <Fact>
    Public Sub EscInTheMenuEndsTheProgram()
        Using run As New RunningGame()
            ' Pressing Escape in the menu ends the program. The key is released afterwards so that
            ' it is not left down for the tests that follow, which run one at a time.
            run.Press(Keys.Escape)
            Assert.True(run.Ended())
            run.Release(Keys.Escape)
        End Using
    End Sub

    <Fact>
    Public Sub PadsAreReadThroughOneInputManager()
        Using run As New RunningGame()
            Dim race As clsGame = run.StartRace(Keys.F1)
            Dim manager As Nuclex.Input.InputManager = CType(RunningGame.Field(race, "input"), Nuclex.Input.InputManager)
            ' The race's input manager is the one registered as IInputService. AddService throws
            ' on a second registration of the same type, so a second race has to reuse this
            ' service.
            Assert.Same(manager, run.Game.Services.GetService(GetType(Nuclex.Input.IInputService)))
            ' Five has the value 4, and 4 Mod 4 = 0 gives PlayerIndex.One; Six gives Two. With no
            ' pad device, every button reads Released.
            Assert.Equal(Input.ButtonState.Released, manager.GetGamePad(Nuclex.Input.ExtendedPlayerIndex.Five).GetState().Buttons.Y)
            Assert.Equal(Input.ButtonState.Released, manager.GetGamePad(Nuclex.Input.ExtendedPlayerIndex.Six).GetState().Buttons.RightShoulder)

            ' A second race reuses the service the first registered.
            run.Hold(Keys.F10, Function() TypeOf run.Top Is clsmenu)
            run.Hold(Keys.F1, Function() TypeOf run.Top Is clsGame)
            ' After F10 and F1, the new race holds the same manager object as the first race.
            Assert.Same(manager, RunningGame.Field(run.Top, "input"))
        End Using
    End Sub
End Class
