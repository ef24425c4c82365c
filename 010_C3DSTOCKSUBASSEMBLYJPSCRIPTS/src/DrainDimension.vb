''' <summary>
''' A default instance holds zero for all four lengths; assignment copies every field.
''' </summary>
Public Structure DrainDimension
    ''' <summary>
    ''' 水路幅[m]
    ''' </summary>
    Dim B As Double
    ''' <summary>
    ''' 水路深さ[m]
    ''' </summary>
    Dim H As Double
    ''' <summary>
    ''' 法長S1[m]
    ''' </summary>
    Dim s1 As Double
    ''' <summary>
    ''' 法長S2[m]
    ''' </summary>
    Dim s2 As Double

End Structure
