''' <summary>
''' Program entry point: creates the game, runs its loop until exit, then disposes it.
''' </summary>
Module mdlmain
    Sub main()


        Using theGame = New Game()
            theGame.Run()
        End Using
    End Sub

End Module
