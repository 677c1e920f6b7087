'--------------------------------------------------------------------------------
Public Class clsGameLoop
    '--------------------------------------------------------------------------------
    'Private Declarations
    '--------------------------------------------------------------------------------
    Private TV As clsTVCommonObjects
    Private Render As clsGameRender
    Private Input As clsGameInput

    ''' <summary>
    ''' Child objects created in Initialize and exposed read-only through Objects, Camera and Icon.
    ''' </summary>
    Private MyObjects As clsGameObjects
    Private MyCamera As clsGameCamera
    Private MyIcon As clsGameIcon


    '--------------------------------------------------------------------------------
    Public Sub Initialize(ByVal TVCommonObjects As clsTVCommonObjects)
        '--------------------------------------------------------------------------------
        ' Save variables passed
        TV = TVCommonObjects

        ' Initialze child-classes
        Render = New clsGameRender
        ' Each child gets the shared objects and this loop; children are built in this order and
        ' Destroy releases them in reverse.
        Render.Initialize(TV, Me)

        Input = New clsGameInput
        Input.Initialize(TV, Me)

        ' Initialize game objects
        MyObjects = New clsGameObjects
        MyObjects.Initialize(TV, Me)

        ' Initialize camera
        MyCamera = New clsGameCamera
        MyCamera.Initialize(TV, Me)

        ' Initialize game icons
        MyIcon = New clsGameIcon
        MyIcon.Initialize(TV, Me)

        TV.Toggle.Toggle(clsToggles.MyToggleEnum.tAntialiasing)
        ' Queues a load of "Default", the file clsCube.Destroy writes, so the first Objects.Update
        ' restores the cube as it was at the last exit; LoadState leaves the cube unchanged if
        ' that file is missing.
        TV.Command.Add(TV3DApplication.Constants.eCommandList.cLoadGame, , "Default")
        TV.Camera.SetViewFrustum(60, 55, 0.1)
    End Sub

    '--------------------------------------------------------------------------------
    Public Sub Destroy()
        '--------------------------------------------------------------------------------
        ' Destroy each object in memory

        ' Destroy icons
        MyIcon.Destroy()
        ' Released in reverse order of creation, icons first and the renderer last.
        MyIcon = Nothing

        ' Destroy camera
        MyCamera.Destroy()
        MyCamera = Nothing

        ' Destroy game objects
        MyObjects.Destroy()
        MyObjects = Nothing

        ' Destroy input-handler
        Input.Destroy()
        Input = Nothing

        ' Remove from memory
        Render.Destroy()
        Render = Nothing

        ' Remove references
        TV = Nothing

    End Sub

    ''--------------------------------------------------------------------------------
    Public Sub Run()
        '--------------------------------------------------------------------------------
        TV.State = TV3DApplication.Constants.eGameState.sGame

        ' Runs until something else sets the state, such as Escape in clsGameInput or the form's
        ' closing handler.
        Do While TV.State = TV3DApplication.Constants.eGameState.sGame

            ' Keep timers synchronized
            System.Windows.Forms.Application.DoEvents()

            ' Update timers
            TV.Update()

            ' Per frame, input runs first so commands it queues are carried out by Objects.Update
            ' in the same frame, and rendering comes last so it shows the updated camera and cube.
            If TV.HasFocus Then
                ' Check Inputs
                Input.CheckInput()

                ' Adjust physics
                TV.UpdatePhysics()

                'Update game workings
                MyObjects.Update()

                'Update the camera
                MyCamera.Update()

                'Update the icons
                MyIcon.Update()

                ' Draw the scene at the current position
                Render.Render()
            Else
                ' If game window not in focus, allow time for other processes
                System.Threading.Thread.Sleep(100)
            End If

        Loop

    End Sub

    '--------------------------------------------------------------------------------
    Public ReadOnly Property Objects() As clsGameObjects
        '--------------------------------------------------------------------------------
        Get
            Return MyObjects
        End Get

    End Property
    Public ReadOnly Property Camera() As clsGameCamera
        Get
            Return MyCamera
        End Get
    End Property
    Public ReadOnly Property Icon() As clsGameIcon
        Get
            Return MyIcon
        End Get
    End Property
End Class
