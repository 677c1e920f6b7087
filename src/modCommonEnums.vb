Public Module modCommonEnums
    ''' <summary>
    ''' Faces are 0–5; cEdge is 6 and names no face.
    ''' </summary>
    Public Enum eCubeSide As Integer
        cFront = 0
        cBack
        cLeft
        cRight
        cTop
        cBottom
        'not really a face
        cEdge
    End Enum
End Module
