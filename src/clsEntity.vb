' Builds one textured mesh for an entity type through the shared clsTVCommonObjects scene and
' texture factory, and shows or hides it through Enabled. Load must run before Enabled or Destroy,
' because both use the Mesh and TV fields that Load sets.
Imports System.Windows.Forms
Imports MTV3D65
Imports TV3DApplication.TV3DApplication

Public Class clsEntity
    Private TV As clsTVCommonObjects
    Private Mesh As MTV3D65.TVMesh

    Private lngTex As Long

    Private booEnabled As Boolean
    Private booLoaded As Boolean

    Public Sub Load(ByVal Type As TV3DApplication.Constants.eEntityTypes, ByVal PosX As Single, ByVal PosY As Single, ByVal PosZ As Single, ByVal RotX As Single, ByVal RotY As Single, ByVal RotZ As Single, ByVal SizX As Single, ByVal SizY As Single, ByVal SizZ As Single, ByVal TVCommonObjects As clsTVCommonObjects)
        ' The booLoaded guard makes repeated calls return without building a second mesh.
        If booLoaded Then Exit Sub
        Dim strName As String = ""

        TV = TVCommonObjects
        Mesh = TV.Scene.CreateMeshBuilder()
        With Mesh

            ' Only eWorldCenter gives the mesh geometry and a name; the name also selects the
            ' texture file below.
            Select Case Type
                Case Constants.eEntityTypes.eWorldCenter
                    .CreateBox(0.5, 0.5, 0.5)
                    strName = "World"

                    .SetPosition(0, 0, 0)
            End Select

            ' For the world center this loads StartupPath\Source\Entities\World.png.
            lngTex = TV.Textures.LoadTexture(Application.StartupPath & "\Source\Entities\" & strName & ".png")
            .SetLightingMode(CONST_TV_LIGHTINGMODE.TV_LIGHTING_MANAGED)
            .SetCullMode(CONST_TV_CULLING.TV_DOUBLESIDED)
            .SetAlphaTest(True)
            .SetBlendingMode(CONST_TV_BLENDINGMODE.TV_BLEND_ALPHA)
            .SetMaterial(TV.LightMat(Constants.eLightMaterial.lEmissive))

            .SetTexture(lngTex)
            ' The mesh starts hidden and appears only once Enabled is set True.
            .Enable(False)
        End With

        booLoaded = True
    End Sub

    Public Sub Destroy()
        TV.Textures.DeleteTexture(lngTex)
        Mesh.Destroy()
        Mesh = Nothing
    End Sub

    ''' <summary>
    ''' The property is untyped, so the value is passed as an Object straight to Mesh.Enable.
    ''' </summary>
    Public Property Enabled()
        Get
            Enabled = booEnabled
        End Get
        Set(ByVal Value)
            booEnabled = Value
            Mesh.Enable(Value)
        End Set
    End Property
End Class
