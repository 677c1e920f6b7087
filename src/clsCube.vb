''' <summary>
''' Builds the 26 pieces that make up the cube, loads the face textures from a named folder under
''' Cubes, and turns a layer by picking pieces whose position on one axis is -1 or 1. Rotate refuses
''' while any piece is still moving, and Update recomputes that flag each frame from the pieces.
''' Shuffle turns nothing itself but queues rotate commands on TV.Command for clsGameObjects to run
''' one at a time. SaveState and LoadState write and read one line per piece in the Saves folder,
''' and Destroy saves to "Default".
''' </summary>
Public Class clsCube
    '--------------------------------------------------------------------------------
    'Private Variables
    '--------------------------------------------------------------------------------
    Private TV As clsTVCommonObjects
    Private Game As clsGameLoop
    ''' <summary>
    ''' Every loop in this class uses 25 as its upper bound, so a different piece count means
    ''' changing each loop.
    ''' </summary>
    Private Piece(0 To 25) As clsPiece
    ''' <summary>
    ''' Only slots 0 to 6 are loaded, in the order front, back, left, right, top, bottom, edge;
    ''' SideTex looks them up by the numeric value of an eCubeSide, so that enum must match this
    ''' order.
    ''' </summary>
    Private lngTex(0 To 20) As Long
    ''' <summary>
    ''' Set by Update from the pieces' own Update results and read by Rotate and the Rotating
    ''' property.
    ''' </summary>
    Private booRotating As Boolean
    Private sngSpeed As Single
    Private rotCube As MTV3D65.TV_3DVECTOR
    Private CubeDummy As MTV3D65.TVMesh

    '--------------------------------------------------------------------------------
    Public Sub Initialize(ByVal TVCommonObjects As clsTVCommonObjects, ByVal GameLoop As clsGameLoop, ByVal CubeName As String)
        '--------------------------------------------------------------------------------
        Dim lngX As Long

        'Save variables passed
        TV = TVCommonObjects
        Game = GameLoop

        'Create the textures
        lngTex(2) = TV.Textures.LoadTexture(TV.AppPath & "\Cubes\" & CubeName & "\Left.png")
        lngTex(3) = TV.Textures.LoadTexture(TV.AppPath & "\Cubes\" & CubeName & "\Right.png")
        lngTex(4) = TV.Textures.LoadTexture(TV.AppPath & "\Cubes\" & CubeName & "\Top.png")
        lngTex(5) = TV.Textures.LoadTexture(TV.AppPath & "\Cubes\" & CubeName & "\Bottom.png")
        lngTex(0) = TV.Textures.LoadTexture(TV.AppPath & "\Cubes\" & CubeName & "\Front.png")
        lngTex(1) = TV.Textures.LoadTexture(TV.AppPath & "\Cubes\" & CubeName & "\Back.png")
        lngTex(6) = TV.Textures.LoadTexture(TV.AppPath & "\Cubes\" & CubeName & "\Edge.png")

        'Create Pieces
        For lngX = 0 To (UBound(Piece))
            Piece(lngX) = New clsPiece()
            ' Each piece receives its own index, which also matches its line in the save file.
            Piece(lngX).Initialize(Game, TV, lngX)
        Next lngX

        CubeDummy = TV.Scene.CreateMeshBuilder()
    End Sub
    Public Sub Destroy()
        Dim lngX As Long

        'Save the state upon request destroy
        SaveState("Default")
        ' Saving comes first because it reads every piece's state, which is gone once the pieces
        ' are destroyed; the "Default" file written here is what clsGameLoop queues for loading at
        ' start.
        CubeDummy.Destroy()
        CubeDummy = Nothing

        For lngX = 0 To UBound(lngTex)
            TV.Textures.DeleteTexture(lngTex(lngX))
        Next lngX

        For lngX = 0 To UBound(Piece)
            Piece(lngX).Destroy()
        Next lngX

        ' Remove references
        Game = Nothing
        TV = Nothing
    End Sub
    ''' <summary>
    ''' No return type is declared, so the texture number comes back as Object; as the Default
    ''' property, cube(side) reads it directly.
    ''' </summary>
    Default Public ReadOnly Property SideTex(ByVal Index As eCubeSide) 'Returns the texture of the requested index
        Get
            Return lngTex(Index)
        End Get
    End Property

    '--------------------------------------------------------------------------------
    Public Sub Update()            'Returns all the pieces to their proper places
        '--------------------------------------------------------------------------------
        Dim icount As Long, booRot As Boolean

        For icount = 0 To 25
            ' Every piece's Update is called, even after one has reported that it is still moving.
            If Piece(icount).Update Then
                booRot = True
            End If
        Next

        ' True while any piece is still turning, which makes Rotate ignore new turns.
        booRotating = booRot
    End Sub

    ''' <summary>
    ''' Side selects a layer by coordinate: Left x = -1, Right x = 1, Top y = 1, Bottom y = -1,
    ''' Front z = -1, Back z = 1. Clockwise maps to +1 and counter-clockwise to -1.
    ''' </summary>
    Public Function Rotate(ByVal Side As eCubeSide, ByVal Clockwise As Boolean, ByVal Speed As Single) As Boolean
        Dim lngCount As Long, I As Long, v As MTV3D65.TV_3DVECTOR

        If booRotating = True Then 'Disregard this command
            Return False
        End If

        'we only need to figure out if we need to turn the pieces to the pos or neg
        If Clockwise Then
            I = 1
        Else
            I = -1
        End If

        ' Layers are picked by exact comparison with -1 or 1, so piece positions must hold these
        ' whole values. Turning Left clockwise calls RotateX(1, Speed) on each piece with x = -1;
        ' a side outside these six cases turns nothing yet still returns True.
        Select Case Side
            Case eCubeSide.cLeft
                'turn all x-pieces to the left

                For lngCount = 0 To 25
                    v = Piece(lngCount).Pos
                    If v.x = -1 Then Piece(lngCount).RotateX(I, Speed)
                Next lngCount
            Case eCubeSide.cRight
                'turn all x-pieces to the right
                For lngCount = 0 To 25
                    v = Piece(lngCount).Pos
                    If v.x = 1 Then Piece(lngCount).RotateX(I, Speed)
                Next lngCount
            Case eCubeSide.cTop
                'turn all y-pieces to the up
                For lngCount = 0 To 25
                    v = Piece(lngCount).Pos
                    If v.y = 1 Then Piece(lngCount).RotateY(I, Speed)
                Next lngCount
            Case eCubeSide.cBottom
                'turn all y-pieces to the down
                For lngCount = 0 To 25
                    v = Piece(lngCount).Pos
                    If v.y = -1 Then Piece(lngCount).RotateY(I, Speed)
                Next lngCount
            Case eCubeSide.cBack
                'turn all z-pieces to the back
                For lngCount = 0 To 25
                    v = Piece(lngCount).Pos
                    If v.z = 1 Then Piece(lngCount).RotateZ(I, Speed)
                Next lngCount
            Case eCubeSide.cFront
                'turn all z-pieces to the front
                For lngCount = 0 To 25
                    v = Piece(lngCount).Pos
                    If v.z = -1 Then Piece(lngCount).RotateZ(I, Speed)
                Next lngCount
        End Select

        'that's all
        Return True
    End Function
    Public ReadOnly Property Rotating() As Boolean
        Get
            Return booRotating
        End Get
    End Property
    Public Sub Shuffle(ByVal Rotations As Long) 'This one will queue the rotations for the specified number of times.
        Dim lngX As Long, lngCurrent As Long, lngLast As Long, bolDirection As Boolean, rndNumber As Long

        For lngX = 1 To Rotations
            ' Rerolls until the face differs from the previous one, so no face is turned twice in
            ' a row. Both variables start at 0, so the first turn is never face 0.
            Do While lngCurrent = lngLast
                lngCurrent = Int(Rnd() * 6)
            Loop

            'for direction...
            rndNumber = Int(Rnd() * 2)
            If rndNumber = 0 Then
                bolDirection = False
            Else
                bolDirection = True
            End If
            lngLast = lngCurrent

            'queue up the request
            TV.Command.Add(TV3DApplication.Constants.eCommandList.cRotateCube, bolDirection, , lngCurrent, 6)
        Next
    End Sub

    '--------------------------------------------------------------------------------
    Public ReadOnly Property Mesh() As MTV3D65.TVMesh
        '--------------------------------------------------------------------------------
        Get
            Return CubeDummy
        End Get
    End Property

    '--------------------------------------------------------------------------------
    Public Sub SaveState(ByVal FileName As String)            ' Save how the cube looks
        '--------------------------------------------------------------------------------
        Dim lngFile As Long, lngX As Long

        FileName = TV.AppPath & "\Saves\" & FileName & ".RUB"
        lngFile = FreeFile()

        ' Output mode replaces any existing file of that name.
        FileOpen(lngFile, FileName, OpenMode.Output)

        For lngX = 0 To 25
            ' One line per piece in index order; LoadState reads lines back in the same order.
            PrintLine(lngFile, Piece(lngX).GetSaveState())
        Next

        FileClose(lngFile)
    End Sub

    '--------------------------------------------------------------------------------
    Public Sub LoadState(ByVal FileName As String)
        '--------------------------------------------------------------------------------
        Dim lngFile As Long, lngX As Long

        FileName = TV.AppPath & "\Saves\" & FileName & ".RUB"
        ' A missing file leaves the cube as it is, which is what happens on the first start before
        ' any "Default" save exists.
        If Dir(FileName) = "" Then Exit Sub

        lngFile = FreeFile()
        FileOpen(lngFile, FileName, OpenMode.Input)

        For lngX = 0 To 25
            ' The file must hold at least 26 lines, or LineInput fails past its end.
            Piece(lngX).SetSaveState(LineInput(lngFile))
        Next

        FileClose(lngFile)
    End Sub
    ''' <summary>
    ''' Searches all pieces and returns -1 when no piece owns the mesh; with no declared type the
    ''' result is an Object.
    ''' </summary>
    Public ReadOnly Property MeshIndex(ByVal Index As Long)
        Get
            Dim I As Long
            'Returns index of piece with the requested mesh
            For I = 0 To 25
                If Piece(I).Mesh.GetIndex = Index Then Return I
            Next
            Return -1
        End Get
    End Property
    ''' <summary>
    ''' Pos is the piece's logical layer position used by Rotate, while GetPosition returns where
    ''' its mesh currently is.
    ''' </summary>
    Public ReadOnly Property Pos(ByVal Index As Long) As MTV3D65.TV_3DVECTOR
        Get
            Return Piece(Index).Pos
        End Get
    End Property
    Public ReadOnly Property GetPosition(ByVal Index As Long) As MTV3D65.TV_3DVECTOR
        Get
            Return Piece(Index).GetMeshPosition
        End Get
    End Property
    Public ReadOnly Property GetCurrentIndex(ByVal Index As Long) As Long
        Get
            Return Piece(Index).GetCurrentIndex
        End Get
    End Property
End Class
