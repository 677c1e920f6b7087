''' <summary>
''' Runs the game loop through clsGameLoop.Run and checks the cube across a start and an end. A
''' WinForms timer, ticking while Run processes window messages, records the state after 200 ms and
''' sets sEnded, which ends the loop; every piece must then sit on its own slot. The second test
''' ends a run after a top turn and expects Default.RUB to bring the same slots back on the next
''' start.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub StartRunsTheLoopWithEveryPieceOnItsSlot()
        Using Run As New GameRun
            Dim Seen As Constants.eGameState = Constants.eGameState.sEnded
            Dim Tick As New Timer With {.Interval = 200}
            AddHandler Tick.Tick, Sub()
                                      Seen = Run.TV.State
                                      Run.TV.State = Constants.eGameState.sEnded
                                  End Sub
            Tick.Start()
            Run.Game.Run()
            Tick.Dispose()

            Assert.Equal(Constants.eGameState.sGame, Seen)
            Assert.Equal("Rubik's Cube!", Run.Form.Text)
            Assert.Equal(Enumerable.Range(0, 26).Select(Function(i) CLng(i)), Run.Slots())
        End Using
    End Sub

    <Fact>
    Public Sub EndSavesDefaultAndTheNextStartRestoresIt()
        Dim Slots() As Long
        Using Run As New GameRun
            Run.Game.Objects.Cube.Rotate(eCubeSide.cTop, True, 6)
            Run.Settle()
            Slots = Run.Slots()
        End Using
        Assert.Equal(26, IO.File.ReadAllLines(IO.Path.Combine(GameRun.Saves, "Default.RUB")).Length)

        Using Run As New GameRun(Fresh:=False)
            Assert.Equal(Slots, Run.Slots())
        End Using
    End Sub
End Class
