'--------------------------------------------------------------------------------
Public Class clsCommandList
    '--------------------------------------------------------------------------------
    'Private Variables
    '--------------------------------------------------------------------------------
    Private lngCount As Long
    ''' <summary>
    ''' Fixed pool of command slots; used ones sit packed at the front in the order they were added,
    ''' and Current always reads slot 0. Every method here expects at least one slot, since each
    ''' indexes slot 0 or lngCount - 1.
    ''' </summary>
    Private MyCommand() As clsCommand

    '--------------------------------------------------------------------------------
    Friend Sub Initialize(ByVal Count As Long)
        '--------------------------------------------------------------------------------
        SetCommandCount(Count)

    End Sub

    '--------------------------------------------------------------------------------
    Friend Sub Destroy()
        '--------------------------------------------------------------------------------
        Dim lngX As Long

        ' Drops the slot objects but keeps lngCount, so Add or Current afterwards needs
        ' SetCommandCount first.
        For lngX = 0 To lngCount - 1
            MyCommand(lngX) = Nothing
        Next lngX

    End Sub

    '--------------------------------------------------------------------------------
    Public Sub SetCommandCount(ByVal value As Long)
        '--------------------------------------------------------------------------------
        Dim lngX As Long

        ' Remove any existing message objects
        If lngCount > 0 Then
            For lngX = 0 To lngCount - 1
                MyCommand(lngX) = Nothing
            Next lngX
        End If

        ' Reset management variables
        lngCount = value

        ' Every slot is rebuilt as a new clsCommand, so any queued commands are lost on a resize.
        ReDim MyCommand(0 To lngCount - 1)
        For lngX = 0 To lngCount - 1
            MyCommand(lngX) = New clsCommand()
        Next lngX

    End Sub

    '--------------------------------------------------------------------------------
    Public Function Add(ByVal Command As TV3DApplication.Constants.eCommandList, _
                        Optional ByVal Toggle As Boolean = False, _
                        Optional ByVal Text As String = "", _
                        Optional ByVal X1 As Single = -1, _
                        Optional ByVal Y1 As Single = -1, _
                        Optional ByVal Z1 As Single = -1, _
                        Optional ByVal X2 As Single = -1, _
                        Optional ByVal Y2 As Single = -1, _
                        Optional ByVal Z2 As Single = -1) As Boolean
        '--------------------------------------------------------------------------------
        Dim lngX As Long

        ' Find starting position
        Do While MyCommand(lngX).Used And lngX < lngCount - 1
            ' Scans from slot 0 to the first unused slot, stopping at the last one; with 3 slots
            ' and slots 0 and 1 used it stops at 2. And evaluates both sides, but the bound keeps
            ' lngX inside the array.
            lngX += 1
        Loop

        ' Reaching the last slot while it is still used means the queue is full; the command is
        ' dropped and False returned.
        If MyCommand(lngX).Used Then
            ' Cannot find free space to store command
            Return False
        Else
            ' Save command
            With MyCommand(lngX)
                .Used = True
                .Command = Command
                .X1 = X1
                .Y1 = Y1
                .Z1 = Z1
                .X2 = X2
                .Y2 = Y2
                .Z2 = Z2
                .Text = Text
                .Toggle = Toggle
            End With
            Return True
        End If
    End Function

    '--------------------------------------------------------------------------------
    Public Sub Remove()
        '--------------------------------------------------------------------------------
        Dim lngX As Long

        ' Move all commands down the stack (ignore current one)
        For lngX = 0 To lngCount - 2
            ' Copies fields rather than swapping objects, so each slot object stays at its index;
            ' with 3 slots, slot 1 moves to 0 and slot 2 to 1, then the last slot is marked free.
            ' Its other fields keep the old values, which Add overwrites on reuse.
            With MyCommand(lngX + 1)
                MyCommand(lngX).Command = .Command
                MyCommand(lngX).Text = .Text
                MyCommand(lngX).Toggle = .Toggle
                MyCommand(lngX).Used = .Used
                MyCommand(lngX).X1 = .X1
                MyCommand(lngX).X2 = .X2
                MyCommand(lngX).Y1 = .Y1
                MyCommand(lngX).Y2 = .Y2
                MyCommand(lngX).Z1 = .Z1
                MyCommand(lngX).Z2 = .Z2
            End With
        Next lngX

        ' Clear last command
        MyCommand(lngCount - 1).Used = False
    End Sub

    '--------------------------------------------------------------------------------
    Public Function Current() As clsCommand
        '--------------------------------------------------------------------------------
        Return MyCommand(0)
    End Function

    '--------------------------------------------------------------------------------
    Public Sub New()
        '--------------------------------------------------------------------------------
        lngCount = 0

    End Sub

End Class
