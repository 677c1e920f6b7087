''' <summary>
''' Owns the single cube and carries out the commands queued on TV.Command. Update drains the queue
''' from the front, running and removing each command, and stops at a rotation, since only one turn
''' may begin per frame, or at any value it does not handle; it then calls Cube.Update to advance
''' the pieces. The cube uses the "Standard" texture folder and saves its state when destroyed.
''' </summary>
Public Class clsGameObjects
    Private TV As clsTVCommonObjects
    Private Game As clsGameLoop
    Private MyCube As clsCube

    '--------------------------------------------------------------------------------
    Public Sub Initialize(ByVal TVCommonObjects As clsTVCommonObjects, ByVal GameLoop As clsGameLoop)
        '--------------------------------------------------------------------------------
        ' Save variables passed
        TV = TVCommonObjects
        Game = GameLoop

        ' Create the objects
        CreateObjects()
    End Sub

    '--------------------------------------------------------------------------------
    Public Sub Destroy()
        '--------------------------------------------------------------------------------
        ' Destroy game objects
        DestroyObjects()

        ' Remove references
        Game = Nothing
        TV = Nothing
    End Sub

    '--------------------------------------------------------------------------------
    Public Sub Update()
        '-----------------------------------------------------------------
        Dim bolNothing As Boolean

        Do While Not bolNothing
            'Loop until every command has been processed
            Select Case TV.Command.Current.Command
                Case TV3DApplication.Constants.eCommandList.cToggleEntityVisibility
                    'Ignore the command
                    TV.Command.Remove()

                Case TV3DApplication.Constants.eCommandList.cRotateCube
                    If Not Cube.Rotating Then
                        ' X1 carries the side, Toggle the direction and Y1 the speed, as
                        ' clsCube.Shuffle stores them; X1 is converted from Single to the side
                        ' enum.
                        Cube.Rotate(TV.Command.Current.X1, _
                                    TV.Command.Current.Toggle, _
                                    TV.Command.Current.Y1)
                        TV.Command.Remove()
                    Else
                        'Leave this command in the stack until it can be carried out
                    End If
                    ' A waiting turn holds back every command behind it, saves and loads included,
                    ' until the cube stops.
                    bolNothing = True

                Case TV3DApplication.Constants.eCommandList.cShuffleCube
                    ' Seeding with the tick count gives a different shuffle each time.
                    Randomize(TV.Engine.TickCount)
                    ' The 25 turns are added while this command still holds the front slot, so the
                    ' queue needs room for all of them or the excess is lost.
                    Cube.Shuffle(25)
                    TV.Command.Remove()

                Case TV3DApplication.Constants.eCommandList.cSaveGame
                    ' Text is the file name, so "QuickSave" becomes Saves\QuickSave.RUB under the
                    ' application path.
                    Cube.SaveState(TV.Command.Current.Text)
                    TV.Command.Remove()

                Case TV3DApplication.Constants.eCommandList.cLoadGame
                    Cube.LoadState(TV.Command.Current.Text)
                    TV.Command.Remove()

                Case TV3DApplication.Constants.eCommandList.cFullScreen
                    TV.SetScreenMode(TV.Command.Current.Toggle)
                    TV.Command.Remove()

                Case TV3DApplication.Constants.eCommandList.cAntialiasing
                    ' Toggle switches antialiasing on or off, always with 4 samples.
                    TV.Engine.SetAntialiasing(TV.Command.Current.Toggle, MTV3D65.CONST_TV_MULTISAMPLE_TYPE.TV_MULTISAMPLE_4_SAMPLES)
                    TV.Command.Remove()
                Case Else
                    ' Such a command is not removed, so it stays at the front.
                    bolNothing = True
            End Select
        Loop

        ' Find and update objects
        Cube.Update()
    End Sub

    '--------------------------------------------------------------------------------
    Private Sub CreateObjects(Optional ByVal CubeName As String = "Standard")
        '--------------------------------------------------------------------------------
        ' Create the cube
        MyCube = New clsCube()
        MyCube.Initialize(TV, Game, CubeName)
    End Sub

    '--------------------------------------------------------------------------------
    Private Sub DestroyObjects()
        '--------------------------------------------------------------------------------
        ' Remove from memory
        MyCube.Destroy()
        MyCube = Nothing
    End Sub

    '--------------------------------------------------------------------------------
    Public ReadOnly Property Cube() As clsCube
        '--------------------------------------------------------------------------------
        Get
            Return MyCube
        End Get
    End Property
End Class
