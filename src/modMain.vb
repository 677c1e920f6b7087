''' <summary>
''' Entry point: creates the engine wrapper, then the game loop over it, runs the loop until it
''' returns, then destroys both in reverse.
''' </summary>
Module modMain
    Private TV As clsTVCommonObjects
    Private Game As clsGameLoop
    Public Sub Main()
        Application.VisualStyleState = VisualStyles.VisualStyleState.NoneEnabled

        'create objects
        TV = New clsTVCommonObjects
        TV.Initialize(-1, -1)
        Game = New clsGameLoop
        Game.Initialize(TV)

        'start main loop
        Game.Run()

        'destroy objects
        Game.Destroy()
        TV.Destroy()
    End Sub
End Module
