'--------------------------------------------------------------------------------
Public Class frmMain
    '--------------------------------------------------------------------------------
    'Private Declarations
    '--------------------------------------------------------------------------------
    Private TV As clsTVCommonObjects


    '--------------------------------------------------------------------------------
    Public Sub Initialize(ByVal TVCommonObjects As clsTVCommonObjects)
        '--------------------------------------------------------------------------------
        TV = TVCommonObjects

        ' Show opens the window without blocking, so Initialize returns and the game loop can
        ' start.
        Show()
    End Sub

    '--------------------------------------------------------------------------------
    Public Sub Destroy()
        '--------------------------------------------------------------------------------
        ' Remove references
        TV = Nothing

    End Sub

    '--------------------------------------------------------------------------------
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        '--------------------------------------------------------------------------------
        If TV.State <> TV3DApplication.Constants.eGameState.sEnded Then
            ' The first close request is cancelled and only ends the state, letting Run exit so
            ' shutdown happens in order; once the state is sEnded, closing proceeds. TV must be
            ' set by Initialize before any close.
            e.Cancel = True
            TV.State = TV3DApplication.Constants.eGameState.sEnded
        End If

    End Sub


    '--------------------------------------------------------------------------------
    Public Sub SetFormStyle(ByVal Fullscreen As Boolean)
        '--------------------------------------------------------------------------------
        If Fullscreen Then
            With Me
                .FormBorderStyle = Windows.Forms.FormBorderStyle.None
                .WindowState = FormWindowState.Maximized
                ' The device is resized after the border and window state change so it matches the
                ' new client area.
                TV.Engine.ResizeDevice()
            End With
        Else
            With Me
                ' Windowed mode uses a fixed, non-resizable border at normal size.
                .FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
                .WindowState = FormWindowState.Normal
                TV.Engine.ResizeDevice()
            End With
        End If


    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub
End Class
