' Stand-in for XNA 4.0's Microsoft.Xna.Framework game loop: a Windows Forms window, a timer that
' calls Update then Draw, and the game's services and components. It is not XNA and renders
' nothing but what SpriteBatch draws into the window.
Imports System.Diagnostics
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.Xna.Framework.Content
Imports Microsoft.Xna.Framework.Graphics

Namespace Microsoft.Xna.Framework

Public Class Game
    Implements IDisposable

    Private ReadOnly form As New GameForm()
    Private ReadOnly clock As New Stopwatch()
    Private timer As Timer
    Private busy As Boolean
    Private lastTick As TimeSpan
    Private initialized As Boolean
    Friend GraphicsManager As GraphicsDeviceManager

    Public ReadOnly Property Window As GameWindow
    Public ReadOnly Property Content As New ContentManager()
    Public ReadOnly Property Services As New GameServiceContainer()
    Public ReadOnly Property Components As GameComponentCollection
    Public ReadOnly Property GraphicsDevice As GraphicsDevice

    Public Sub New()
        Window = New GameWindow(form)
        Components = New GameComponentCollection(Me)
    End Sub

    ''' <summary>
    ''' Makes the device, initialises the game, then runs the window until it closes or
    ''' Application.Exit is called.
    ''' </summary>
    Public Sub Run()
        form.ClientSize = New Size(GraphicsManager.PreferredBackBufferWidth, GraphicsManager.PreferredBackBufferHeight)
        _GraphicsDevice = New GraphicsDevice(form.ClientSize.Width, form.ClientSize.Height)
        form.Device = _GraphicsDevice
        Initialize()
        initialized = True
        timer = New Timer() With {.Interval = 16}
        AddHandler timer.Tick, AddressOf Tick
        AddHandler form.FormClosed, AddressOf Closed
        clock.Start()
        timer.Start()
        Application.Run(form)
    End Sub

    ''' <summary>
    ''' One frame; a tick that comes while the last one still runs (a modal box open in Update) is
    ''' skipped.
    ''' </summary>
    Private Sub Tick(sender As Object, e As EventArgs)
        If busy Then Return
        busy = True
        Try
            Dim total As TimeSpan = clock.Elapsed
            ' Elapsed time here is the real gap between two ticks, so it changes from frame to
            ' frame. XNA's Game, by default, runs a fixed step and reports ElapsedGameTime as its
            ' 1/60-second TargetElapsedTime.
            Dim gameTime As New GameTime(total, total - lastTick)
            lastTick = total
            Dim focused As Boolean = form.Focused
            Update(gameTime)
            ' A message box opened in Update took the focus; give it back, as a window manager would.
            If focused And Not form.Focused Then form.Focus()
            Draw(gameTime)
            form.Invalidate()
        Finally
            busy = False
        End Try
    End Sub

    Private Sub Closed(sender As Object, e As EventArgs)
        timer.Stop()
        UnloadContent()
    End Sub

    Friend Sub InitializeIfRunning(component As IGameComponent)
        If initialized Then component.Initialize()
    End Sub

    Protected Overridable Sub Initialize()
        For Each component As IGameComponent In Components.Items
            component.Initialize()
        Next
        LoadContent()
    End Sub

    Protected Overridable Sub LoadContent()
    End Sub

    Protected Overridable Sub UnloadContent()
    End Sub

    Protected Overridable Sub Update(gameTime As GameTime)
        ' Components update in the order they were added, and UpdateOrder is ignored. XNA's Game
        ' instead keeps its updateable components sorted by UpdateOrder.
        For Each component As IUpdateable In Components.Items.OfType(Of IUpdateable)().ToArray()
            If component.Enabled Then component.Update(gameTime)
        Next
    End Sub

    Protected Overridable Sub Draw(gameTime As GameTime)
        ' Components draw in the order they were added, and DrawOrder is ignored. XNA's Game draws
        ' its drawable components sorted by DrawOrder.
        For Each component As IDrawable In Components.Items.OfType(Of IDrawable)().ToArray()
            If component.Visible Then component.Draw(gameTime)
        Next
    End Sub

    Public Sub [Exit]()
        form.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If timer IsNot Nothing Then timer.Dispose()
        form.Dispose()
    End Sub
