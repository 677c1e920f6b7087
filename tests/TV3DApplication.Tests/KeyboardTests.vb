Imports System.IO

Public Class KeyboardTests

    ''' <summary>
    ''' Path of a named save in the shared Saves folder, with the .RUB extension the game writes.
    ''' </summary>
    Private Shared Function Save(ByVal Name As String) As String
        Return Path.Combine(GameRun.Saves, Name & ".RUB")
    End Function

    <Fact>
    Public Sub SpaceShufflesOntoWholeDistinctSlots()
        Using Run As New GameRun
            Dim Before() As Long = Run.Slots()
            ' Key settles after the press, so every queued shuffle turn has finished before the
            ' slots are read.
            Run.Key(Keys.Space)

            Assert.NotEqual(Before, Run.Slots())
            ' Twenty-six distinct values mean no two pieces share a slot after the shuffle.
            Assert.Equal(26, Run.Slots().Distinct().Count())
            For i As Integer = 0 To 25
                Dim v As MTV3D65.TV_3DVECTOR = Run.Game.Objects.Cube.GetPosition(i)
                ' Each coordinate must equal its rounding to three places, so a piece left
                ' part-way through a turn fails here.
                Assert.Equal(Math.Round(v.x), v.x, 3)
                Assert.Equal(Math.Round(v.y), v.y, 3)
                Assert.Equal(Math.Round(v.z), v.z, 3)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub F5SavesAndF9LoadsItBack()
        Using Run As New GameRun
            Run.Key(Keys.Space)
            Dim Saved() As Long = Run.Slots()
            Run.Key(Keys.F5)
            ' The quick save holds 26 lines of seven pipe-separated fields, one line per piece,
            ' the same layout the load test writes by hand.
            Assert.All(File.ReadAllLines(Save("QuickSave")), Sub(l) Assert.Equal(7, l.Split("|"c).Length))
            Assert.Equal(26, File.ReadAllLines(Save("QuickSave")).Length)

            Run.Key(Keys.Space)
            Assert.NotEqual(Saved, Run.Slots())
            ' F9 reads QuickSave back, so the slots return to those saved before the second
            ' shuffle.
            Run.Key(Keys.F9)
            Assert.Equal(Saved, Run.Slots())
        End Using
    End Sub

    <Fact>
    Public Sub CtrlDigitSavesASlotAndTheDigitLoadsIt()
        Using Run As New GameRun
            Run.Key(Keys.Space)
            Dim Saved() As Long = Run.Slots()
            ' Ctrl with the 0 key writes Slot10, so 0 stands for the tenth slot.
            Run.Key(Keys.D0, Ctrl:=True)
            Assert.True(File.Exists(Save("Slot10")))

            Run.Key(Keys.Space)
            Dim Moved() As Long = Run.Slots()
            ' A fresh run deleted every save, so no Slot3 file exists and the 3 key is expected to
            ' leave the cube as it is.
            Run.Key(Keys.D3)
            Assert.Equal(Moved, Run.Slots())
            Run.Key(Keys.D0)
            Assert.Equal(Saved, Run.Slots())
        End Using
    End Sub

    <Fact>
    Public Sub F2F3F6ReachTheEngine()
        Using Run As New GameRun
            Run.Key(Keys.F2)
            Run.Key(Keys.F3)
            Run.Key(Keys.F6)
            Run.Key(Keys.F2)
            ' The first two log lines are skipped; the four keys must then log exactly these five
            ' lines, in this order.
            Assert.Equal({"Antialiasing on, TV_MULTISAMPLE_4_SAMPLES", "Render mode TV_LINE", "FPS display on", "Antialiasing off", "Render mode TV_SOLID"}, _
                         File.ReadAllLines(Path.Combine(GameRun.Folder, "Source", "Debug.log")).Skip(2))
        End Using
    End Sub

    ' Mono's X11 windows do not report Maximized without a window manager, so the border and
    ' the device resize are what is read back.
    <Fact>
    Public Sub F4SwitchesFullscreenAndBack()
        Using Run As New GameRun
            Run.Key(Keys.F4)
            Assert.Equal(FormBorderStyle.None, Run.Form.FormBorderStyle)
            Run.Key(Keys.F4)
            Assert.Equal(FormBorderStyle.FixedDialog, Run.Form.FormBorderStyle)
            ' Each switch, on or off, is expected to log one line that starts with Device resized,
            ' so two presses give two.
            Assert.Equal(2, File.ReadAllLines(Path.Combine(GameRun.Folder, "Source", "Debug.log")).Count(Function(l) l.StartsWith("Device resized")))
        End Using
    End Sub

    <Fact>
    Public Sub EscapeOrClosingEndsTheGameAndDefaultKeepsTheCube()
        Dim Left() As Long
        Using Run As New GameRun
            Run.Key(Keys.Escape)
            Assert.Equal(Constants.eGameState.sEnded, Run.TV.State)
        End Using
        Using Run As New GameRun(Fresh:=False)
            Run.Key(Keys.Space)
            Left = Run.Slots()
            ' Closing the form leaves it visible and sets the state to sEnded.
            Run.Form.Close()
            Assert.True(Run.Form.Visible)
            Assert.Equal(Constants.eGameState.sEnded, Run.TV.State)
        End Using
        ' Fresh:=False keeps the saves, so the Default.RUB written when the last run ended must
        ' bring back the shuffled slots.
        Using Run As New GameRun(Fresh:=False)
            Assert.Equal(Left, Run.Slots())
        End Using
    End Sub
End Class
