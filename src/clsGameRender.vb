'--------------------------------------------------------------------------------
Public Class clsGameRender
    '--------------------------------------------------------------------------------
    'Private Declarations
    '--------------------------------------------------------------------------------
    Private TV As clsTVCommonObjects
    Private Game As clsGameLoop

    '--------------------------------------------------------------------------------
    Public Sub Initialize(ByVal TVCommonObjects As clsTVCommonObjects, ByVal GameLoop As clsGameLoop)
        '--------------------------------------------------------------------------------
        ' Save variables passed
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
    Public Sub Render()
        '--------------------------------------------------------------------------------
        ' Draw the frame: clear, render the scene's meshes, show it
        TV.Engine.Clear()
        ' Draws every mesh in the scene, so the cube pieces need no draw calls of their own here.
        TV.Scene.RenderAllMeshes()
        ' Presents the finished frame; Run calls Render once per frame, only while the window has
        ' focus.
        TV.Engine.RenderToScreen()
    End Sub

End Class
