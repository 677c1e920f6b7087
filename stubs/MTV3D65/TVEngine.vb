' Stand-in for the 3D engine's device: it keeps the game window, the clock and a debug log, and
' draws nothing. It accepts no licence and runs unregistered.
Namespace MTV3D65

    Public Class TVEngine
        ''' <summary>The window that Init3DWindowed or Init3DFullscreen was given.</summary>
        Friend Shared Window As Windows.Forms.Control
        Private Clock As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        Private LastElapsed As Double

        Public Sub SetDebugFile(ByVal FileName As String)
            DebugLog.FileName = FileName
            IO.File.WriteAllText(FileName, "")
        End Sub

        Public Sub SetLicenseFile(ByVal FileName As String)
            DebugLog.Write("No licence accepted: running unregistered")
        End Sub

        Public Function Init3DWindowed(ByVal Handle As IntPtr) As Boolean
            Window = Windows.Forms.Control.FromHandle(Handle)
            Return True
        End Function

        Public Function Init3DFullscreen(ByVal Width As Integer, ByVal Height As Integer, ByVal Format As Integer, _
                                         ByVal VSync As Boolean, ByVal Stencil As Boolean, _
                                         ByVal DepthBuffer As CONST_TV_DEPTHBUFFERFORMAT, ByVal Gamma As Single, _
                                         ByVal Handle As Integer) As Boolean
            Window = Windows.Forms.Control.FromHandle(New IntPtr(Handle))
            Return True
        End Function

        Friend Shared Function ClientSize() As Drawing.Size
            If Window Is Nothing Then Return New Drawing.Size(1, 1)
            Return Window.ClientSize
        End Function

        Public Sub ResizeDevice()
            DebugLog.Write("Device resized to " & ClientSize().Width & "x" & ClientSize().Height)
        End Sub

        Public Sub DisplayFPS(ByVal Value As Boolean)
            DebugLog.Write("FPS display " & If(Value, "on", "off"))
        End Sub

        Public Sub SetAntialiasing(ByVal Value As Boolean, ByVal Samples As CONST_TV_MULTISAMPLE_TYPE)
            DebugLog.Write("Antialiasing " & If(Value, "on, " & Samples.ToString(), "off"))
        End Sub

        Public Sub EnableSmoothTime(ByVal Value As Boolean)
        End Sub

        ''' <summary>Milliseconds since the engine was made.</summary>
        Public Function TickCount() As Integer
            Return CInt(Clock.ElapsedMilliseconds)
        End Function

        ''' <summary>Milliseconds since the previous call.</summary>
        Public Function AccurateTimeElapsed() As Single
            Dim Now As Double = Clock.Elapsed.TotalMilliseconds
            AccurateTimeElapsed = CSng(Now - LastElapsed)
            LastElapsed = Now
        End Function

        ' A renderer clears and shows frames here; this stand-in has nothing to show.
        Public Sub Clear()
        End Sub

        Public Sub RenderToScreen()
        End Sub

        Public Sub ReleaseAll()
            Window = Nothing
        End Sub
    End Class

    ''' <summary>The file named by SetDebugFile: one line for each change to what would be shown.</summary>
    Friend Module DebugLog
        Friend FileName As String

        Friend Sub Write(ByVal Line As String)
            If FileName <> "" Then IO.File.AppendAllText(FileName, Line & vbLf)
        End Sub
    End Module

End Namespace
