' Stand-in for the 3D engine's mesh: it keeps a transform, a parent and what is set on it, and
' draws nothing. Angles are radians; axes as in Direct3D (+X right, +Y up, +Z away).
Namespace MTV3D65

    Public Class TVMesh
        Friend Scene As TVScene
        Friend Index As Integer
        Private Rotation As TV_3DMATRIX = Transform.Identity()
        Private Position As TV_3DVECTOR
        Private Scale As TV_3DVECTOR = Transform.Vector(1, 1, 1)
        Private Parent As TVMesh
        ''' <summary>Half the size of the box made by CreateBox; zero where there is no box.</summary>
        Friend BoxHalf As TV_3DVECTOR
        Friend IsBox As Boolean
        Friend Enabled As Boolean = True
        Friend CollisionEnabled As Boolean = True
        Friend XFile As String
        Friend Material As Integer
        ''' <summary>The texture of each group; -1 sets every group.</summary>
        Friend Textures As New Dictionary(Of Integer, Integer)

        ''' <summary>
        ''' A centred box with six groups, one a face: 0 front (-Z), 1 back (+Z), 2 left (-X),
        ''' 3 right (+X), 4 top (+Y), 5 bottom (-Y).
        ''' </summary>
        Public Sub CreateBox(ByVal Width As Single, ByVal Height As Single, ByVal Depth As Single)
            BoxHalf = Transform.Vector(Width / 2, Height / 2, Depth / 2)
            IsBox = True
        End Sub

        Public Sub LoadXFile(ByVal FileName As String)
            XFile = FileName
            If Not IO.File.Exists(FileName) Then DebugLog.Write("Model file not found: " & FileName)
        End Sub

        Public Function GetIndex() As Integer
            Return Index
        End Function

        Public Sub Destroy()
            Scene.Remove(Me)
        End Sub

        Public Sub Enable(ByVal Value As Boolean)
            Enabled = Value
        End Sub

        Public Sub SetCollisionEnable(ByVal Value As Boolean)
            CollisionEnabled = Value
        End Sub

        Public Sub SetTexture(ByVal Texture As Integer, Optional ByVal Group As Integer = -1)
            Textures(Group) = Texture
        End Sub

        Public Sub SetMaterial(ByVal Material As Integer)
            Me.Material = Material
        End Sub

        ' Drawing settings: a renderer's concern, taken and not kept.
        Public Sub SetLightingMode(ByVal Mode As CONST_TV_LIGHTINGMODE)
        End Sub

        Public Sub SetCullMode(ByVal Mode As CONST_TV_CULLING)
        End Sub

        Public Sub SetAlphaTest(ByVal Enable As Boolean, Optional ByVal RefValue As Integer = 0)
        End Sub

        Public Sub SetBlendingMode(ByVal Mode As CONST_TV_BLENDINGMODE)
        End Sub

        Public Sub SetTextureModEnable(ByVal Enable As Boolean)
        End Sub

        Public Sub SetTextureModTranslationScale(ByVal U As Single, ByVal V As Single, ByVal ScaleU As Single, ByVal ScaleV As Single)
        End Sub

        Public Sub SetPosition(ByVal x As Single, ByVal y As Single, ByVal z As Single)
            Position = Transform.Vector(x, y, z)
        End Sub

        ''' <summary>The world position.</summary>
        Public Function GetPosition() As TV_3DVECTOR
            Dim m As TV_3DMATRIX = WorldMatrix()
            Return Transform.Vector(m.m41, m.m42, m.m43)
        End Function

        Public Sub SetScale(ByVal x As Single, ByVal y As Single, ByVal z As Single)
            Scale = Transform.Vector(x, y, z)
        End Sub

        ''' <summary>Yaw y, then pitch x, then roll z, as Direct3D composes them; no arguments: none.</summary>
        Public Sub SetRotation(Optional ByVal x As Single = 0, Optional ByVal y As Single = 0, Optional ByVal z As Single = 0)
            Rotation = Transform.Multiply(Transform.Multiply(Transform.RotationZ(z), Transform.RotationX(x)), Transform.RotationY(y))
        End Sub

        ''' <summary>Turns the mesh about its own X axis.</summary>
        Public Sub RotateX(ByVal Angle As Single)
            Rotation = Transform.Multiply(Transform.RotationX(Angle), Rotation)
        End Sub

        ''' <summary>Turns the mesh about its own Y axis.</summary>
        Public Sub RotateY(ByVal Angle As Single)
            Rotation = Transform.Multiply(Transform.RotationY(Angle), Rotation)
        End Sub

        ''' <summary>Moves along the mesh's own Z (front), Y (up) and X (right) axes.</summary>
        Public Sub MoveRelative(ByVal Front As Single, ByVal Up As Single, ByVal Right As Single)
            Dim d As TV_3DVECTOR = Transform.Apply(Transform.Vector(Right, Up, Front), Rotation, True)
            Position = Transform.Vector(Position.x + d.x, Position.y + d.y, Position.z + d.z)
        End Sub

        Public Sub SetMatrix(ByVal Matrix As TV_3DMATRIX)
            SetLocal(Matrix)
        End Sub

        ''' <summary>The world rotation.</summary>
        Public Function GetQuaternion() As TV_3DQUATERNION
            Dim m As TV_3DMATRIX = WorldMatrix()
            Return Transform.ToQuaternion(Unscaled(m))
        End Function

        Public Sub SetQuaternion(ByVal Value As TV_3DQUATERNION)
            Rotation = Transform.FromQuaternion(Value)
        End Sub

        ''' <summary>
        ''' Follows the mesh ParentIndex from now on; -1 detaches. KeepMatrix keeps the world
        ''' transform as it is, else the local one is kept.
        ''' </summary>
        Public Sub AttachTo(ByVal NodeType As CONST_TV_NODETYPE, ByVal ParentIndex As Integer, Optional ByVal SubIndex As Integer = -1, Optional ByVal KeepMatrix As Boolean = False)
            Dim World As TV_3DMATRIX = WorldMatrix()
            If ParentIndex = -1 Then Parent = Nothing Else Parent = Scene.Mesh(ParentIndex)
            If KeepMatrix Then
                If Parent Is Nothing Then
                    SetLocal(World)
                Else
                    SetLocal(Transform.Multiply(World, Transform.Inverse(Parent.WorldMatrix())))
                End If
            End If
        End Sub

        Friend Function WorldMatrix() As TV_3DMATRIX
            Dim m As TV_3DMATRIX = Transform.Identity()
            m.m11 = Scale.x : m.m22 = Scale.y : m.m33 = Scale.z
            m = Transform.Multiply(m, Rotation)
            m.m41 = Position.x : m.m42 = Position.y : m.m43 = Position.z
            If Parent IsNot Nothing Then m = Transform.Multiply(m, Parent.WorldMatrix())
            Return m
        End Function

        ''' <summary>Splits a matrix into scale, rotation and position.</summary>
        Private Sub SetLocal(ByVal m As TV_3DMATRIX)
            Position = Transform.Vector(m.m41, m.m42, m.m43)
            Scale = Transform.Vector(Length(m.m11, m.m12, m.m13), Length(m.m21, m.m22, m.m23), Length(m.m31, m.m32, m.m33))
            Rotation = Unscaled(m)
        End Sub

        Private Shared Function Unscaled(ByVal m As TV_3DMATRIX) As TV_3DMATRIX
            Dim r As TV_3DMATRIX = Transform.Identity()
            Dim sx As Single = Length(m.m11, m.m12, m.m13), sy As Single = Length(m.m21, m.m22, m.m23), sz As Single = Length(m.m31, m.m32, m.m33)
            r.m11 = m.m11 / sx : r.m12 = m.m12 / sx : r.m13 = m.m13 / sx
            r.m21 = m.m21 / sy : r.m22 = m.m22 / sy : r.m23 = m.m23 / sy
            r.m31 = m.m31 / sz : r.m32 = m.m32 / sz : r.m33 = m.m33 / sz
            Return r
        End Function

        Private Shared Function Length(ByVal x As Single, ByVal y As Single, ByVal z As Single) As Single
            Return CSng(Math.Sqrt(x * x + y * y + z * z))
        End Function
    End Class

End Namespace
