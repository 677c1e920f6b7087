' Stand-in for the 3D engine's input: it reads the game window's own keyboard and mouse events
' instead of DirectInput, and hands them out in DirectInput's terms.
Imports System.Windows.Forms

Namespace MTV3D65

    Public Class TVInputEngine
        Private Window As Control
        Private Down As New HashSet(Of Integer)
        Private Buffer As New List(Of TV_KEYDATA)
        Private Buttons As MouseButtons
        ''' <summary>Buttons pressed since the last GetMouseState, so that a click between two reads counts.</summary>
        Private Pressed As MouseButtons
        Private MouseAt As Drawing.Point
        Private MouseRead As Drawing.Point
        Private Wheel As Integer

        ''' <summary>Listens to the engine's window from now on, with nothing held or buffered.</summary>
        Public Sub Initialize()
            If Window IsNot Nothing Then
                RemoveHandler Window.KeyDown, AddressOf KeyDown
                RemoveHandler Window.KeyUp, AddressOf KeyUp
                RemoveHandler Window.MouseMove, AddressOf MouseMove
                RemoveHandler Window.MouseDown, AddressOf MouseDown
                RemoveHandler Window.MouseUp, AddressOf MouseUp
                RemoveHandler Window.MouseWheel, AddressOf MouseWheel
            End If
            Window = TVEngine.Window
            Down.Clear()
            Buffer.Clear()
            Buttons = MouseButtons.None
            Pressed = MouseButtons.None
            Wheel = 0
            If Window Is Nothing Then Exit Sub
            AddHandler Window.KeyDown, AddressOf KeyDown
            AddHandler Window.KeyUp, AddressOf KeyUp
            AddHandler Window.MouseMove, AddressOf MouseMove
            AddHandler Window.MouseDown, AddressOf MouseDown
            AddHandler Window.MouseUp, AddressOf MouseUp
            AddHandler Window.MouseWheel, AddressOf MouseWheel
            MouseAt = Window.PointToClient(Control.MousePosition)
            MouseRead = MouseAt
        End Sub

        Public Function IsKeyPressed(ByVal Key As CONST_TV_KEY) As Boolean
            Return Down.Contains(Key)
        End Function

        ''' <summary>The key events since the last call, in order; Count says how many.</summary>
        Public Sub GetKeyBuffer(ByVal Keys() As TV_KEYDATA, ByRef Count As Integer)
            Count = Math.Min(Buffer.Count, Keys.Length)
            Buffer.CopyTo(0, Keys, 0, Count)
            Buffer.Clear()
        End Sub

        ''' <summary>Movement and wheel (120 a notch) since the last call, and the buttons held now or pressed since.</summary>
        Public Sub GetMouseState(ByRef X As Integer, ByRef Y As Integer, ByRef Left As Boolean, ByRef Right As Boolean, _
                                 ByRef Middle As Boolean, ByRef Back As Boolean, ByRef Scroll As Integer)
            X = MouseAt.X - MouseRead.X
            Y = MouseAt.Y - MouseRead.Y
            MouseRead = MouseAt
            Dim Held As MouseButtons = Buttons Or Pressed
            Pressed = MouseButtons.None
            Left = (Held And MouseButtons.Left) <> 0
            Right = (Held And MouseButtons.Right) <> 0
            Middle = (Held And MouseButtons.Middle) <> 0
            Back = (Held And MouseButtons.XButton1) <> 0
            Scroll = Wheel
            Wheel = 0
        End Sub

        ''' <summary>The mouse in the window's client coordinates.</summary>
        Public Sub GetAbsMouseState(ByRef X As Integer, ByRef Y As Integer)
            X = MouseAt.X
            Y = MouseAt.Y
        End Sub

        Private Sub KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            Dim Key As Integer = ScanCode(e.KeyCode)
            If Key = 0 Then Exit Sub
            Down.Add(Key)
            Buffer.Add(New TV_KEYDATA With {.Key = Key, .Pressed = 1})
        End Sub

        Private Sub KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
            Dim Key As Integer = ScanCode(e.KeyCode)
            If Key = 0 Then Exit Sub
            Down.Remove(Key)
            Buffer.Add(New TV_KEYDATA With {.Key = Key, .Pressed = 0})
        End Sub

        Private Sub MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
            MouseAt = e.Location
            Buttons = e.Button
        End Sub

        Private Sub MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
            MouseAt = e.Location
            Buttons = Buttons Or e.Button
            Pressed = Pressed Or e.Button
        End Sub

        Private Sub MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
            MouseAt = e.Location
            Buttons = Buttons And Not e.Button
        End Sub

        Private Sub MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)
            Wheel += e.Delta
        End Sub

        ''' <summary>The DirectInput scan code of a key the game reads; 0 for any other.</summary>
        Private Shared Function ScanCode(ByVal Key As Keys) As Integer
            Select Case Key
                Case Keys.Escape : Return CONST_TV_KEY.TV_KEY_ESCAPE
                Case Keys.D1 To Keys.D9 : Return CONST_TV_KEY.TV_KEY_1 + (Key - Keys.D1)
                Case Keys.D0 : Return CONST_TV_KEY.TV_KEY_0
                Case Keys.ControlKey, Keys.LControlKey : Return CONST_TV_KEY.TV_KEY_LEFTCONTROL
                Case Keys.RControlKey : Return CONST_TV_KEY.TV_KEY_RIGHTCONTROL
                Case Keys.Space : Return CONST_TV_KEY.TV_KEY_SPACE
                Case Keys.F2 To Keys.F6 : Return CONST_TV_KEY.TV_KEY_F2 + (Key - Keys.F2)
                Case Keys.F9 : Return CONST_TV_KEY.TV_KEY_F9
            End Select
            Return 0
        End Function
    End Class

End Namespace
