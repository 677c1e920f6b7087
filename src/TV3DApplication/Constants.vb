' Holds shared angle constants, the enums used by the command queue, game state and materials, and
' a helper that builds a TV_3DVECTOR. The instance members StartUp and ShutDown create and release
' one clsTVCommonObjects in the TV field, so ShutDown must follow StartUp or it calls Destroy on
' Nothing. Vector3D is Shared, so other classes call it through the class name without any
' instance.
Imports MTV3D65.CONST_TV_RENDERSTATE

Namespace TV3DApplication

    Public Class Constants

        ''--------------------------------------------------------------------------------
        'Public Constants
        ''--------------------------------------------------------------------------------
        Public Const Pi As Double = 3.14159265
        ''' <summary>
        ''' One full turn in radians, about 6.2832; the camera wraps its yaw with it and clamps its
        ''' pitch to 3/16 of it.
        ''' </summary>
        Public Const Pi2 As Double = Pi + Pi
        Public Const PiH As Double = Pi / 2
        Public Const PiQ As Double = Pi / 4
        Public Const PiE As Double = Pi / 8
        Public Const cTHIRD As Double = (1 / 3)

        Public Enum eGameState
            sEnded
            sGame
            sMenu
        End Enum

        Public Enum ePhysicsMaterial
            pRubber
        End Enum

        Public Enum eLightMaterial
            lStandard
            lEmissive
            lShiny
            lInvisible
            lTransparent
        End Enum

        ''' <summary>
        ''' cNone is the first member and so has value 0; clsGameObjects treats it, like any value
        ''' it does not handle, as the end of the queued work.
        ''' </summary>
        Public Enum eCommandList
            cNone                       'No command
            cToggleEntityVisibility     ' Show/Hide an entity
            cToggleWireframe            ' Turn wireframe rendering on/off
            cRotateCube                 ' Rotate the cube
            cShuffleCube                ' Randomly shuffles the cube
            cSaveGame                   ' Saves the current game state
            cLoadGame                   ' Loads a selected state from the list
            cFullScreen                 ' Toggles Fullscreen/Windowed modes
            cAntialiasing               ' Toggles Antialiasing On/Off
        End Enum

        Public Enum eEntityTypes
            eWorldCenter
        End Enum

        Public Enum eObjectTypes
            oEntity
            oPlayer
            oLandscape
        End Enum

        ''' <summary>
        ''' Bit flags 1, 2 and 4 combined, giving 7.
        ''' </summary>
        Public Const cNORMAL As Integer = 1 + 2 + 4
        Public Const cHEIGHTMAP As Integer = 14

        Public AppPath As String
        Public TV As clsTVCommonObjects
        Private Shared TVMath As New MTV3D65.TVMathLibrary()

        ''--------------------------------------------------------------------------------
        Public Sub StartUp()
            TV = New clsTVCommonObjects()
        End Sub

        ''--------------------------------------------------------------------------------
        Public Sub ShutDown()
            TV.Destroy()
            TV = Nothing
        End Sub

        ''--------------------------------------------------------------------------------
        Public Shared Function Vector3D(ByVal X As Single, ByVal Y As Single, ByVal Z As Single) As MTV3D65.TV_3DVECTOR
            ' Assigns into the function's implicit return variable, so each call returns a new
            ' vector with these three components.
            Vector3D.x = X
            Vector3D.y = Y
            Vector3D.z = Z
        End Function

    End Class

End Namespace