End Class

''' <summary>
''' The game's window: keys go to Input.Keyboard, and each frame shows the device's back buffer.
''' </summary>
Friend Class GameForm
    Inherits Form

    Friend Device As GraphicsDevice

    Public Sub New()
        DoubleBuffered = True
        FormBorderStyle = FormBorderStyle.FixedSingle
        MaximizeBox = False
        StartPosition = FormStartPosition.CenterScreen
    End Sub

    Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
        Return True
    End Function

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        Input.Keyboard.Held.Add(CType(e.KeyCode, Input.Keys))
        MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
        Input.Keyboard.Held.Remove(CType(e.KeyCode, Input.Keys))
        MyBase.OnKeyUp(e)
    End Sub

    Protected Overrides Sub OnLostFocus(e As EventArgs)
        Input.Keyboard.Held.Clear()
        MyBase.OnLostFocus(e)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        If Device IsNot Nothing Then e.Graphics.DrawImageUnscaled(Device.BackBuffer, 0, 0)
    End Sub
End Class

Public Class GraphicsDeviceManager
    Public Property PreferredBackBufferWidth As Integer = 800
    Public Property PreferredBackBufferHeight As Integer = 480

    Public Sub New(game As Game)
        game.GraphicsManager = Me
    End Sub
End Class

Public Class GameWindow
    Private ReadOnly form As Form

    Friend Sub New(form_ As Form)
        form = form_
    End Sub

    Public Property Title As String
        Get
            Return form.Text
        End Get
        Set(value As String)
            form.Text = value
        End Set
    End Property

    Public ReadOnly Property Handle As IntPtr
        Get
            Return form.Handle
        End Get
    End Property
End Class

Public Class GameServiceContainer
    Implements IServiceProvider

    Private ReadOnly services As New Dictionary(Of Type, Object)()

    Public Sub AddService(type As Type, provider As Object)
        services.Add(type, provider)
    End Sub

    Public Function GetService(type As Type) As Object Implements IServiceProvider.GetService
        Dim found As Object = Nothing
        services.TryGetValue(type, found)
        Return found
    End Function
End Class

Public Class GameComponentCollection
    Private ReadOnly game As Game
    Friend ReadOnly Items As New List(Of IGameComponent)()

    Friend Sub New(game_ As Game)
        game = game_
    End Sub

    ''' <summary>
    ''' A component added once the game has initialised is initialised at once.
    ''' </summary>
    Public Sub Add(item As IGameComponent)
        Items.Add(item)
        game.InitializeIfRunning(item)
    End Sub
End Class

Public Interface IGameComponent
    Sub Initialize()
End Interface

Public Interface IUpdateable
    ReadOnly Property Enabled As Boolean
    ReadOnly Property UpdateOrder As Integer
    Event EnabledChanged As EventHandler(Of EventArgs)
    Event UpdateOrderChanged As EventHandler(Of EventArgs)
    Sub Update(gameTime As GameTime)
End Interface

Public Interface IDrawable
    ReadOnly Property DrawOrder As Integer
    ReadOnly Property Visible As Boolean
    Event DrawOrderChanged As EventHandler(Of EventArgs)
    Event VisibleChanged As EventHandler(Of EventArgs)
    Sub Draw(gameTime As GameTime)
End Interface

Public Class GameTime
    Public ReadOnly Property TotalGameTime As TimeSpan
    Public ReadOnly Property ElapsedGameTime As TimeSpan

    Public Sub New(totalGameTime_ As TimeSpan, elapsedGameTime_ As TimeSpan)
        TotalGameTime = totalGameTime_
        ElapsedGameTime = elapsedGameTime_
    End Sub
End Class

Public Enum PlayerIndex
    One
    Two
    Three
    Four
End Enum

End Namespace
