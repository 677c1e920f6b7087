Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The game started as modMain starts it, with the frames of clsGameLoop.Run stepped one by one
''' and the window's own key and mouse events raised on it.
''' </summary>
Public Class GameRun
    Implements IDisposable

    Public TV As New clsTVCommonObjects
    Public Game As New clsGameLoop
    Public Input As New clsGameInput
    Public Render As New clsGameRender
    Public Form As Form

    ''' <summary>Fresh: starts with no saves, so the cube starts solved.</summary>
    Public Sub New(Optional ByVal Fresh As Boolean = True)
        If Fresh Then
            For Each f As String In IO.Directory.GetFiles(Saves, "*.RUB")
                IO.File.Delete(f)
            Next
        End If
        ' The test host is not the game's exe: point the game at the Source folder built beside this dll.
        GetType(clsTVCommonObjects).GetField("strAppPath", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(TV, Folder & "\Source\")
        TV.Initialize(-1, -1)
        Game.Initialize(TV)
        Input.Initialize(TV, Game)
        Render.Initialize(TV, Game)
        Form = Application.OpenForms(Application.OpenForms.Count - 1)
        TV.State = Constants.eGameState.sGame
        Settle()
    End Sub

    Public Shared ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory
    Public Shared ReadOnly Saves As String = IO.Path.Combine(Folder, "Source", "Saves")

    ''' <summary>One pass of the Run loop's body.</summary>
    Public Sub Frame()
        Application.DoEvents()
        TV.Update()
        Input.CheckInput()
        TV.UpdatePhysics()
        Game.Objects.Update()
        Game.Camera.Update()
        Game.Icon.Update()
        Render.Render()
        Threading.Thread.Sleep(2)
    End Sub

    ''' <summary>Frames until the queue is empty and no piece turns.</summary>
    Public Sub Settle()
        Dim Until As Date = Now.AddSeconds(20)
        Do
            Frame()
        Loop Until (TV.Command.Current.Command = Constants.eCommandList.cNone And Not Game.Objects.Cube.Rotating) Or Now > Until
        Frame()
    End Sub

    Public Sub Raise(ByVal EventName As String, ByVal e As EventArgs)
        GetType(Control).GetMethod("On" & EventName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, {e})
    End Sub

    ''' <summary>Presses and releases Key, with Ctrl held where asked, and plays it out.</summary>
    Public Sub Key(ByVal Key As Keys, Optional ByVal Ctrl As Boolean = False)
        If Ctrl Then Raise("KeyDown", New KeyEventArgs(Keys.ControlKey Or Keys.Control))
        Raise("KeyDown", New KeyEventArgs(Key))
        Raise("KeyUp", New KeyEventArgs(Key))
        Frame()
        If Ctrl Then Raise("KeyUp", New KeyEventArgs(Keys.ControlKey))
        Settle()
    End Sub

    ''' <summary>Each piece's slot, by piece.</summary>
    Public Function Slots() As Long()
        Return Enumerable.Range(0, 26).Select(Function(i) Game.Objects.Cube.GetCurrentIndex(i)).ToArray()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Game.Destroy()
        TV.Destroy()
        Form.Dispose()
    End Sub
End Class
