Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics
Imports XNA_BASE1.vroom

''' <summary>
''' The rules that the races and screens rest on.
''' </summary>
Public Class RuleTests

    ''' <summary>
    ''' A screen that counts its loads and updates.
    ''' </summary>
    Private Class CountingScreen
        Inherits vroom.screen

        ''' <summary>
        ''' Counts calls to OnLoad, so the manager test can check that showing a screen again does
        ''' not load it a second time.
        ''' </summary>
        Public Loads As Integer
        Public Updates As Integer

        Protected Overrides Sub OnLoad()
            Loads += 1
        End Sub

        ''' <summary>
        ''' This counter only rises when the manager lets this screen update in a frame.
        ''' </summary>
        Protected Overrides Sub OnUpdate(gameTime As GameTime)
            Updates += 1
        End Sub
    End Class

    <Fact>
    Public Sub EveryTrackStartsBothCarsInsideTheWallsAndAheadOfTheBox()
        Dim starts As New HashSet(Of Vector2)()
        For track As Integer = 1 To 8
            mdlcircuit.set_track(track)
            Dim box As Rectangle = mdlcircuit.rcline
            ' Each track is checked at two heights, starty minus 10 and plus 10, one for each car.
            For Each y As Integer In {mdlcircuit.starty - 10, mdlcircuit.starty + 10}
                Assert.InRange(mdlcircuit.startx, 40, 760)
                Assert.InRange(y, 40, 460)
                Assert.InRange(y, box.Top, box.Bottom)
            Next
            ' The box's right edge must lie left of startx.
            Assert.True(box.Right < mdlcircuit.startx, "the box lies behind the start of track " & track)
            Assert.InRange(mdlcircuit.windowx, 0, 700)
            Assert.InRange(mdlcircuit.windowy, 0, 460)
            starts.Add(New Vector2(mdlcircuit.startx, mdlcircuit.starty))
        Next
        ' The HashSet drops repeated points, so a count of 8 means no two tracks share a start.
        Assert.Equal(8, starts.Count)
    End Sub

    <Fact>
    Public Sub ScreenManagerLoadsOnceShowsOnTopAndRemovesClosedScreens()
        Using run As New RunningGame()
            run.OnUI(Sub()
                         Dim manager As New screenmanager(run.Game)
                         Dim below As New CountingScreen()
                         Dim above As New CountingScreen() With {.IsPopup = True}
                         Dim frame As New GameTime(TimeSpan.Zero, TimeSpan.FromSeconds(0.1))
                         ' The private list is read through reflection; its last entry is the
                         ' screen on top.
                         Dim screens As List(Of vroom.screen) = CType(RunningGame.Field(manager, "screens"), List(Of vroom.screen))

                         manager.ShowScreen(below)
                         manager.ShowScreen(above)
                         ' Showing a screen that is already listed moves it to the end of the
                         ' list, without adding a copy and without calling OnLoad again.
                         manager.ShowScreen(below)
                         Assert.Equal(1, below.Loads)
                         Assert.Equal({above, below}, screens.ToArray())

                         ' A screen that is not a popup hides and stops the ones beneath it.
                         manager.Update(frame)
                         ' Here `below` is on top and is not a popup, so `above` gets no update:
                         ' the counts are {1, 0}.
                         Assert.Equal({1, 0}, {below.Updates, above.Updates})

                         ' A popup lets the screen beneath it update.
                         manager.ShowScreen(above)
                         ' With the popup back on top, both screens update in this frame, which
                         ' moves the counts from {1, 0} to {2, 1}.
                         manager.Update(frame)
                         Assert.Equal({2, 1}, {below.Updates, above.Updates})

                         manager.CloseScreen(above)
                         ' The closed popup is gone from the list after this Update, and `below`
                         ' still updates in the same frame.
                         manager.Update(frame)
                         Assert.Equal({below}, screens.ToArray())
                         Assert.Equal(3, below.Updates)
                     End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub PlayerTwoFinishingTrack8GoesToTrack1WithTheLapInSeconds()
        Using run As New RunningGame()
            Dim race As clsGame = run.StartRace(Keys.F2)
            run.OnUI(Sub()
                         RunningGame.SetField(race, "track", 8)
                         ' TickCount is in milliseconds, so the lap appears to have begun 2.5
                         ' seconds ago.
                         RunningGame.SetField(race, "start", Environment.TickCount - 2500)
                         RunningGame.SetField(race, "pos_voiture2", New Vector2(mdlcircuit.rcline.X + 5, mdlcircuit.rcline.Y + 50))
                     End Sub)
            run.Answer(DialogResult.Yes)

            Dim fields As String() = File.ReadAllLines(RunningGame.Scores).Last().Split(";"c)
            Assert.Equal({"player2", "8"}, {fields(0), fields(2)})
            ' Field 3 holds the lap in seconds, at least 2.5 because of the start time set above;
            ' the upper bound of 4.0 leaves room for delay.
            Assert.InRange(Single.Parse(fields(3)), 2.5F, 4.0F)
            run.WaitFor(Function() CInt(RunningGame.Field(race, "track")) = 1)
            ' ContentManager returns its cached instance for an asset it has already loaded, so
            ' Assert.Same shows the race now holds the track 1 background.
            Assert.Same(run.OnUI(Function() run.Game.Content.Load(Of Texture2D)("xnb\background1")), run.OnUI(Function() RunningGame.Field(race, "tx_background")))
        End Using
    End Sub
End Class
