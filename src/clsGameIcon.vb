' Shows a hover icon on the face of the cube piece under the current pick, and records which side
' a click would turn and in which direction. Update drives this every frame. It repositions a
' large plane in front of the camera, then turns the pick result in TV.ColResult into a piece
' index through MeshIndex. It then either hides the icon or moves it onto that piece and calls
' SetMesh, which finds the hit face from the rounded collision normal, lets SetIcon choose the
' texture cell and direction from the impact point, and then sets the side. Click queues a cube
' rotation from the booClockwise and lngSide values left by the last such pass.
Imports MTV3D65

Public Class clsGameIcon
    Private TV As clsTVCommonObjects
    Private Game As clsGameLoop
    Private Mesh As TVMesh
    ''' <summary>
    ''' Handle of the icon sheet texture, deleted in Destroy and exposed through Tex.
    ''' </summary>
    Private lngTex As Long
    Private Invisible As TVMesh
    ''' <summary>
    ''' Piece index under the pick, or -1 while the icon is hidden; SetIcon reads this field, not
    ''' SetMesh's parameter of the same name.
    ''' </summary>
    Private Index As Long
    ''' <summary>
    ''' Direction and side for the next Click; both keep their last values while no face is picked.
    ''' </summary>
    Private booClockwise As Boolean
    Private lngSide As modCommonEnums.eCubeSide

    Public Sub Initialize(ByVal TVCommonObjects As clsTVCommonObjects, ByVal GameLoop As clsGameLoop)
        TV = TVCommonObjects
        Game = GameLoop

        'create plane with icons
        Mesh = TV.Scene.CreateMeshBuilder
        lngTex = TV.Textures.LoadTexture(TV.AppPath & "Icons.png", , , , &HFFFAFFAC)
        With Mesh
            .LoadXFile(TV.AppPath & "Plane.x")
            .SetLightingMode(CONST_TV_LIGHTINGMODE.TV_LIGHTING_MANAGED)
            .SetMaterial(TV.LightMat(TV3DApplication.Constants.eLightMaterial.lTransparent))
            .SetTexture(lngTex)
            ' Texture modification must be on for SetIcon's translation and scale calls to take
            ' effect; each of those calls shows one third by one third of the sheet.
            .SetTextureModEnable(True)
            .SetCollisionEnable(False)
            .SetAlphaTest(True, 1)
            .SetBlendingMode(CONST_TV_BLENDINGMODE.TV_BLEND_ALPHA)
        End With

        'set up invisible plane
        Invisible = TV.Scene.CreateMeshBuilder
        With Invisible
            .LoadXFile(TV.AppPath & "Plane.x")
            .SetLightingMode(CONST_TV_LIGHTINGMODE.TV_LIGHTING_MANAGED)
            .SetMaterial(TV.LightMat(TV3DApplication.Constants.eLightMaterial.lStandard))
        End With
    End Sub
    Public Sub Destroy()
        ' After this, TV and Game are Nothing, so Update and Click can no longer be called.
        Invisible.Destroy()
        Invisible = Nothing
        TV.Textures.DeleteTexture(lngTex)
        Mesh.Destroy()
        Mesh = Nothing
        Game = Nothing
        TV = Nothing
    End Sub
    ''' <summary>
    ''' Expects Mesh to be already placed at the piece's centre; resets the plane's rotation, then
    ''' moves and turns it onto the hit face.
    ''' </summary>
    Private Function SetMesh(ByVal Index As Long) As Boolean
        Dim vecNormal As TV_3DVECTOR
        Dim vecPos As TV_3DVECTOR
        Dim X As Single
        Dim Y As Single
        Dim Z As Single
        Dim NewX As Single
        Dim NewY As Single
        Dim lngIndex As Long
        'get normal of collision place
        vecNormal = TV.ColResult.GetCollisionNormal()
        ' Rounding each normal component to -1, 0 or 1 names the face; for an axis-aligned face
        ' normal exactly one component is nonzero, so one of the six blocks below runs.
        X = Math.Round(vecNormal.x)
        Y = Math.Round(vecNormal.y)
        Z = Math.Round(vecNormal.z)
        vecPos = TV.ColResult.GetCollisionImpact()

        'assign icon depending on location
        If X = -1 Then  'left side
            NewX = -TV3DApplication.Constants.PiH
            NewY = TV3DApplication.Constants.PiH
            ' Each face passes the two impact coordinates lying in its plane, some negated, then
            ' the slots of its top, bottom, left, right and centre non-corner pieces in SetIcon's
            ' parameter order.
            SetIcon(-vecPos.z, vecPos.y, 14, 9, 20, 3, 12)
            ' An edge slot selects the neighbouring side it borders, and the centre slot selects
            ' this face's own side; some cases invert the direction SetIcon just chose, and any
            ' slot not listed leaves lngSide unchanged.
            lngIndex = Game.Objects.Cube.GetCurrentIndex(Index)
            Select Case lngIndex
                Case 3 To 20
                    Select Case lngIndex
                        Case 14
                            lngSide = modCommonEnums.eCubeSide.cTop
                        Case 9
                            lngSide = modCommonEnums.eCubeSide.cBottom
                        Case 3
                            lngSide = modCommonEnums.eCubeSide.cFront
                            ' Example: left face, piece in slot 3, impact y = 0.3: SetIcon matches
                            ' slot 3 as its Right argument, Y > 0 sets booClockwise True, and this
                            ' line flips it to False with side cFront.
                            booClockwise = Not booClockwise
                        Case 20
                            lngSide = modCommonEnums.eCubeSide.cBack
                            booClockwise = Not booClockwise
                        Case 12
                            lngSide = modCommonEnums.eCubeSide.cLeft
                    End Select
            End Select
        End If
        If X = 1 Then   'right side
            NewX = -TV3DApplication.Constants.PiH
            NewY = -TV3DApplication.Constants.PiH
            SetIcon(vecPos.z, vecPos.y, 16, 11, 5, 22, 13)
            lngIndex = Game.Objects.Cube.GetCurrentIndex(Index)
            Select Case lngIndex
                Case 5 To 22
                    Select Case lngIndex
                        Case 16
                            lngSide = modCommonEnums.eCubeSide.cTop
                        Case 11
                            lngSide = modCommonEnums.eCubeSide.cBottom
                        Case 5
                            lngSide = modCommonEnums.eCubeSide.cFront
                        Case 22
                            lngSide = modCommonEnums.eCubeSide.cBack
                        Case 13
                            lngSide = modCommonEnums.eCubeSide.cRight
                            booClockwise = Not booClockwise
                    End Select
            End Select
        End If
        If Y = -1 Then  'bottom side
            ' A half turn about X makes the plane face down; NewY stays at zero.
            NewX = TV3DApplication.Constants.Pi
            SetIcon(vecPos.x, -vecPos.z, 1, 18, 9, 11, 10)
            lngIndex = Game.Objects.Cube.GetCurrentIndex(Index)
            Select Case lngIndex
                Case 1 To 18
                    Select Case lngIndex
                        Case 1
                            lngSide = modCommonEnums.eCubeSide.cFront
                            booClockwise = Not booClockwise
                        Case 18
                            lngSide = modCommonEnums.eCubeSide.cBack
                            booClockwise = Not booClockwise
                        Case 9
                            lngSide = modCommonEnums.eCubeSide.cLeft
                        Case 11
                            lngSide = modCommonEnums.eCubeSide.cRight
                        Case 10
                            lngSide = modCommonEnums.eCubeSide.cBottom
                    End Select
            End Select
        End If
        ' No rotation here: NewX and NewY keep their zero start, so the plane keeps its loaded
        ' orientation.
        If Y = 1 Then   'top side
            SetIcon(vecPos.x, vecPos.z, 24, 7, 14, 16, 15)
            lngIndex = Game.Objects.Cube.GetCurrentIndex(Index)
            Select Case lngIndex
                Case 7 To 24
                    Select Case lngIndex
                        Case 24
                            lngSide = modCommonEnums.eCubeSide.cBack
                        Case 7
                            lngSide = modCommonEnums.eCubeSide.cFront
                        Case 14
                            lngSide = modCommonEnums.eCubeSide.cLeft
                        Case 16
                            lngSide = modCommonEnums.eCubeSide.cRight
                        Case 15
                            lngSide = modCommonEnums.eCubeSide.cTop
                            booClockwise = Not booClockwise
                    End Select
            End Select
        End If
        ' Front layer slots are 0 to 8 with centre 4; 1, 3, 5 and 7 are its edge pieces.
        If Z = -1 Then  'front
            NewX = -TV3DApplication.Constants.PiH
            SetIcon(vecPos.x, vecPos.y, 7, 1, 3, 5, 4)
            lngIndex = Game.Objects.Cube.GetCurrentIndex(Index)
            Select Case lngIndex
                Case 1 To 7
                    Select Case lngIndex
                        Case 7
                            lngSide = modCommonEnums.eCubeSide.cTop
                        Case 1
                            lngSide = modCommonEnums.eCubeSide.cBottom
                        Case 3
                            lngSide = modCommonEnums.eCubeSide.cLeft
                        Case 5
                            lngSide = modCommonEnums.eCubeSide.cRight
                        Case 4
                            lngSide = modCommonEnums.eCubeSide.cFront
                    End Select
            End Select
        End If
        If Z = 1 Then   'back
            NewX = -TV3DApplication.Constants.PiH
            NewY = TV3DApplication.Constants.Pi
            SetIcon(-vecPos.x, vecPos.y, 24, 18, 22, 20, 21)
            lngIndex = Game.Objects.Cube.GetCurrentIndex(Index)
            Select Case lngIndex
                Case 18 To 24
                    Select Case lngIndex
                        Case 24
                            lngSide = modCommonEnums.eCubeSide.cTop
                        Case 18
                            lngSide = modCommonEnums.eCubeSide.cBottom
                        Case 22
                            lngSide = modCommonEnums.eCubeSide.cRight
                            booClockwise = Not booClockwise
                        Case 20
                            lngSide = modCommonEnums.eCubeSide.cLeft
                            booClockwise = Not booClockwise
                        Case 21
                            lngSide = modCommonEnums.eCubeSide.cBack
                            booClockwise = Not booClockwise
                    End Select
            End Select
        End If

        'finally reposition icon accordingly
        With Mesh
            ' With no arguments this clears any earlier rotation, so the moves and turns below
            ' start from the same orientation on every call.
            .SetRotation()
            ' The nonzero normal component pushes the plane 0.51 along the hit axis, just past
            ' half the one-unit spacing of piece positions, so it sits outside the face; the
            ' components are passed in Z, Y, X order.
            .MoveRelative(Z * 0.51, Y * 0.51, X * 0.51)
            .RotateX(NewX)
            .RotateY(NewY)
        End With
    End Function
    ''' <summary>
    ''' Converts a scene mesh index into a piece index through the cube, or returns -1 for a corner
    ''' piece or a collision group outside 0 to 5.
    ''' </summary>
    Private Function MeshIndex(ByVal Index As Long) As Long
        Dim lngIndex As Long

        'get index of individual mesh
        lngIndex = Game.Objects.Cube.MeshIndex(Index)

        'we only want sides with meshes
        Select Case lngIndex
            ' These are the eight corner pieces, 0, 2, 6, 8 in the front layer and 17, 19, 23, 25
            ' in the back, so corners never get an icon.
            Case 0, 2, 6, 8, 17, 19, 23, 25
                Return -1
        End Select

        'now check collision group for proper entry
        Select Case TV.ColResult.GetCollisionGroup()
            Case 0, 1, 2, 3, 4, 5
                'a match!
                Return lngIndex
            Case Else
                'outside of a cube face
                Return -1
        End Select
    End Function
    ''' <summary>
    ''' Chooses the icon cell and the default direction from which half of the hovered piece was
    ''' hit. X and Y are world impact coordinates, and the middle row and column of pieces sit at
    ''' zero, so the sign tells the half. Only the five given slots match; any other slot changes
    ''' nothing.
    ''' </summary>
    Private Sub SetIcon(ByVal X As Single, ByVal Y As Single, ByVal Top As Long, ByVal Bottom As Long, ByVal Left As Long, ByVal Right As Long, ByVal Center As Long)
        Select Case Game.Objects.Cube.GetCurrentIndex(Index)
            Case Bottom
                If X > 0 Then
                    booClockwise = False
                    ' The first two arguments shift the visible third across and down the sheet;
                    ' here it is one third in each direction.
                    Mesh.SetTextureModTranslationScale(1 / 3, 1 / 3, 1 / 3, 1 / 3)
                Else
                    booClockwise = True
                    Mesh.SetTextureModTranslationScale(0, 1 / 3, 1 / 3, 1 / 3)
                End If
            Case Left
                If Y > 0 Then
                    booClockwise = True
                    Mesh.SetTextureModTranslationScale(0, 2 / 3, 1 / 3, 1 / 3)
                Else
                    booClockwise = False
                    Mesh.SetTextureModTranslationScale(1 / 3, 2 / 3, 1 / 3, 1 / 3)
                End If
            Case Center
                ' The centre cases use the first row of cells, top and bottom use the second, and
                ' left and right use the third.
                If X > 0 Then
                    booClockwise = False
                    Mesh.SetTextureModTranslationScale(0, 0, 1 / 3, 1 / 3)
                Else
                    booClockwise = True
                    Mesh.SetTextureModTranslationScale(1 / 3, 0, 1 / 3, 1 / 3)
                End If
            Case Right
                If Y > 0 Then
                    booClockwise = True
                    Mesh.SetTextureModTranslationScale(0, 2 / 3, 1 / 3, 1 / 3)
                Else
                    booClockwise = False
                    Mesh.SetTextureModTranslationScale(1 / 3, 2 / 3, 1 / 3, 1 / 3)
                End If
            Case Top
                If X > 0 Then
                    booClockwise = False
                    Mesh.SetTextureModTranslationScale(1 / 3, 1 / 3, 1 / 3, 1 / 3)
                Else
                    booClockwise = True
                    Mesh.SetTextureModTranslationScale(0, 1 / 3, 1 / 3, 1 / 3)
                End If
        End Select

    End Sub
    ''' <summary>
    ''' Copies the camera's transform, moves 54 units along the camera's own axes, tips the plane a
    ''' quarter turn about X and scales it 100 by 100 in its flat directions, so a large plane stays
    ''' ahead of the camera.
    ''' </summary>
    Private Sub UpdateCam()
        'set positions
        With Invisible
            .SetMatrix(TV.Camera.GetMatrix)
            .MoveRelative(54, 0, 0)
            .RotateX(-TV3DApplication.Constants.PiH)
            .SetScale(100, 1, 100)
        End With
    End Sub
    ''' <summary>
    ''' Called each frame after the camera: shows the icon on the face under the last pick, or
    ''' hides it where the pick met no face of a middle or edge piece.
    ''' </summary>
    Public Sub Update()
        UpdateCam()

        If TV.ColResult.IsCollision Then
            ' MeshIndex can still reject a hit, so Index may be -1 even when IsCollision is true.
            Index = MeshIndex(TV.ColResult.GetCollisionMesh.GetIndex)
        Else
            Index = -1
        End If

        If Index = -1 Then
            Mesh.Enable(False)
        Else
            ' The icon starts at the piece's centre; SetMesh then pushes it out to the hit face.
            Dim vecPos As TV_3DVECTOR = Game.Objects.Cube.GetPosition(Index)
            Mesh.SetPosition(vecPos.x, vecPos.y, vecPos.z)
            SetMesh(Index)
            Mesh.Enable(True)
        End If
    End Sub
    Public ReadOnly Property Tex() As Long
        Get
            Tex = lngTex
        End Get
    End Property
    Public ReadOnly Property Clockwise() As Boolean
        Get
            Clockwise = booClockwise
        End Get
    End Property
    ''' <summary>
    ''' Sends one rotation of lngSide in direction booClockwise. Click does not look at Index, so
    ''' the values come from the last frame that showed the icon.
    ''' </summary>
    Public Sub Click()
        TV.Command.Add(TV3DApplication.Constants.eCommandList.cRotateCube, booClockwise, "", lngSide, 1, -1, -1, -1, -1)
    End Sub
End Class
