' Entry point that creates the game, runs it, and disposes it afterward.
Namespace vroom
Module mdlmain
	Sub main()
		Using game As clsmain = New clsmain()
            game.Run()
        End Using
	End Sub
End Module
End Namespace
