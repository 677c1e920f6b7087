Imports MTV3D65

Partial Public Class clsPiece
    ''' <summary>
    ''' Builds the piece: a 1x1x1 box at its slot, each face group (numbered as eCubeSide) textured
    ''' with the cube's side texture where the piece is on that side, else with cEdge; the box hangs
    ''' on DummyMesh at the origin, which Update turns.
    ''' </summary>
    Private Sub CreatePiece(ByVal Index As Long)
        Dim Side As eCubeSide
        Dim booOnSide() As Boolean = {PosZ(Index) = -1, PosZ(Index) = 1, PosX(Index) = -1, _
                                      PosX(Index) = 1, PosY(Index) = 1, PosY(Index) = -1}

        MyMesh = TV.Scene.CreateMeshBuilder()
        With MyMesh
            .CreateBox(1, 1, 1)
            .SetPosition(PosX(Index), PosY(Index), PosZ(Index))
            For Side = eCubeSide.cFront To eCubeSide.cBottom
                If booOnSide(Side) Then
                    .SetTexture(Game.Objects.Cube(Side), Side)
                Else
                    .SetTexture(Game.Objects.Cube(eCubeSide.cEdge), Side)
                End If
            Next
        End With

        DummyMesh = TV.Scene.CreateMeshBuilder()
        DummyMesh.SetPosition(0, 0, 0)
        MyMesh.AttachTo(CONST_TV_NODETYPE.TV_NODETYPE_MESH, DummyMesh.GetIndex)

        UpdatePosition()
    End Sub
End Class
