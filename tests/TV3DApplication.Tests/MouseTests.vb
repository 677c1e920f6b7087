Imports System.Drawing
Imports System.Reflection
Imports MTV3D65
Imports Cmd = TV3DApplication.TV3DApplication.Constants.eCommandList

Public Class MouseTests

    ''' <summary>Frames until the camera follows its dummy, 3 seconds after the start.</summary>
    Private Shared Sub Follow(ByVal Run As GameRun)
        ' 3100 leaves a margin past the 3-second mark. The extra frame lets the camera take its
        ' following position before any pick is made.
        Do While Run.TV.Engine.TickCount < 3100
            Run.Frame()
        Loop
        Run.Frame()
    End Sub

    ''' <summary>A client pixel whose pick meets the given face of the piece, or Nothing.</summary>
    Private Shared Function PixelOn(ByVal Run As GameRun, ByVal Piece As Integer, ByVal Normal As TV_3DVECTOR) As Point?
        ' Scans the client area on a 6-pixel grid, row by row from the top, and returns the first
        ' grid point that meets the face.
        For y As Integer = 0 To Run.Form.ClientSize.Height - 1 Step 6
            For x As Integer = 0 To Run.Form.ClientSize.Width - 1 Step 6
                Dim Hit As TVCollisionResult = Run.TV.Scene.MousePick(x, y)
                ' MeshIndex turns the hit mesh's engine index into a piece number. The normal is
                ' rounded per axis, so only a face whose normal is close to the given axis
                ' matches.
                If Hit.IsCollision AndAlso Run.Game.Objects.Cube.MeshIndex(Hit.GetCollisionMesh.GetIndex) = Piece _
                   AndAlso Math.Round(Hit.GetCollisionNormal.x) = Normal.x AndAlso Math.Round(Hit.GetCollisionNormal.y) = Normal.y _
                   AndAlso Math.Round(Hit.GetCollisionNormal.z) = Normal.z Then Return New Point(x, y)
            Next
        Next
        Return Nothing
    End Function

    Private Shared Sub Mouse(ByVal Run As GameRun, ByVal EventName As String, ByVal At As Point, Optional ByVal Button As MouseButtons = MouseButtons.None, Optional ByVal Delta As Integer = 0)
        ' The event is raised with zero clicks at the client point, then one frame runs so the
        ' input step sees it.
        Run.Raise(EventName, New MouseEventArgs(Button, 0, At.X, At.Y, Delta))
        Run.Frame()
    End Sub

    Private Shared Function Icon(ByVal Run As GameRun) As TVMesh
        ' The icon's mesh is a private field of clsGameIcon, read by reflection so its Enabled
        ' flag and position can be checked.
        Return DirectCast(GetType(clsGameIcon).GetField("Mesh", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Run.Game.Icon), TVMesh)
    End Function

    ''' <summary>
    ''' Normal pointing along -z, used to pick the front faces of pieces.
    ''' </summary>
    Private Shared ReadOnly Front As TV_3DVECTOR = Constants.Vector3D(0, 0, -1)

    <Fact>
    Public Sub TheIconShowsOnMiddleAndEdgePiecesOnly()
        Using Run As New GameRun
            Follow(Run)
            ' By the slot count above, piece 7 sits at x 0, y 1 on the front layer, an edge piece;
            ' the icon takes its x and y and sits at z -1.51.
            Mouse(Run, "MouseMove", PixelOn(Run, 7, Front).Value)
            Assert.True(Icon(Run).Enabled)
            Dim At As TV_3DVECTOR = Icon(Run).GetPosition()
            Assert.Equal(0, At.x, 4)
            Assert.Equal(1, At.y, 4)
            Assert.Equal(-1.51, At.z, 4)

            ' Piece 6 is at x -1, y 1 on the front layer, a corner, so the icon must hide.
            Mouse(Run, "MouseMove", PixelOn(Run, 6, Front).Value)
            Assert.False(Icon(Run).Enabled)
            ' The top-left pixel is expected to hit nothing, which also hides the icon.
            Mouse(Run, "MouseMove", New Point(0, 0))
            Assert.False(Icon(Run).Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub AClickTurnsTheLayerThatHoldsThePiece()
        Using Run As New GameRun
            Follow(Run)
            Dim Before() As Long = Run.Slots()
            ' Piece 3 sits at x -1, y 0 on the front layer, so the click must turn the x = -1
            ' layer. Piece 12, at x -1, y 0, z 0, is that layer's centre and turns in place,
            ' keeping its slot.
            Dim At As Point = PixelOn(Run, 3, Front).Value
            Mouse(Run, "MouseMove", At)
            Mouse(Run, "MouseDown", At, MouseButtons.Left)
            Mouse(Run, "MouseUp", At, MouseButtons.Left)
            Run.Settle()

            For i As Integer = 0 To 25
                Dim Pos As TV_3DVECTOR = Run.Game.Objects.Cube.GetPosition(i)
                ' Only x is checked, since a turn of an x layer leaves every x unchanged.
                Assert.Equal(Math.Round(Pos.x), Pos.x, 3)
                If Run.Game.Objects.Cube.Pos(i).x = -1 And i <> 12 Then
                    Assert.NotEqual(Before(i), Run.Slots()(i))
                Else
                    Assert.Equal(Before(i), Run.Slots()(i))
                End If
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ACtrlDragOrbitsTheCamera()
        Using Run As New GameRun
            Follow(Run)
            Dim At As New Point(Run.Form.ClientSize.Width \ 2, Run.Form.ClientSize.Height \ 2)
            Dim Seen As TVCollisionResult = Run.TV.Scene.MousePick(At.X, At.Y)
            Dim Yaw As Single = Run.Game.Camera.Rotation.y
            ' Ctrl is held through the whole drag and released only after the mouse button comes
            ' up.
            Run.Raise("KeyDown", New KeyEventArgs(Keys.ControlKey Or Keys.Control))
            Mouse(Run, "MouseMove", At)
            Mouse(Run, "MouseDown", At, MouseButtons.Left)
            Mouse(Run, "MouseMove", New Point(At.X - 60, At.Y), MouseButtons.Left)
            Mouse(Run, "MouseUp", New Point(At.X - 60, At.Y), MouseButtons.Left)
            Run.Raise("KeyUp", New KeyEventArgs(Keys.ControlKey))
            Run.Frame()

            ' A 60-pixel drag to the left gives -0.6 of yaw. From the starting yaw of 0.4581, that
            ' goes below zero to -0.1419, so it wraps by adding 2π.
            Assert.Equal(Yaw - 0.6 + Constants.Pi2, Run.Game.Camera.Rotation.y, 4)
            Dim Now As TVCollisionResult = Run.TV.Scene.MousePick(At.X, At.Y)
            ' The pick at the centre must no longer meet the same mesh and group it met before the
            ' orbit.
            Assert.False(Now.GetCollisionMesh Is Seen.GetCollisionMesh And Now.GetCollisionGroup = Seen.GetCollisionGroup)
        End Using
    End Sub

    <Fact>
    Public Sub TheWheelZoomsOnePercentAUnit()
        Using Run As New GameRun
            Dim Distance As Single = Run.TV.CamDistance
            ' One notch of -120 is expected to bring the camera in to 0.88 of its distance.
            Mouse(Run, "MouseWheel", New Point(10, 10), Delta:=-120)
            Assert.Equal(Distance * 0.88, Run.TV.CamDistance, 4)
        End Using
    End Sub

    <Fact>
    Public Sub PitchStopsAndYawWraps()
        Using Run As New GameRun
            ' Pitch stops at 3/16 of a full turn either way, so RotX(10) and RotX(-20) both end on
            ' that limit.
            Run.Game.Camera.RotX(10)
            Assert.Equal(Constants.Pi2 * 3 / 16, Run.Game.Camera.Rotation.x, 5)
            Run.Game.Camera.RotX(-20)
            Assert.Equal(-Constants.Pi2 * 3 / 16, Run.Game.Camera.Rotation.x, 5)
            ' Yaw starts at 0.4581. Adding 6 gives 6.4581, above 2π, which wraps to about 0.1749.
            ' RotY(-1) then gives -0.8251, which wraps up to 5.4581.
            Run.Game.Camera.RotY(6)
            Assert.Equal(0.4581 + 6 - Constants.Pi2, Run.Game.Camera.Rotation.y, 4)
            Run.Game.Camera.RotY(-1)
            Assert.Equal(0.4581 + 5, Run.Game.Camera.Rotation.y, 4)
        End Using
    End Sub

    <Fact>
    Public Sub ZoomStopsAtFiftyAndBelowTwoBecomesThree()
        Using Run As New GameRun
            ' From 48, zooming out by 1.12 would give 53.76, which is held at 50. From 2.1,
            ' zooming in by 0.88 would give 1.848, below 2, so the distance becomes 3.
            Run.TV.CamDistance = 48
            Mouse(Run, "MouseWheel", New Point(10, 10), Delta:=120)
            Assert.Equal(50, Run.TV.CamDistance)
            Run.TV.CamDistance = 2.1
            Mouse(Run, "MouseWheel", New Point(10, 10), Delta:=-120)
            Assert.Equal(3, Run.TV.CamDistance)
        End Using
    End Sub

    <Fact>
    Public Sub AHitOutsideTheFaceGroupsHidesTheIconAndAClickKeepsTheLastSide()
        Using Run As New GameRun
            Follow(Run)
            Mouse(Run, "MouseMove", PixelOn(Run, 5, Front).Value)
            Assert.True(Icon(Run).Enabled)

            ' The pick result is shared with the icon, so setting its Group to 6, outside the face
            ' groups, hides the icon on its next update without any new pick.
            Dim Hit As TVCollisionResult = Run.TV.ColResult
            Hit.Group = 6
            Run.Game.Icon.Update()
            Assert.False(Icon(Run).Enabled)

            ' The click still queues a rotate of the right side picked before the change, using
            ' the icon's Clockwise flag and a Y1 of 1.
            Run.Game.Icon.Click()
            With Run.TV.Command.Current
                Assert.Equal(Cmd.cRotateCube, .Command)
                Assert.Equal(eCubeSide.cRight, CType(.X1, eCubeSide))
                Assert.Equal(Run.Game.Icon.Clockwise, .Toggle)
                Assert.Equal(1, .Y1)
            End With
        End Using
    End Sub
End Class
