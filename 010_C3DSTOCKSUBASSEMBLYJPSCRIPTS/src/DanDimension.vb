''' <summary>
''' Dim members of a Structure are Public; assignment copies both fields.
''' </summary>
Public Structure DanDimension
    ''' <summary>
    ''' 断面番号
    ''' </summary>
    Dim dno As Long
    ''' <summary>
    ''' 断面(DAN)高さ[m]
    ''' </summary>
    Dim dvalue As Double
End Structure
