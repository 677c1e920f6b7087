' Stand-in for the 3D engine's scene, camera and mouse pick. It keeps the meshes and the camera and
' answers picks against box meshes; it draws nothing.
<Assembly: Runtime.CompilerServices.InternalsVisibleTo("TV3DApplication.Tests")>

Namespace MTV3D65

    Public Class TVScene
        Private Meshes As New List(Of TVMesh)
        Private Camera As New TVCamera
        Private NextIndex As Integer

        Public Function CreateMeshBuilder(Optional ByVal Name As String = "") As TVMesh
            Dim m As New TVMesh
            m.Scene = Me
            m.Index = NextIndex
            NextIndex += 1
            Meshes.Add(m)
            Return m
        End Function

        Friend Function Mesh(ByVal Index As Integer) As TVMesh
            Return Meshes.Find(Function(m) m.Index = Index)
        End Function

        Friend Sub Remove(ByVal m As TVMesh)
            Meshes.Remove(m)
        End Sub

        Public Function GetCamera() As TVCamera
            Return Camera
        End Function

        Public Sub SetRenderMode(ByVal Mode As CONST_TV_RENDERMODE)
            ' The mode is only written to the debug log here, where the engine draws in the given
            ' mode from then on.
            DebugLog.Write("Render mode " & Mode.ToString())
        End Sub

        ''' <summary>
        ''' The body is empty, so the colour is not kept, where the engine clears each frame to it.
        ''' </summary>
        Public Sub SetBackgroundColor(ByVal r As Single, ByVal g As Single, ByVal b As Single)
        End Sub

        ''' <summary>Draws nothing: this stand-in is no renderer.</summary>
        Public Sub RenderAllMeshes()
        End Sub

        Public Sub DestroyAllMeshes()
            Meshes.Clear()
        End Sub

        ' The game has no actors, landscapes, minimeshes or particle systems: nothing to destroy.
        Public Sub DestroyAllActors()
        End Sub

        Public Sub DestroyAllLandscapes()
        End Sub

        Public Sub DestroyAllMinimeshes()
        End Sub

        Public Sub DestroyAllParticleSystems()
        End Sub

        ''' <summary>
        ''' The ray from the camera through client pixel (X, Y) against every enabled,
        ''' collision-enabled box; the nearest hit, or a result whose IsCollision is False.
        ''' </summary>
        Public Function MousePick(ByVal X As Integer, ByVal Y As Integer) As TVCollisionResult
            Dim Result As New TVCollisionResult
            Dim Size As Drawing.Size = TVEngine.ClientSize()
            Dim Tangent As Double = Math.Tan(Camera.FieldOfView * Math.PI / 360)
            Dim View As TV_3DMATRIX = Camera.GetMatrix()
            Dim Origin As TV_3DVECTOR = Camera.GetPosition()
            Dim Dir As TV_3DVECTOR = Transform.Apply(Transform.Vector( _
                CSng((2 * (X + 0.5) / Size.Width - 1) * Tangent * Size.Width / Size.Height), _
                CSng((1 - 2 * (Y + 0.5) / Size.Height) * Tangent), 1), View, True)
            Dim Nearest As Double = Double.MaxValue

            For Each m As TVMesh In Meshes
                ' Only boxes made by CreateBox can be hit, so a mesh loaded with LoadXFile never
                ' is, whereas the engine tests each mesh's own geometry.
                If m.IsBox And m.Enabled And m.CollisionEnabled Then
                    Dim World As TV_3DMATRIX = m.WorldMatrix()
                    Dim ToLocal As TV_3DMATRIX = Transform.Inverse(World)
                    Dim o() As Single = Coords(Transform.Apply(Origin, ToLocal))
                    Dim d() As Single = Coords(Transform.Apply(Dir, ToLocal, True))
                    Dim h() As Single = Coords(m.BoxHalf)
                    Dim tEnter As Double = Double.MinValue, tExit As Double = Double.MaxValue
                    Dim Axis As Integer = -1, Sign As Integer
                    For a As Integer = 0 To 2
                        If d(a) = 0 Then
                            If Math.Abs(o(a)) > h(a) Then tEnter = Double.MaxValue
                        Else
                            Dim t1 As Double = (-h(a) - o(a)) / d(a), t2 As Double = (h(a) - o(a)) / d(a)
                            If Math.Min(t1, t2) > tEnter Then
                                tEnter = Math.Min(t1, t2)
                                Axis = a
                                Sign = If(d(a) > 0, -1, 1)
                            End If
                            tExit = Math.Min(tExit, Math.Max(t1, t2))
                        End If
                    Next
                    If Axis >= 0 And tEnter <= tExit And tEnter >= 0 And tEnter < Nearest Then
                        Nearest = tEnter
                        Dim n(2) As Single
                        n(Axis) = Sign
                        Result.IsHit = True
                        Result.Mesh = m
                        Result.Group = FaceGroup(Axis, Sign)
                        Result.Normal = Transform.Normalize(Transform.Apply(Transform.Vector(n(0), n(1), n(2)), World, True))
                        Result.Impact = Transform.Vector(CSng(Origin.x + tEnter * Dir.x), CSng(Origin.y + tEnter * Dir.y), CSng(Origin.z + tEnter * Dir.z))
                    End If
                End If
            Next
            Return Result
        End Function

        ''' <summary>The group numbering of TVMesh.CreateBox.</summary>
        Private Shared Function FaceGroup(ByVal Axis As Integer, ByVal Sign As Integer) As Integer
            Select Case Axis
                Case 0 : Return If(Sign < 0, 2, 3)
                Case 1 : Return If(Sign > 0, 4, 5)
                Case Else : Return If(Sign < 0, 0, 1)
            End Select
        End Function

        Private Shared Function Coords(ByVal v As TV_3DVECTOR) As Single()
            Return New Single() {v.x, v.y, v.z}
        End Function
    End Class

    Public Class TVCollisionResult
        Friend IsHit As Boolean
        Friend Mesh As TVMesh
        Friend Impact As TV_3DVECTOR
        Friend Normal As TV_3DVECTOR
        Friend Group As Integer = -1

        Public Function IsCollision() As Boolean
            Return IsHit
        End Function

        Public Function GetCollisionMesh() As TVMesh
            Return Mesh
        End Function

        Public Function GetCollisionImpact() As TV_3DVECTOR
            Return Impact
        End Function

        Public Function GetCollisionNormal() As TV_3DVECTOR
            Return Normal
        End Function

        Public Function GetCollisionGroup() As Integer
            Return Group
        End Function
    End Class

    Public Class TVCamera
        Private Position As TV_3DVECTOR
        Private Rotation As TV_3DMATRIX = Transform.Identity()
        ''' <summary>The vertical field of view in degrees.</summary>
        Friend FieldOfView As Single = 60

        Public Sub SetViewFrustum(ByVal FOV As Single, ByVal FarPlane As Single, Optional ByVal NearPlane As Single = 0.1)
            ' FarPlane and NearPlane are dropped here and only the field of view is kept, while
            ' the engine builds its projection from all three.
            FieldOfView = FOV
        End Sub

        Public Sub SetPosition(ByVal x As Single, ByVal y As Single, ByVal z As Single)
            Position = Transform.Vector(x, y, z)
        End Sub

        Public Function GetPosition() As TV_3DVECTOR
            Return Position
        End Function

        ''' <summary>Moves along the camera's own Z (front), Y (up) and X (right) axes.</summary>
        Public Sub MoveRelative(ByVal Front As Single, ByVal Up As Single, ByVal Right As Single)
            Dim d As TV_3DVECTOR = Transform.Apply(Transform.Vector(Right, Up, Front), Rotation, True)
            Position = Transform.Vector(Position.x + d.x, Position.y + d.y, Position.z + d.z)
        End Sub

        ''' <summary>The camera's world matrix: rows right, up, forward, then the position.</summary>
        Public Function GetMatrix() As TV_3DMATRIX
            GetMatrix = Rotation
            GetMatrix.m41 = Position.x : GetMatrix.m42 = Position.y : GetMatrix.m43 = Position.z
        End Function

        ''' <summary>
        ''' Puts the camera at once at Offset in the chased mesh's space, looking at LookAt in the
        ''' same space; the smoothing arguments are taken and not used.
        ''' </summary>
        Public Sub ChaseCamera(ByVal Mesh As TVMesh, ByVal Offset As TV_3DVECTOR, ByVal LookAt As TV_3DVECTOR, ByVal Speed As Single, _
                               Optional ByVal Slerp As Boolean = True, Optional ByVal Distance As Single = 100000, _
                               Optional ByVal Threshold As Single = 0.01, Optional ByVal Smooth As Boolean = True, _
                               Optional ByVal Rotation As Boolean = True)
            Dim World As TV_3DMATRIX = Mesh.WorldMatrix()
            Position = Transform.Apply(Offset, World)
            Me.Rotation = Transform.LookAt(Position, Transform.Apply(LookAt, World))
        End Sub
    End Class

End Namespace
