' Owns the engine objects the application runs on: the engine itself, scene, input, textures,
' materials, lights, physics, 2D screen and math library. It also owns the render form, the
' toggles and the command list, and hands them out through read-only properties so other classes
' share one instance. Initialize must run first. It creates the form, starts the engine windowed
' or fullscreen, then builds the factories, five light materials, a default directional light,
' physics with downward gravity, the toggles and the command list. Update is meant to be called
' every frame to sample focus and elapsed time, which UpdatePhysics then consumes. Destroy
' releases the pieces with the engine released just before the form.
Imports System.Windows.Forms
Imports MTV3D65
Imports TV3DApplication.TV3DApplication

Public Class clsTVCommonObjects
    '*** Game Elements ***
    Private MyState As TV3DApplication.Constants.eGameState

    '***Global Objects ***
    Private frmRender As frmMain

    Private MyEngine As MTV3D65.TVEngine
    Private MyScene As MTV3D65.TVScene
    Private MyInputEngine As MTV3D65.TVInputEngine
    Private MyTextures As MTV3D65.TVTextureFactory
    Private MyMaterials As MTV3D65.TVMaterialFactory

    ''' <summary>
    ''' Five slots indexed by eLightMaterial, filled with material ids by CreateMaterials and read
    ''' through LightMat.
    ''' </summary>
    Private lngLMats(4) As TV3DApplication.Constants.eLightMaterial
    Private MyLights As MTV3D65.TVLightEngine
    Private MyPhysics As MTV3D65.TVPhysics
    ''' <summary>
    ''' Three slots indexed by ePhysicsMaterial, read through PhysicsMat.
    ''' </summary>
    Private lngPMats(2) As TV3DApplication.Constants.ePhysicsMaterial
    Private sngPhysicsSpeed As Single

    Private MyToggle As clsToggles
    Private MyMath As MTV3D65.TVMathLibrary
    Private MyScene2D As MTV3D65.TVScreen2DImmediate
    Private MyDeviceInfo As New MTV3D65.TVDeviceInfo
    Private MyModeFormat As MTV3D65.TV_MODEFORMAT
    Private booHasFocus As Boolean
    ''' <summary>
    ''' Remembers the focus state from the previous Update, so that regaining focus is handled once
    ''' rather than every frame.
    ''' </summary>
    Private booOldFocus As Boolean
    Private lngFormHandle As Long
    Private sngCamDist As Single
    Private sngTimeElapsed As Single
    Private MyWaterLevel As MTV3D65.TV_PLANE

    Private strAppPath As String = Application.StartupPath & "\Source\"

    Private MyCommands As clsCommandList

    '-Collision Variables
    Private myColRes As MTV3D65.TVCollisionResult

    '-Mouse Variables
    Private lngMouseX As Long
    Private lngMouseY As Long

    '-Light Variables
    Private lngDefaultLight As Long
    Private vecLight As MTV3D65.TV_3DVECTOR

#Region "System"
    Public ReadOnly Property AppPath() As String
        Get
            AppPath = strAppPath
        End Get
    End Property

    Public ReadOnly Property Resolution() As MTV3D65.TV_MODEFORMAT
        Get
            ' Reads display mode 0 on every access; fullscreen initialization uses the format of
            ' that same mode.
            Return MyDeviceInfo.GetDisplayMode(0)
        End Get
    End Property

    '-This subroutine creates the game engine object and 3d window
    Public Sub Initialize(Optional ByVal Width As Long = -1, Optional ByVal Height As Long = -1)
        frmRender = New frmMain

        MyEngine = New MTV3D65.TVEngine
        MyScene = New MTV3D65.TVScene

        MyEngine.SetDebugFile(strAppPath & "\Debug.log")
        MyEngine.SetLicenseFile(Application.StartupPath & "\Source\RubiksCube.lic")
        ' The default Width of -1 selects windowed rendering into the form's handle. Any other
        ' width goes fullscreen at Width by Height, so Height only matters in that case.
        If Width = -1 Then
            MyEngine.Init3DWindowed(frmRender.Handle)
        Else
            MyEngine.Init3DFullscreen(Width, Height, MyDeviceInfo.GetDisplayMode(0).Format, _
                                                                True, False, _
                                                                MTV3D65.CONST_TV_DEPTHBUFFERFORMAT.TV_DEPTHBUFFER_BESTBUFFER, 1, _
                                                                frmRender.Handle.ToInt32)
        End If

        ' The form is initialized only after the engine has been attached to its handle.
        frmRender.Initialize(Me)

        lngFormHandle = frmRender.Handle

        MyInputEngine = New MTV3D65.TVInputEngine
        ' Input is initialized here and again in Update each time the window regains focus.
        MyInputEngine.Initialize()

        MyTextures = New MTV3D65.TVTextureFactory
        MyMaterials = New MTV3D65.TVMaterialFactory
        ' Must follow the creation of MyMaterials. It fills lngLMats, which clsEntity.Load reads
        ' through LightMat.
        CreateMaterials()

        MyLights = New MTV3D65.TVLightEngine
        With MyLights
            ' vecLight is kept in a field because SetLightToCamera reuses it to re-aim this light.
            vecLight = Constants.Vector3D(0.1, -0.75, 1)
            lngDefaultLight = .CreateDirectionalLight(vecLight, 1, 1, 1)
            .SetSpecularLighting(True)
            .SetLightProperties(lngDefaultLight, True, True, True)
        End With

        MyScene.GetCamera.SetViewFrustum(60, 1000, 0.01)
        MyScene.SetBackgroundColor(0.1, 0.1, 0.1)

        MyPhysics = New MTV3D65.TVPhysics
        With MyPhysics
            .Initialize()
            ' -9.80665 is standard gravity in metres per second squared, applied along negative y.
            .SetGlobalGravity(Constants.Vector3D(0, -9.80665, 0))
        End With

        MyToggle = New clsToggles
        ' clsToggles calls back into TV.Command, which is only created a few lines below. No
        ' toggle should change until Initialize has finished.
        MyToggle.Initialize(Me)

        MyEngine.EnableSmoothTime(True)

        MyCommands = New clsCommandList
        MyCommands.Initialize(1000)

        MyMath = New MTV3D65.TVMathLibrary
        ' TV_PLANE is filled field by field. Normal.z keeps its default of zero, giving a
        ' horizontal plane with normal (0, 1, 0) and Dist -1.
        MyWaterLevel.Dist = -1
        MyWaterLevel.Normal.y = 1
        MyWaterLevel.Normal.x = 0

        'Default Engine Properties
        MyEngine.DisplayFPS(False)

        MyScene2D = New MTV3D65.TVScreen2DImmediate
    End Sub

    '-This subroutine destroys the engine gracefully
    Public Sub Destroy()
        ' Helpers and the command list go first. Lights, materials, textures and scene contents
        ' are emptied before their owners are dropped.
        MyScene2D = Nothing
        myColRes = Nothing
        MyMath = Nothing
        MyCommands.Destroy()
        MyCommands = Nothing
        MyToggle = Nothing

        MyLights.DeleteAllLights()
        MyLights = Nothing

        MyMaterials.DeleteAllMaterials()
        MyMaterials = Nothing

        MyTextures.DeleteAllTextures()
        MyTextures = Nothing

        MyInputEngine = Nothing

        With MyScene
            .DestroyAllActors()
            .DestroyAllLandscapes()
            .DestroyAllMeshes()
            .DestroyAllMinimeshes()
            .DestroyAllParticleSystems()
        End With
        MyScene = Nothing

        ' The engine is released before the form whose handle it renders into is destroyed.
        MyEngine.ReleaseAll()
        MyEngine = Nothing

        frmRender.Destroy()
        frmRender = Nothing
    End Sub

    Public Property ColResult() As MTV3D65.TVCollisionResult
        Get
            Return myColRes
        End Get
        Set(ByVal Value As MTV3D65.TVCollisionResult)
            myColRes = Value
        End Set
    End Property

    Public ReadOnly Property Math() As MTV3D65.TVMathLibrary
        Get
            Math = MyMath
        End Get
    End Property

    Public ReadOnly Property Toggle() As clsToggles
        Get
            Toggle = MyToggle
        End Get
    End Property

    Public ReadOnly Property Textures() As MTV3D65.TVTextureFactory
        Get
            Return MyTextures
        End Get
    End Property

    Public ReadOnly Property Scene() As MTV3D65.TVScene
        Get
            Return MyScene
        End Get
    End Property

    Public ReadOnly Property Engine() As MTV3D65.TVEngine
        Get
            Return MyEngine
        End Get
    End Property

    Public ReadOnly Property GetKey() As MTV3D65.TVInputEngine
        Get
            Return MyInputEngine
        End Get
    End Property

    Public Property State() As TV3DApplication.Constants.eGameState
        Get
            Return MyState
        End Get
        Set(ByVal Value As TV3DApplication.Constants.eGameState)
            MyState = Value
        End Set
    End Property

    Public ReadOnly Property HasFocus() As Boolean
        Get
            Return booHasFocus
        End Get
    End Property

    Public ReadOnly Property Camera() As MTV3D65.TVCamera
        Get
            Return MyScene.GetCamera
        End Get
    End Property

    Public Property CamDistance() As Single
        Get
            Return sngCamDist
        End Get
        Set(ByVal Value As Single)
            sngCamDist = Value
        End Set
    End Property

    Public Property WaterLevel() As MTV3D65.TV_PLANE
        Get
            Return MyWaterLevel
        End Get
        Set(ByVal Value As MTV3D65.TV_PLANE)
            MyWaterLevel = Value
        End Set
    End Property

    Public ReadOnly Property Command() As clsCommandList
        Get
            Return MyCommands
        End Get
    End Property
#End Region

#Region "Light/Material/Physics"
    Public Function LightMat(ByVal value As Constants.eLightMaterial) As Long
        ' The enum value indexes the array directly, so only values 0 to 4 are valid.
        LightMat = lngLMats(value)
    End Function

    Public ReadOnly Property Physics() As MTV3D65.TVPhysics
        Get
            Return MyPhysics
        End Get
    End Property

    ''' <summary>
    ''' Steps the physics by this frame's elapsed time while the tPhysics_Update toggle is on.
    ''' </summary>
    Public Sub UpdatePhysics()
        ' Uses the time sampled by the latest Update; on the frame focus returns that time is
        ' zero, so no simulation step is taken.
        If MyToggle(clsToggles.MyToggleEnum.tPhysics_Update) Then MyPhysics.Simulate(sngTimeElapsed)
    End Sub

    Public Function PhysicsMat(ByVal Value As Constants.ePhysicsMaterial) As Long
        PhysicsMat = lngPMats(Value)
    End Function

    ''' <summary>
    ''' Creates five materials and stores each id under its eLightMaterial slot; the last colour
    ''' argument of each call is alpha.
    ''' </summary>
    Private Sub CreateMaterials()
        With MyMaterials
            Dim lngNew As Long

            lngNew = .CreateMaterial()
            .SetAmbient(lngNew, 0, 0, 0, 1)
            .SetDiffuse(lngNew, 0.8, 0.8, 0.8, 1)
            .SetEmissive(lngNew, 0, 0, 0, 1)
            .SetSpecular(lngNew, 0.1, 0.1, 0.1, 1)
            .SetPower(lngNew, 32)
            lngLMats(Constants.eLightMaterial.lStandard) = lngNew

            ' Power 1024 gives lShiny a much tighter highlight, and specular 0.5 makes that
            ' highlight brighter.
            lngNew = .CreateMaterial()
            .SetAmbient(lngNew, 0, 0, 0, 1)
            .SetDiffuse(lngNew, 0.8, 0.8, 0.8, 1)
            .SetEmissive(lngNew, 0, 0, 0, 1)
            .SetSpecular(lngNew, 0.5, 0.5, 0.5, 1)
            ' Power 1024, against 32 for lStandard, gives a much tighter specular spot.
            .SetPower(lngNew, 1024)
            lngLMats(Constants.eLightMaterial.lShiny) = lngNew

            ' Only emissive is set, at full white, so lEmissive looks the same under any light.
            ' clsEntity uses it for its meshes.
            lngNew = .CreateMaterial()
            .SetAmbient(lngNew, 0, 0, 0, 1)
            .SetDiffuse(lngNew, 0, 0, 0, 1)
            .SetEmissive(lngNew, 1, 1, 1, 1)
            .SetSpecular(lngNew, 0, 0, 0, 1)
            .SetPower(lngNew, 0)
            lngLMats(Constants.eLightMaterial.lEmissive) = lngNew

            ' Every colour, alpha included, is zero for lInvisible.
            lngNew = .CreateMaterial()
            .SetAmbient(lngNew, 0, 0, 0, 0)
            .SetDiffuse(lngNew, 0, 0, 0, 0)
            .SetEmissive(lngNew, 0, 0, 0, 0)
            .SetSpecular(lngNew, 0, 0, 0, 0)
            .SetPower(lngNew, 0)
            lngLMats(Constants.eLightMaterial.lInvisible) = lngNew

            ' Full white emissive at alpha 0.25 makes lTransparent a faint, light-independent
            ' glaze.
            lngNew = .CreateMaterial()
            .SetAmbient(lngNew, 0, 0, 0, 0.25)
            .SetDiffuse(lngNew, 0, 0, 0, 0.25)
            .SetEmissive(lngNew, 1, 1, 1, 0.25)
            .SetSpecular(lngNew, 0, 0, 0, 0.25)
            .SetPower(lngNew, 0)
            lngLMats(Constants.eLightMaterial.lTransparent) = lngNew
        End With
    End Sub
