Imports System.IO
Imports Cmd = TV3DApplication.TV3DApplication.Constants.eCommandList

Public Class CommandRuleTests

    <Fact>
    Public Sub AFullQueueDropsTheCommandAndRemoveMovesTheRestDown()
        Dim List As New clsCommandList
        ' SetCommandCount(2) caps the queue at two entries, so the third Add returns False and the
        ' shuffle command is dropped rather than replacing one already queued.
        List.SetCommandCount(2)
        Assert.True(List.Add(Cmd.cSaveGame, , "One"))
        Assert.True(List.Add(Cmd.cLoadGame, , "Two"))
        Assert.False(List.Add(Cmd.cShuffleCube))

        ' Remove takes the head off and moves the rest down: the second entry becomes Current with
        ' its text kept, and a place opens for the command that was refused before.
        List.Remove()
        Assert.Equal(Cmd.cLoadGame, List.Current.Command)
        Assert.Equal("Two", List.Current.Text)
        Assert.True(List.Add(Cmd.cShuffleCube))
        List.Remove()
        Assert.Equal(Cmd.cShuffleCube, List.Current.Command)
        List.Remove()
        ' Once the queue is empty, Current reports cNone instead of failing, which is also what
        ' Settle waits for.
        Assert.Equal(Cmd.cNone, List.Current.Command)
    End Sub

    <Fact>
    Public Sub ARotateThatWaitsForATurnHoldsEveryLaterCommand()
        Using Run As New GameRun
            ' One frame after this direct call, the turn is under way before anything is queued
            ' behind it.
            Run.Game.Objects.Cube.Rotate(eCubeSide.cTop, True, 0.01)
            Run.Frame()
            ' The test expects a rotate added with True as its second argument to stay at the head
            ' while the earlier turn runs, and the save queued behind it to wait: no Held.RUB
            ' appears after another frame.
            Run.TV.Command.Add(Cmd.cRotateCube, True, , eCubeSide.cFront, 6)
            Run.TV.Command.Add(Cmd.cSaveGame, , "Held")
            Run.Frame()
            Assert.Equal(Cmd.cRotateCube, Run.TV.Command.Current.Command)
            Assert.False(File.Exists(Path.Combine(GameRun.Saves, "Held.RUB")))
        End Using
    End Sub

    <Fact>
    Public Sub ShuffleQueuesTwentyFiveTurnsNoSideTwiceInARow()
        Using Run As New GameRun
            Run.Game.Objects.Cube.Shuffle(25)
            Dim Last As Single = -1
            For i As Integer = 1 To 25
                With Run.TV.Command.Current
                    Assert.Equal(Cmd.cRotateCube, .Command)
                    Assert.InRange(.X1, 0, 5)
                    ' Last starts at -1, outside 0 to 5, so the first turn passes; each later turn
                    ' must name a different side from the one before it.
                    Assert.NotEqual(Last, .X1)
                    Assert.Equal(6, .Y1)
                    Last = .X1
                End With
                Run.TV.Command.Remove()
            Next
            Assert.Equal(Cmd.cNone, Run.TV.Command.Current.Command)
        End Using
    End Sub

    <Fact>
    Public Sub LoadingAPositionRecomputesTheSlot()
        Using Run As New GameRun
            ' One line per piece, seven pipe-separated fields each. The expected slots fit
            ' counting the last three fields x fastest, then y, then z, from -1 to 1, with the
            ' centre skipped: 1|0|0 gives 2 + 3 + 9 = 14, less one for the centre, so 13; -1|-1|-1
            ' gives 0, and 1|1|1 gives 26 - 1 = 25.
            Dim Lines() As String = Enumerable.Repeat("1|0|0|0|0|0|-1", 26).ToArray()
            Lines(0) = "1|0|0|0|1|1|1"
            Lines(4) = "1|0|0|0|1|0|0"
            Lines(25) = "1|0|0|0|-1|-1|-1"
            File.WriteAllLines(Path.Combine(GameRun.Saves, "Hand.RUB"), Lines)
            Run.Game.Objects.Cube.LoadState("Hand")

            Assert.Equal(25, Run.Game.Objects.Cube.GetCurrentIndex(0))
            Assert.Equal(13, Run.Game.Objects.Cube.GetCurrentIndex(4))
            Assert.Equal(0, Run.Game.Objects.Cube.GetCurrentIndex(25))
        End Using
    End Sub

    <Fact>
    Public Sub FullscreenAndAntialiasingTogglesQueueTheNewFlag()
        Using Run As New GameRun
            ' Each toggle queues one command, in call order; the test expects Toggle True on the
            ' fullscreen command and False on the antialiasing one.
            Run.TV.Toggle.Toggle(clsToggles.MyToggleEnum.tFullscreen)
            Run.TV.Toggle.Toggle(clsToggles.MyToggleEnum.tAntialiasing)
            Assert.Equal(Cmd.cFullScreen, Run.TV.Command.Current.Command)
            Assert.True(Run.TV.Command.Current.Toggle)
            Run.TV.Command.Remove()
            Assert.Equal(Cmd.cAntialiasing, Run.TV.Command.Current.Command)
            Assert.False(Run.TV.Command.Current.Toggle)
        End Using
    End Sub
End Class
