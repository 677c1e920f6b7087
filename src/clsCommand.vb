' A reusable command slot that holds a command code, a text string, a toggle flag and six Single
' values exposed as X1, X2, Y1, Y2, Z1 and Z2. All six values live in one array, sngFlag.
' Construction and setting Used to False both run ClearValues, which wipes the slot so it can be
' handed out again.
Imports TV3DApplication.TV3DApplication

Public Class clsCommand
    Private MyCommand As TV3DApplication.Constants.eCommandList

    Public Property Command() As TV3DApplication.Constants.eCommandList
        Get
            Command = MyCommand
        End Get
        Set(ByVal Value As TV3DApplication.Constants.eCommandList)
            MyCommand = Value
        End Set
    End Property

    ''' <summary>
    ''' Resets the command to cNone, the text to empty, the toggle to False and all six numbers to
    ''' zero. It does not touch booUsed, which the Used setter manages itself.
    ''' </summary>
    Private Sub ClearValues()
        Dim N As Long
        ' VB array bounds are inclusive, so 0 To 5 covers every slot of sngFlag(5), one for each
        ' of X1 through Z2.
        For N = 0 To 5
            sngFlag(N) = 0
        Next N

        MyCommand = Constants.eCommandList.cNone
        strText = ""
        booToggle = False
    End Sub

    '-Global Variables
    Private sngFlag(5) As Single
    Private strText As String
    Private booUsed As Boolean
    Private booToggle As Boolean

    Public Property Text() As String
        Get
            Text = strText
        End Get
        Set(ByVal Value As String)
            strText = Value
        End Set
    End Property

    Public Property Used() As Boolean
        Get
            Used = booUsed
        End Get
        Set(ByVal Value As Boolean)
            booUsed = Value
            ' Only False clears the slot. Setting True keeps whatever values are already stored,
            ' so a caller may fill the fields before or after marking the slot used.
            If Value = False Then

                ClearValues()
            End If
        End Set
    End Property

    Public Sub New()
        Call ClearValues()
    End Sub


    ''' <summary>
    ''' The index order interleaves the axes: X1=0, X2=1, Y1=2, Y2=3, Z1=4, Z2=5.
    ''' </summary>
    Public Property X1() As Single
        Get
            X1 = sngFlag(0)
        End Get
        Set(ByVal Value As Single)
            sngFlag(0) = Value
        End Set
    End Property


    Public Property X2() As Single
        Get
            X2 = sngFlag(1)
        End Get
        Set(ByVal Value As Single)
            sngFlag(1) = Value
        End Set
    End Property


    Public Property Y1() As Single
        Get
            Y1 = sngFlag(2)
        End Get
        Set(ByVal Value As Single)
            sngFlag(2) = Value
        End Set
    End Property


    Public Property Y2() As Single
        Get
            Y2 = sngFlag(3)
        End Get
        Set(ByVal Value As Single)
            sngFlag(3) = Value
        End Set
    End Property


    Public Property Z1() As Single
        Get
            Z1 = sngFlag(4)
        End Get
        Set(ByVal Value As Single)
            sngFlag(4) = Value
        End Set
    End Property


    Public Property Z2() As Single
        Get
            Z2 = sngFlag(5)
        End Get
        Set(ByVal Value As Single)
            sngFlag(5) = Value
        End Set
    End Property

    Public Property Toggle() As Boolean
        Get
            Toggle = booToggle
        End Get
        Set(ByVal Value As Boolean)
            booToggle = Value
        End Set
    End Property
End Class