#End Region

#Region "Graphics"
    Public Sub SetScreenMode(ByVal Fullscreen As Boolean)
        frmRender.SetFormStyle(Fullscreen)
    End Sub

    Public ReadOnly Property Scene2D() As MTV3D65.TVScreen2DImmediate
        Get
            Return MyScene2D
        End Get
    End Property
#End Region

#Region "LIGHTS"
    ''' <summary>
    ''' Aims the default light relative to the camera's orientation. The camera is moved to the
    ''' origin and stepped by vecLight's components in z, y, x order. The resulting position is used
    ''' as the light direction, and then the camera's original position is restored.
    ''' </summary>
    Public Sub SetLightToCamera()
        With MyScene.GetCamera
            Dim vecPos As MTV3D65.TV_3DVECTOR = .GetPosition
            .SetPosition(0, 0, 0)
            .MoveRelative(vecLight.z, vecLight.y, vecLight.x)
            Dim vecTemp As MTV3D65.TV_3DVECTOR
            vecTemp = .GetPosition
            MyLights.SetLightDirection(lngDefaultLight, vecTemp.x, vecTemp.y, vecTemp.z)
            .SetPosition(vecPos.x, vecPos.y, vecPos.z)
        End With
    End Sub

    Public ReadOnly Property Light() As Long
        Get
            Return lngDefaultLight
        End Get
    End Property


#End Region

#Region "Frames & Timing"
    Public Sub Update()
        booHasFocus = frmRender.Focused

        ' The frame time is sampled on every call, even while unfocused, so it never accumulates a
        ' backlog.
        sngTimeElapsed = MyEngine.AccurateTimeElapsed

        ' Losing focus clears booOldFocus, so the next time focus returns the block below runs
        ' again.
        If Not booHasFocus Then
            If booOldFocus Then booOldFocus = False
        End If

        ' On the first focused frame after a loss, input is reinitialized, a frame is presented,
        ' and elapsed time is zeroed so the time spent away is not simulated.
        If booHasFocus And Not booOldFocus Then
            MyInputEngine.Initialize()

            booOldFocus = True
            MyEngine.RenderToScreen()
            sngTimeElapsed = 0
        End If
    End Sub

    Public ReadOnly Property TimeElapsed() As Single
        Get
            Return sngTimeElapsed
        End Get
    End Property
#End Region

#Region "Mouse"
    Public Property MouseX() As Long
        Get
            Return lngMouseX
        End Get
        Set(ByVal Value As Long)
            lngMouseX = Value
        End Set
    End Property

    Public Property MouseY() As Long
        Get
            Return lngMouseY
        End Get
        Set(ByVal Value As Long)
            lngMouseY = Value
        End Set
    End Property
#End Region

End Class
