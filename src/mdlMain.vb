''' <summary>
''' Starts the program by running a Game on an STA thread, disposing it once Run returns.
''' </summary>
Module mdlmain
    <STAThread>
    Sub main()
        Using game As New Game()
            game.Run()
        End Using
    End Sub

End Module
