' Stand-in for the 3D engine's textures, materials, lights, physics, device information and the
' helpers the game makes: each keeps what is set and hands out numbers, and none draws.
Namespace MTV3D65

    Public Class TVTextureFactory
        Private Files As New Dictionary(Of Integer, String)
        Private NextIndex As Integer = 1

        ''' <summary>
        ''' This stub reads no image: it only keeps the file name under a new number, and it returns
        ''' that number even when the file is missing, where the engine loads the picture into a
        ''' texture.
        ''' </summary>
        Public Function LoadTexture(ByVal FileName As String, Optional ByVal Width As Integer = -1, Optional ByVal Height As Integer = -1, _
                                    Optional ByVal Name As String = "", Optional ByVal ColorKey As Integer = 0) As Integer
            If Not IO.File.Exists(FileName) Then DebugLog.Write("Texture file not found: " & FileName)
            Files(NextIndex) = FileName
            NextIndex += 1
            Return NextIndex - 1
        End Function

        Public Sub DeleteTexture(ByVal Texture As Integer)
            Files.Remove(Texture)
        End Sub

        Public Sub DeleteAllTextures()
            Files.Clear()
        End Sub
    End Class

    Public Class TVMaterialFactory
        ''' <summary>Each material's ambient, diffuse, emissive and specular colours (RGBA) and power.</summary>
        Private Materials As New Dictionary(Of Integer, Single())

        Public Function CreateMaterial(Optional ByVal Name As String = "") As Integer
            CreateMaterial = Materials.Count + 1
            Materials(CreateMaterial) = New Single(16) {}
        End Function

        Public Sub SetAmbient(ByVal Material As Integer, ByVal r As Single, ByVal g As Single, ByVal b As Single, ByVal a As Single)
            SetColour(Material, 0, r, g, b, a)
        End Sub

        Public Sub SetDiffuse(ByVal Material As Integer, ByVal r As Single, ByVal g As Single, ByVal b As Single, ByVal a As Single)
            SetColour(Material, 4, r, g, b, a)
        End Sub

        Public Sub SetEmissive(ByVal Material As Integer, ByVal r As Single, ByVal g As Single, ByVal b As Single, ByVal a As Single)
            SetColour(Material, 8, r, g, b, a)
        End Sub

        Public Sub SetSpecular(ByVal Material As Integer, ByVal r As Single, ByVal g As Single, ByVal b As Single, ByVal a As Single)
            SetColour(Material, 12, r, g, b, a)
        End Sub

        Public Sub SetPower(ByVal Material As Integer, ByVal Power As Single)
            Materials(Material)(16) = Power
        End Sub

        Public Sub DeleteAllMaterials()
            Materials.Clear()
        End Sub

        Private Sub SetColour(ByVal Material As Integer, ByVal At As Integer, ByVal r As Single, ByVal g As Single, ByVal b As Single, ByVal a As Single)
            Dim Values() As Single = Materials(Material)
            Values(At) = r : Values(At + 1) = g : Values(At + 2) = b : Values(At + 3) = a
        End Sub
    End Class

    Public Class TVLightEngine
        Private Directions As New Dictionary(Of Integer, TV_3DVECTOR)
        Private Specular As Boolean

        ''' <summary>
        ''' The colour r, g, b is dropped here and only the direction is kept, whereas the engine
        ''' lights the scene with that colour.
        ''' </summary>
        Public Function CreateDirectionalLight(ByVal Direction As TV_3DVECTOR, ByVal r As Single, ByVal g As Single, ByVal b As Single) As Integer
            CreateDirectionalLight = Directions.Count + 1
            Directions(CreateDirectionalLight) = Direction
        End Function

        Public Sub SetLightDirection(ByVal Light As Integer, ByVal x As Single, ByVal y As Single, ByVal z As Single)
            Directions(Light) = Transform.Vector(x, y, z)
        End Sub

        Public Sub SetSpecularLighting(ByVal Value As Boolean)
            Specular = Value
        End Sub

        ''' <summary>
        ''' The body is empty in this stub, where the engine applies these settings to the light.
        ''' </summary>
        Public Sub SetLightProperties(ByVal Light As Integer, ByVal Managed As Boolean, ByVal CastShadows As Boolean, ByVal Specular As Boolean)
        End Sub

        Public Sub DeleteAllLights()
            Directions.Clear()
        End Sub
    End Class

    ''' <summary>Keeps the gravity and the time simulated; there are no bodies to move.</summary>
    Public Class TVPhysics
        Private Gravity As TV_3DVECTOR
        Private Simulated As Single

        Public Sub Initialize()
            Simulated = 0
        End Sub

        Public Sub SetGlobalGravity(ByVal Value As TV_3DVECTOR)
            Gravity = Value
        End Sub

        Public Sub Simulate(ByVal TimeStep As Single)
            Simulated += TimeStep
        End Sub
    End Class

    Public Class TVDeviceInfo
        ''' <summary>The screen the window is on stands for every display mode.</summary>
        Public Function GetDisplayMode(ByVal Index As Integer) As TV_MODEFORMAT
            ' Index is ignored, so every mode is the primary screen's size, where the engine
            ' reports the adapter's display mode at that index.
            GetDisplayMode.Width = Windows.Forms.Screen.PrimaryScreen.Bounds.Width
            GetDisplayMode.Height = Windows.Forms.Screen.PrimaryScreen.Bounds.Height
        End Function
    End Class

    Public Class TVMathLibrary
    End Class

    Public Class TVScreen2DImmediate
    End Class

End Namespace
