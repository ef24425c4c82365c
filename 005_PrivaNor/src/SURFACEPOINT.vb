''' <summary>
''' Holds three double-precision coordinates, X, Y and Z, in one value type.
''' </summary>
Public Structure SURFACEPOINT
    Public X As Double
    Public Y As Double
    Public Z As Double
End Structure
