' Orbits the engine camera around the origin: yaw and pitch kept in CamRot are applied to an
' invisible dummy mesh, and each Update chases that dummy from a point TV.CamDistance behind it,
' then moves the light after the camera. clsGameInput changes the angles through RotX and RotY;
' RotY wraps the yaw into one turn while RotX clamps the pitch. Update does nothing for the first
' 3000 ticks after Initialize, so the start position set there holds until then.
Imports MTV3D65.CONST_TV_SCREENMODE
Imports MTV3D65.CONST_TV_SPACEMODE
Imports MTV3D65.CONST_TV_FOGTYPE
Imports MTV3D65.CONST_TV_FOGMODE

'--------------------------------------------------------------------------------
Public Class clsGameCamera
    '--------------------------------------------------------------------------------
    'Private Declarations
    '--------------------------------------------------------------------------------
    Private TV As clsTVCommonObjects
    Private Game As clsGameLoop

    '--------------------------------------------------------------------------------
    ' Entity information
    '--------------------------------------------------------------------------------
    Private Camera As MTV3D65.TVCamera
    Private CamDummy As MTV3D65.TVMesh
    ''' <summary>
    ''' x is pitch and y is yaw, in radians; z stays 0 unless the Rotation setter changes it.
    ''' </summary>
    Private CamRot As MTV3D65.TV_3DVECTOR

    '--------------------------------------------------------------------------------
    ' Management variables
    '--------------------------------------------------------------------------------
    Private lngTickCount As Long

    '--------------------------------------------------------------------------------
    Public Sub Initialize(ByVal TVCommonObjects As clsTVCommonObjects, _
                            ByVal GameLoop As clsGameLoop)
        '--------------------------------------------------------------------------------
        ' Save variables passed
        TV = TVCommonObjects
        Game = GameLoop

        Camera = TV.Scene.GetCamera()
        CamDummy = TV.Scene.CreateMeshBuilder()

        ' Set camera initial settings
        CamRot.x = 0.1419
        CamRot.y = 0.4581
        ' The distance lives on the shared TV object so clsGameInput can zoom by changing it.
        TV.CamDistance = 5.57

        Camera.SetPosition(0, 0, -1.923896)

        lngTickCount = TV.Engine.TickCount + 3000
    End Sub

    '--------------------------------------------------------------------------------
    Public Sub Destroy()
        '--------------------------------------------------------------------------------
        ' Remove object variables from memory
        CamDummy.Destroy()
        CamDummy = Nothing
        Camera = Nothing

        ' Remove references
        TV = Nothing

    End Sub

    '--------------------------------------------------------------------------------
    Public Sub Update()
        '--------------------------------------------------------------------------------
        If lngTickCount > TV.Engine.TickCount Then Exit Sub

        ' The dummy is turned first so the chase below uses this frame's angles; the offset (0, 0,
        ' -distance) puts the camera behind the dummy, looking at its centre.
        CamDummy.SetRotation(CamRot.x, CamRot.y, CamRot.z)

        With Camera
            'Attach camera
            .ChaseCamera(CamDummy, _
                         TV3DApplication.Constants.Vector3D(0, 0, -TV.CamDistance), _
                         TV3DApplication.Constants.Vector3D(0, 0, 0), _
                         7, True, 100000, 0.01, True, True)
        End With

        'Update the light relative to the camera
        TV.SetLightToCamera()
    End Sub

    '--------------------------------------------------------------------------------
    Public ReadOnly Property Mesh() As MTV3D65.TVMesh
        '--------------------------------------------------------------------------------
        Get
            Return CamDummy
        End Get

    End Property

    '--------------------------------------------------------------------------------
    Public Sub RotY(ByVal Value As Single)
        '--------------------------------------------------------------------------------
        CamRot.y = CamRot.y + Value
        ' Wraps once per call: a yaw of 6.30 becomes about 0.017. A single step larger than a full
        ' turn can leave the yaw outside 0 to Pi2.
        If CamRot.y > TV3DApplication.Constants.Pi2 Then CamRot.y = CamRot.y - TV3DApplication.Constants.Pi2
        If CamRot.y < 0 Then CamRot.y = CamRot.y + TV3DApplication.Constants.Pi2
    End Sub

    '--------------------------------------------------------------------------------
    Public Sub RotX(ByVal Value As Single)
        '--------------------------------------------------------------------------------
        CamRot.x = CamRot.x + Value
        ' Pitch is clamped to plus or minus Pi2 * 3 / 16, about 1.178 radians, so the camera
        ' cannot pass over the top or bottom.
        If CamRot.x > TV3DApplication.Constants.Pi2 * 3 / 16 Then CamRot.x = TV3DApplication.Constants.Pi2 * 3 / 16
        If CamRot.x < -(TV3DApplication.Constants.Pi2 * 3 / 16) Then CamRot.x = -(TV3DApplication.Constants.Pi2 * 3 / 16)
    End Sub

    '--------------------------------------------------------------------------------
    Public Property Rotation() As MTV3D65.TV_3DVECTOR
        '--------------------------------------------------------------------------------
        Get
            Return CamRot
        End Get
        Set(ByVal Value As MTV3D65.TV_3DVECTOR)
            ' Assigning through the setter skips the wrap and clamp of RotX and RotY.
            CamRot = Value
        End Set
    End Property

End Class
