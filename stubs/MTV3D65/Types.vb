' Stand-in for the 3D engine's value types and constants (namespace MTV3D65): only what the game
' names. The real engine is a renderer that is not to be had here; this stand-in draws nothing.
Namespace MTV3D65

    Public Structure TV_3DVECTOR
        Public x As Single
        Public y As Single
        Public z As Single
    End Structure

    Public Structure TV_3DQUATERNION
        Public x As Single
        Public y As Single
        Public z As Single
        Public w As Single
    End Structure

    ''' <summary>Row-vector 4x4 matrix, as Direct3D lays it out: row 4 holds the translation.</summary>
    Public Structure TV_3DMATRIX
        Public m11 As Single, m12 As Single, m13 As Single, m14 As Single
        Public m21 As Single, m22 As Single, m23 As Single, m24 As Single
        Public m31 As Single, m32 As Single, m33 As Single, m34 As Single
        Public m41 As Single, m42 As Single, m43 As Single, m44 As Single
    End Structure

    Public Structure TV_PLANE
        Public Normal As TV_3DVECTOR
        Public Dist As Single
    End Structure

    Public Structure TV_MODEFORMAT
        Public Width As Integer
        Public Height As Integer
        Public Format As Integer
    End Structure

    Public Structure TV_KEYDATA
        Public Key As Integer
        ''' <summary>1 for a key press, 0 for a release.</summary>
        Public Pressed As Integer
    End Structure

    ''' <summary>DirectInput scan codes.</summary>
    Public Enum CONST_TV_KEY
        TV_KEY_ESCAPE = 1
        TV_KEY_1 = 2
        TV_KEY_2 = 3
        TV_KEY_3 = 4
        TV_KEY_4 = 5
        TV_KEY_5 = 6
        TV_KEY_6 = 7
        TV_KEY_7 = 8
        TV_KEY_8 = 9
        TV_KEY_9 = 10
        TV_KEY_0 = 11
        TV_KEY_LEFTCONTROL = 29
        TV_KEY_SPACE = 57
        TV_KEY_F2 = 60
        TV_KEY_F3 = 61
        TV_KEY_F4 = 62
        TV_KEY_F5 = 63
        TV_KEY_F6 = 64
        TV_KEY_F9 = 67
        TV_KEY_RIGHTCONTROL = 157
    End Enum

    Public Enum CONST_TV_RENDERMODE
        TV_SOLID
        TV_LINE
    End Enum

    Public Enum CONST_TV_MULTISAMPLE_TYPE
        TV_MULTISAMPLE_4_SAMPLES = 4
    End Enum

    Public Enum CONST_TV_DEPTHBUFFERFORMAT
        TV_DEPTHBUFFER_BESTBUFFER
    End Enum

    Public Enum CONST_TV_LIGHTINGMODE
        TV_LIGHTING_MANAGED
    End Enum

    Public Enum CONST_TV_CULLING
        TV_DOUBLESIDED
    End Enum

    Public Enum CONST_TV_BLENDINGMODE
        TV_BLEND_ALPHA
    End Enum

    Public Enum CONST_TV_NODETYPE
        TV_NODETYPE_MESH
    End Enum

    ' Imported by the game's files, none of their members used.
    Public Enum CONST_TV_RENDERSTATE
        TV_RENDERSTATE_NONE
    End Enum

    Public Enum CONST_TV_SCREENMODE
        TV_SCREENMODE_NONE
    End Enum

    Public Enum CONST_TV_SPACEMODE
        TV_SPACEMODE_NONE
    End Enum

    Public Enum CONST_TV_FOGTYPE
        TV_FOGTYPE_NONE
    End Enum

    Public Enum CONST_TV_FOGMODE
        TV_FOGMODE_NONE
    End Enum

End Namespace
