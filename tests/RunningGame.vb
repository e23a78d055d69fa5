Imports System.Diagnostics
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports XNA_BASE1.vroom

''' <summary>
''' Runs clsmain as vroom.mdlmain does, on a thread of its own, and plays it through its window:
''' keys held and released, message boxes answered.
''' </summary>
Friend NotInheritable Class RunningGame
    Implements IDisposable

    ''' <summary>
    ''' Where the program appends its lap lines: scores.txt in its folder.
    ''' </summary>
    Friend Shared ReadOnly Scores As String = IO.Path.Combine(Application.StartupPath, "scores.txt")

    Friend Game As clsmain
    Friend Window As Form
    Private ReadOnly gameLoop As Thread

    Friend Sub New()
        gameLoop = New Thread(Sub()
                                  Using game_ As New clsmain()
                                      Game = game_
                                      game_.Run()
                                  End Using
                              End Sub)
        gameLoop.SetApartmentState(ApartmentState.STA)
        gameLoop.Start()
        Until(Function() Application.OpenForms.Count = 1)
        Window = Application.OpenForms(0)
        WaitFor(Function() TypeOf Top Is clsmenu)
    End Sub

    Friend Shared Function Field(target As Object, name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target)
    End Function

    Friend Shared Sub SetField(target As Object, name As String, value As Object)
        target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(target, value)
    End Sub

    Private Shared Sub Until(condition As Func(Of Boolean))
        Dim clock As Stopwatch = Stopwatch.StartNew()
        While Not condition()
            If clock.Elapsed.TotalSeconds > 15 Then Throw New TimeoutException("The game never got there.")
            Thread.Sleep(10)
        End While
    End Sub

    Friend Function OnUI(Of T)(read As Func(Of T)) As T
        Return CType(Window.Invoke(read), T)
    End Function

    Friend Sub OnUI(action As Action)
        Window.Invoke(action)
    End Sub

    Friend Sub WaitFor(condition As Func(Of Boolean))
        Until(Function() OnUI(condition))
    End Sub

    Friend ReadOnly Property Screens As List(Of vroom.screen)
        Get
            Return OnUI(Function() New List(Of vroom.screen)(CType(Field(Field(Game, "ScreenManager"), "screens"), List(Of vroom.screen))))
        End Get
    End Property

    Friend ReadOnly Property Top As vroom.screen
        Get
            Return Screens.Last()
        End Get
    End Property

    Friend ReadOnly Property Title As String
        Get
            Return OnUI(Function() Game.Window.Title)
        End Get
    End Property

    Friend Sub Press(key As Keys)
        OnUI(Sub() KeyEvent("OnKeyDown", key))
    End Sub

    ''' <summary>
    ''' Lets the key go, in the window of a game that has ended too.
    ''' </summary>
    Friend Sub Release(key As Keys)
        If gameLoop.IsAlive Then OnUI(Sub() KeyEvent("OnKeyUp", key)) Else KeyEvent("OnKeyUp", key)
    End Sub

    Private Sub KeyEvent(name As String, key As Keys)
        GetType(Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Window, {New KeyEventArgs(key)})
    End Sub

    ''' <summary>
    ''' Holds the key down in the game's window until the game reaches the condition.
    ''' </summary>
    Friend Sub Hold(key As Keys, condition As Func(Of Boolean))
        Press(key)
        Try
            WaitFor(condition)
        Finally
            Release(key)
        End Try
    End Sub

    ''' <summary>
    ''' F1 (or F2) in the menu, then F3: the race runs.
    ''' </summary>
    Friend Function StartRace(key As Keys) As clsGame
        Hold(key, Function() TypeOf Top Is clsGame)
        Dim race As clsGame = CType(Top, clsGame)
        Hold(Keys.F3, Function() Not CBool(Field(race, "bover")))
        Return race
    End Function

    ''' <summary>
    ''' Waits for the game's message box and gives it the answer.
    ''' </summary>
    Friend Sub Answer(result As DialogResult)
        Until(Function() Application.OpenForms.Count = 2)
        Dim box As Form = Application.OpenForms(1)
        box.Invoke(Sub() box.DialogResult = result)
    End Sub

    Friend Function Ended() As Boolean
        Return gameLoop.Join(15000)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If gameLoop.IsAlive Then OnUI(Sub() Game.Exit())
        gameLoop.Join(15000)
    End Sub
End Class
