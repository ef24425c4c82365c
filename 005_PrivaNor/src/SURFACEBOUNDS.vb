''' <summary>
''' Pairs two SURFACEPOINT values, a start point and an end point, in one value type.
''' </summary>
Public Structure SURFACEBOUNDS
    Public StartPoint As SURFACEPOINT
    Public EndPoint As SURFACEPOINT
End Structure
