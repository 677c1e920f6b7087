' Tracks one piece of the cube: its mesh, its slot among 26 positions and any quarter turn in
' progress. A turn starts with RotateX, RotateY or RotateZ and advances in Update through a
' rotation on DummyMesh, to which the piece is attached. When the turn ends, the piece keeps its
' new place and UpdatePosition rounds the mesh position to the -1..1 grid and converts it to a
' slot. Slots 0 to 8 form the front layer, 9 to 16 the middle layer without its centre, and 17 to
' 25 the back. GetSaveState and SetSaveState store and restore orientation and position as text.
Imports MTV3D65

Partial Public Class clsPiece
    Private TV As clsTVCommonObjects
    Private Game As clsGameLoop
    Private MyMesh As TVMesh
    Private DummyMesh As TVMesh
    ''' <summary>
    ''' Slot 0 to 25 from the last UpdatePosition, read through GetCurrentIndex.
    ''' </summary>
    Private lngCurrentPosition As Long
    Private booRotating As Boolean
    ''' <summary>
    ''' Angle turned so far on each axis; vecRotDir holds the Value of the running turn on its axis
    ''' and zero on the others.
    ''' </summary>
    Private vecRotation As TV_3DVECTOR
    Private vecRotDir As TV_3DVECTOR
    Private sngSpeed As Single
    Private lngIndex As Long
    Private MyPos As TV_3DVECTOR

    Public Sub Initialize(ByVal GameLoop As clsGameLoop, ByVal TVCommonObjects As clsTVCommonObjects, ByVal Index As Long)
        TV = TVCommonObjects
        Game = GameLoop

        CreatePiece(Index)
        lngIndex = Index
    End Sub
    Public Sub Destroy()
        MyMesh.Destroy()
        MyMesh = Nothing
        DummyMesh.Destroy()
        Game = Nothing
        TV = Nothing
    End Sub
    ''' <summary>
    ''' Maps a piece index to its 0..8 place within its layer. The middle layer has no centre, so
    ''' the offset is 9 below 13 and 8 from 13 up. Example: 14 gives 14 - 8 = 6, so PosX is 6 Mod 3
    ''' - 1 = -1 and PosY is 6 \ 3 - 1 = 1.
    ''' </summary>
    Private Function GetPosition(ByVal Index As Long) As Long
        'get index on array based on slice
        Dim Z As Long

        Z = PosZ(Index)
        Select Case Z
            Case -1 To 1
                Select Case Z
                    Case -1
                        GetPosition = Index
                    Case 0
                        If Index < 13 Then
                            GetPosition = Index - 9
                        Else
                            GetPosition = Index - 8
                        End If
                    Case 1
                        GetPosition = Index - 17
                End Select
            Case Else
                'invalid
        End Select
    End Function
    Private Function PosX(ByVal Index As Long) As Long
        Return GetPosition(Index) Mod 3 - 1
    End Function
    Private Function PosY(ByVal Index As Long) As Long
        Return GetPosition(Index) \ 3 - 1
    End Function
    Private Function PosZ(ByVal Index As Long) As Long
        If Index < 9 Then
            'front  -1
            Return -1
        ElseIf Index > 16 Then
            'back   1
            Return 1
        Else
            'middle 0
            Return 0
        End If
    End Function
    Public ReadOnly Property Pos() As TV_3DVECTOR
        Get
            Pos = MyPos
        End Get
    End Property
    ''' <summary>
    ''' Returns False and changes nothing while a turn runs. Otherwise it sets only this axis,
    ''' relying on the other axes having been cleared when the last turn ended.
    ''' </summary>
    Public Function RotateX(ByVal Value As Long, ByVal Speed As Single) As Boolean
        If booRotating = True Then
            RotateX = False
        Else
            vecRotDir.x = Value
            booRotating = True
            sngSpeed = Speed
            RotateX = True
        End If
    End Function
    Public Function RotateY(ByVal Value As Long, ByVal Speed As Single) As Boolean
        If booRotating = True Then
            RotateY = False
        Else
            vecRotDir.y = Value
            booRotating = True
            sngSpeed = Speed
            RotateY = True
        End If
    End Function
    Public Function RotateZ(ByVal Value As Long, ByVal Speed As Single) As Boolean
        If booRotating = True Then
            RotateZ = False
        Else
            vecRotDir.z = Value
            booRotating = True
            sngSpeed = Speed
            RotateZ = True
        End If
    End Function
    Public Function Update() As Boolean

        If booRotating = False Then
            Update = False
            Exit Function
        End If

        'update to new position
        vecRotation.x = vecRotation.x + (vecRotDir.x * 0.004 * TV.TimeElapsed * sngSpeed)
        vecRotation.y = vecRotation.y + (vecRotDir.y * 0.004 * TV.TimeElapsed * sngSpeed)
        vecRotation.z = vecRotation.z + (vecRotDir.z * 0.004 * TV.TimeElapsed * sngSpeed)

        'check rotations
        If Math.Abs(vecRotation.x) > TV3DApplication.Constants.PiH Then
            vecRotation.x = TV3DApplication.Constants.PiH * vecRotDir.x
            booRotating = False
        End If
        If Math.Abs(vecRotation.y) > TV3DApplication.Constants.PiH Then
            vecRotation.y = TV3DApplication.Constants.PiH * vecRotDir.y
            booRotating = False
        End If
        If Math.Abs(vecRotation.z) > TV3DApplication.Constants.PiH Then
            vecRotation.z = TV3DApplication.Constants.PiH * vecRotDir.z
            booRotating = False
        End If

        'rotate cube
        DummyMesh.SetRotation(vecRotation.x, vecRotation.y, vecRotation.z)
        If booRotating = False Then
            'attach to dummy mesh
            MyMesh.AttachTo(CONST_TV_NODETYPE.TV_NODETYPE_MESH, -1, -1, True)
            DummyMesh.SetRotation()
            MyMesh.AttachTo(CONST_TV_NODETYPE.TV_NODETYPE_MESH, DummyMesh.GetIndex)
            'finished
            vecRotDir.x = 0
            vecRotDir.y = 0
            vecRotDir.z = 0
            vecRotation.x = 0
            vecRotation.y = 0
            vecRotation.z = 0
            'completed, recalculate position so all pieces always face the correct way
            UpdatePosition()
        End If
        ' True means a turn was in progress this frame, including the frame on which it finished.
        Return True
    End Function
    Public Sub UpdatePosition()
        'get mesh's position, use to update current array position
        Dim X As Long
        Dim Y As Long
        Dim Z As Long
        Dim lngValue As Long
        Dim vecPos As TV_3DVECTOR = MyMesh.GetPosition

        ' Rounding keeps the grid coordinates whole even when floating-point error leaves the mesh
        ' slightly off the grid.
        X = Math.Round(vecPos.x)
        Y = Math.Round(vecPos.y)
        Z = Math.Round(vecPos.z)
        MyPos = TV3DApplication.Constants.Vector3D(X, Y, Z)

        'set array value
        lngValue = X + 1
        ' Slot = (X+1) + 3(Y+1) + 9(Z+1), from 0 to 26; values above 13 drop by one because the
        ' centre, 13, holds no piece. Example: (1, 1, 1) gives 26, stored as 25.
        lngValue = ((Y + 1) * 3) + lngValue
        lngValue = ((Z + 1) * 9) + lngValue
        If lngValue > 13 Then lngValue = lngValue - 1

        lngCurrentPosition = lngValue
    End Sub
    Public Function GetSaveState() As String
        Dim vecO As TV_3DQUATERNION = MyMesh.GetQuaternion
        Dim vec As TV_3DVECTOR = MyMesh.GetPosition

        ' Seven fields joined by "|": quaternion w, x, y, z, then position x, y, z, each rounded
        ' to 8 decimals; SetSaveState reads them in the same order.
        GetSaveState = Math.Round(vecO.w, 8) & "|" & Math.Round(vecO.x, 8) & "|" & Math.Round(vecO.y, 8) & "|" & Math.Round(vecO.z, 8) & "|" & Math.Round(vec.x, 8) & "|" & Math.Round(vec.y, 8) & "|" & Math.Round(vec.z, 8)

    End Function
    Public Sub SetSaveState(ByVal Value As String)
        ' Text with fewer than seven fields makes the indexing below throw; each field is
        ' converted from text implicitly.
        Dim MyArray() = Value.Split("|"c)
        Dim vecO As TV_3DQUATERNION

        vecO.w = MyArray(0)
        vecO.x = MyArray(1)
        vecO.y = MyArray(2)
        vecO.z = MyArray(3)
        MyMesh.SetQuaternion(vecO)
        MyMesh.SetPosition(MyArray(4), MyArray(5), MyArray(6))
        ' Recomputes the slot from the restored position so that GetCurrentIndex matches it.
        UpdatePosition()
    End Sub
    Public ReadOnly Property GetMeshPosition() As TV_3DVECTOR
        Get
            GetMeshPosition = Mesh.GetPosition
        End Get
    End Property
    Public ReadOnly Property Mesh() As TVMesh
        Get
            Mesh = MyMesh
        End Get
    End Property
    Public ReadOnly Property GetCurrentIndex() As Long
        Get
            GetCurrentIndex = lngCurrentPosition
        End Get
    End Property
End Class
