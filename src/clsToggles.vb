' Keeps nine on/off switches indexed by MyToggleEnum and applies the side effects of each change,
' whether it comes through Toggle or through the default Value property. Wireframe mode and the
' FPS display act on the engine at once. Entity visibility, fullscreen and antialiasing are queued
' as commands on the shared command list for other code to carry out. Initialize must supply the
' common objects before any change, since every side effect goes through them.
Imports MTV3D65
Imports TV3DApplication.TV3DApplication

Public Class clsToggles
    '*** Enumeration Variable for User's ease ***
    Public Enum MyToggleEnum
        tRender_Wireframe
        tShow_Entities
        tShow_Shadows
        tPhysics_Update
        tPhysics_SlowingDown
        tShow_FPS
        tFullscreen
        tAntialiasing
        tRender_Icon
    End Enum

    '*** GLOBAL VARIABLES ***
    Private tToggles(8) As Boolean
    Private TV As clsTVCommonObjects
    Private booUpdatePhysics As Boolean
    Private booRenderWireframe

    '*** Initialisation / Destruction Subroutines ***
    Public Sub Initialize(ByVal TVCommonObjects As clsTVCommonObjects)
        TV = TVCommonObjects
    End Sub

    Public Sub Destroy()
        TV = Nothing
    End Sub

    '*** Toggling Subroutines ***
    Public Sub Toggle(ByVal eToggle As MyToggleEnum)
        ' Flips the stored state first, so UpdateToggle sees the new value.
        tToggles(eToggle) = Not tToggles(eToggle)
        UpdateToggle(eToggle)
    End Sub

    '*** RETURN the status of a toggle ***
    Default Public Property Value(ByVal eToggle As MyToggleEnum) As Boolean
        Get
            ' Reading has no side effect; clsTVCommonObjects.UpdatePhysics polls tPhysics_Update
            ' this way each frame.
            Return tToggles(eToggle)
        End Get
        Set(ByVal Value As Boolean)
            ' Assigning the value it already has still reruns UpdateToggle, which can queue the
            ' same command again.
            tToggles(eToggle) = Value
            UpdateToggle(eToggle)
        End Set
    End Property

    '============================================================
    '*** PRIVATE Subroutines for updating various Engine data ***
    '============================================================
    Private Sub UpdateToggle(ByVal eToggle As MyToggleEnum)
        ' Shadows, physics update, slowing down and icon rendering only store their state here;
        ' other code reads them.
        Select Case eToggle
            Case MyToggleEnum.tRender_Wireframe
                If tToggles(eToggle) = True Then
                    TV.Scene.SetRenderMode(CONST_TV_RENDERMODE.TV_LINE)
                Else
                    TV.Scene.SetRenderMode(CONST_TV_RENDERMODE.TV_SOLID)
                End If

            Case MyToggleEnum.tShow_Entities
                ' The toggle state is not passed for entity visibility; a False command is queued
                ' whichever way the toggle went.
                TV.Command.Add(Constants.eCommandList.cToggleEntityVisibility, False, "", -1, -1, -1, -1, -1, -1)

            Case MyToggleEnum.tShow_FPS
                TV.Engine.DisplayFPS(tToggles(eToggle))

            Case MyToggleEnum.tFullscreen
                ' Fullscreen and antialiasing pass the new state along with the command.
                TV.Command.Add(Constants.eCommandList.cFullScreen, tToggles(eToggle), "", -1, -1, -1, -1, -1, -1)

            Case MyToggleEnum.tAntialiasing 'Enable or disable antialiasing
                TV.Command.Add(Constants.eCommandList.cAntialiasing, tToggles(eToggle), "", -1, -1, -1, -1, -1, -1)

        End Select
    End Sub

End Class
