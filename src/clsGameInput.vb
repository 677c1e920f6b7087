'--------------------------------------------------------------------------------
Public Class clsGameInput
    '--------------------------------------------------------------------------------
    'Private Declarations
    '--------------------------------------------------------------------------------
    Private TV As clsTVCommonObjects
    Private Game As clsGameLoop

    ''' <summary>
    ''' Buffer of 256 key events filled by GetKeyBuffer each call; only the first lngKeyStroke
    ''' entries are read.
    ''' </summary>
    Private KeyArray(255) As MTV3D65.TV_KEYDATA
    ''' <summary>
    ''' Left button state from the previous call, used to turn a held button into a single click.
    ''' </summary>
    Private MB1 As Boolean


    '--------------------------------------------------------------------------------
    Public Sub Initialize(ByVal TVCommonObjects As clsTVCommonObjects, _
                            ByVal GameLoop As clsGameLoop)
        '--------------------------------------------------------------------------------
        TV = TVCommonObjects
        Game = GameLoop

    End Sub

    '--------------------------------------------------------------------------------
    Public Sub Destroy()
        '--------------------------------------------------------------------------------
        ' Remove references
        Game = Nothing
        TV = Nothing
    End Sub

    '--------------------------------------------------------------------------------
    Public Sub CheckInput()
        '--------------------------------------------------------------------------------
        Dim bolLeft As Boolean
        Dim bolRight As Boolean
        Dim bolMiddle As Boolean
        Dim bolBack As Boolean
        Dim lngY As Long
        Dim lngX As Long
        Dim lngZ As Long
        Dim lngAbsX As Long
        Dim lngAbsY As Long
        Dim sngDistance As Single
        Dim bolControl As Boolean
        Dim lngKeyStroke As Long

        Dim lngN As Long, lngCount As Long

        ' lngX and lngY are movement values used below as deltas and lngZ is the wheel; the
        ' absolute position is fetched separately for picking.
        TV.GetKey.GetMouseState(lngX, lngY, bolLeft, bolRight, bolMiddle, bolBack, lngZ)
        TV.GetKey.GetAbsMouseState(lngAbsX, lngAbsY)

        ' Get column that mouse is above
        TV.ColResult = TV.Scene.MousePick(lngAbsX, lngAbsY)
        TV.MouseX = lngAbsX
        TV.MouseY = lngAbsY

        ' Camera mode applies while either Ctrl is held, the middle or back button is down, or the
        ' wheel moved; otherwise the left button goes to the icon click check.
        If TV.GetKey.IsKeyPressed(MTV3D65.CONST_TV_KEY.TV_KEY_LEFTCONTROL) Or _
           TV.GetKey.IsKeyPressed(MTV3D65.CONST_TV_KEY.TV_KEY_RIGHTCONTROL) Or _
           bolMiddle Or _
           bolBack Or _
           lngZ <> 0 Then
            If bolLeft Or bolMiddle Or bolBack Then
                ' Rotate Camera
                With Game.Camera
                    ' Movement is scaled by 0.01, so 50 units sideways yaws the camera by 0.5
                    ' radians.
                    .RotY(lngX * 0.01)
                    .RotX(lngY * 0.01)
                End With
            End If            'If bolLeft Or bolMiddle Or bolBack Then

            If bolRight Or lngZ <> 0 Then
                'Distance from look at

                If lngZ <> 0 Then lngY = lngZ * 0.1
                If lngY <> 0 Then
                    ' Each unit changes the distance by 1% of its current value: at 5.57 with 12
                    ' units it grows by about 0.67 to 6.24; negative values move closer.
                    sngDistance = TV.CamDistance * 0.01 * Math.Abs(lngY)
                    sngDistance = sngDistance * Math.Sign(lngY)
                    TV.CamDistance = TV.CamDistance + sngDistance

                    If TV.CamDistance > 50 Then TV.CamDistance = 50
                    ' Below 2 the distance is reset to 3, not 2.
                    If TV.CamDistance < 2 Then TV.CamDistance = 3
                End If        'If lngY <> 0 Then
            End If            'If bolRight Or lngZ <> 0 Then
            ' The button is followed here too, so letting go of Ctrl before it is no click.
            MB1 = bolLeft

        Else
            ' Update icon(s)
            CheckMouseClicks(bolLeft)
        End If

        ' Check for ctrl+?
        If TV.GetKey.IsKeyPressed(MTV3D65.CONST_TV_KEY.TV_KEY_RIGHTCONTROL) Or _
           TV.GetKey.IsKeyPressed(MTV3D65.CONST_TV_KEY.TV_KEY_LEFTCONTROL) Then
            bolControl = True
        End If

        lngN = -1

        ' Look for keyboard commands, i.e. Escape key
        TV.GetKey.GetKeyBuffer(KeyArray, lngKeyStroke)
        For lngCount = 1 To lngKeyStroke
            'On each KeyPress, we can read its KeyCode and check it out...
            If KeyArray(lngCount - 1).Pressed <> 0 Then
                Select Case KeyArray(lngCount - 1).Key
                    Case MTV3D65.CONST_TV_KEY.TV_KEY_ESCAPE    'Exit application
                        ' Ending the state makes clsGameLoop.Run leave its loop.
                        TV.State = TV3DApplication.Constants.eGameState.sEnded
                    Case MTV3D65.CONST_TV_KEY.TV_KEY_F2    'Toggle wireframe
                        TV.Toggle.Toggle(clsToggles.MyToggleEnum.tRender_Wireframe)
                    Case MTV3D65.CONST_TV_KEY.TV_KEY_F3    'Toggle fps
                        TV.Toggle.Toggle(clsToggles.MyToggleEnum.tShow_FPS)
                    Case MTV3D65.CONST_TV_KEY.TV_KEY_F4    'Toggle fullscreen
                        TV.Toggle.Toggle(clsToggles.MyToggleEnum.tFullscreen)
                    Case MTV3D65.CONST_TV_KEY.TV_KEY_SPACE    'Shuffle cube
                        ' Only queued here; clsGameObjects runs the shuffle on its next Update.
                        TV.Command.Add(TV3DApplication.Constants.eCommandList.cShuffleCube)
                    Case MTV3D65.CONST_TV_KEY.TV_KEY_F5    'QuickSave
                        TV.Command.Add(TV3DApplication.Constants.eCommandList.cSaveGame, , "QuickSave")
                    Case MTV3D65.CONST_TV_KEY.TV_KEY_F6 'Toggle anti-aliasing
                        TV.Toggle.Toggle(clsToggles.MyToggleEnum.tAntialiasing)
                    Case MTV3D65.CONST_TV_KEY.TV_KEY_F9    'QuickLoad
                        TV.Command.Add(TV3DApplication.Constants.eCommandList.cLoadGame, , "QuickSave")
                    Case MTV3D65.CONST_TV_KEY.TV_KEY_1, MTV3D65.CONST_TV_KEY.TV_KEY_2, _
                        MTV3D65.CONST_TV_KEY.TV_KEY_3, MTV3D65.CONST_TV_KEY.TV_KEY_4, _
                        MTV3D65.CONST_TV_KEY.TV_KEY_5, MTV3D65.CONST_TV_KEY.TV_KEY_6, _
                        MTV3D65.CONST_TV_KEY.TV_KEY_7, MTV3D65.CONST_TV_KEY.TV_KEY_8, _
                        MTV3D65.CONST_TV_KEY.TV_KEY_9, MTV3D65.CONST_TV_KEY.TV_KEY_0
                        'Save or Load Slot
                        If bolControl Then
                            ' Minus binds tighter than &, so the slot name is "Slot" followed by
                            ' the key code less one; with Ctrl held the slot is saved, otherwise
                            ' loaded.
                            TV.Command.Add(TV3DApplication.Constants.eCommandList.cSaveGame, , "Slot" & KeyArray(lngCount - 1).Key - 1)
                        Else
                            TV.Command.Add(TV3DApplication.Constants.eCommandList.cLoadGame, , "Slot" & KeyArray(lngCount - 1).Key - 1)
                        End If
                    Case Else
                        'Nothing
                End Select    'KeyArray(lngCount - 1)
            End If            'If KeyArray(lngCount - 1).Pressed <> 0 Then
        Next                'lngCount = 1 To lngKeyStroke

    End Sub

    Private Sub CheckMouseClicks(ByVal B1 As Boolean)
        Dim Clicked As Boolean = False

        ' A click fires only on the change from up to down, so holding the button gives one click.
        If Not MB1 And B1 Then Clicked = True
        MB1 = B1

        If Not Clicked Then Exit Sub
        Game.Icon.Click()            'Will now check for who was clicked
    End Sub

End Class
