Imports Microsoft.Xna.Framework

Namespace vroom
''' <summary>
''' Game entry point; owns the screen manager and opens on the menu screen.
''' </summary>
Public Class clsmain
    Inherits Microsoft.Xna.Framework.Game

    Dim graphics As GraphicsDeviceManager
    Private ScreenManager As screenmanager
    Private menu As clsmenu

    Public Sub New()

        graphics = New GraphicsDeviceManager(Me)

        ' clsGame replaces this title with "Vrooom" when created.
        Window.Title = "Test"

        ' clsGame's wall limits and background stretch use this 800 by 500 viewport.
        graphics.PreferredBackBufferWidth = 800
        graphics.PreferredBackBufferHeight = 500

    End Sub

    ''' <summary>
    ''' Allows the game to perform any initialization it needs to before starting to run.
    ''' This is where it can query for any required services and load any non-graphic
    ''' related content.  Calling MyBase.Initialize will enumerate through any components
    ''' and initialize them as well.
    ''' </summary>
    Protected Overrides Sub Initialize()

        'geree les ecrans
        ScreenManager = New screenmanager(Me)


        ' The screen manager must exist before this call, since base Initialize runs LoadContent,
        ' which shows the menu through it.
        MyBase.Initialize()

    End Sub

    ''' <summary>
    ''' LoadContent will be called once per game and is the place to load
    ''' all of your content.
    ''' </summary>
    Protected Overrides Sub LoadContent()

        MyBase.LoadContent()

        menu = New clsmenu(Me)
        ScreenManager.ShowScreen(menu)

    End Sub

    ''' <summary>
    ''' UnloadContent will be called once per game and is the place to unload
    ''' all content.
    ''' </summary>
    Protected Overrides Sub UnloadContent()
        MyBase.UnloadContent()

    End Sub

    ''' <summary>
    ''' Allows the game to run logic such as updating the world,
    ''' checking for collisions, gathering input, and playing audio.
    ''' </summary>
    ''' <param name="gameTime">Provides a snapshot of timing values.</param>
    Protected Overrides Sub Update(ByVal gameTime As GameTime)

        ' All screen updating and drawing is forwarded to the screen manager.
        Me.ScreenManager.Update(gameTime)
        MyBase.Update(gameTime)
    End Sub

    ''' <summary>
    ''' This is called when the game should draw itself.
    ''' </summary>
    ''' <param name="gameTime">Provides a snapshot of timing values.</param>
    Protected Overrides Sub Draw(ByVal gameTime As GameTime)
        ' clsGame clears to black again, so this colour only shows on other screens.
        GraphicsDevice.Clear(Color.CornflowerBlue)

        Me.ScreenManager.Draw(gameTime)
        MyBase.Draw(gameTime)
    End Sub

End Class
End Namespace
