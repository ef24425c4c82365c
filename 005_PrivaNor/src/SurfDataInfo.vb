' Accumulates per-surface statistics records in a growable array. Add resizes surfData to index
' surfDataNo, fills that slot and increments the count. SltFL is a separate field that Add never
' sets.
Imports Autodesk.Civil.DatabaseServices

Public Class SurfDataInfo

    Structure SURFACEDATA
        Dim SurfName As String
        Dim SurfAverage As Double
        Dim SurfMaxVal As Double
        Dim SurfMinVal As Double
        Dim SurfDataNo As Double
        Dim SurfArea As Double
        Dim Kanri100 As Integer
        Dim Kanri80 As Integer
        Dim Kanri50 As Integer
        Dim SurfAreaSuccess As Boolean
    End Structure

    Public surfData(0) As SURFACEDATA
    Public surfDataNo As Integer = 0

    Public SltFL As FeatureLine

    Public Sub Add(SurfName As String, SurfAverage As Double, SurfMaxVal As Double,
                   SurfMinVal As Double, SurfPointDataNo As Double, SurfArea As Double, Kanri100 As Integer, Kanri80 As Integer, Kanri50 As Integer, Optional SurfAreaSuccess As Boolean = True)
        ReDim Preserve surfData(surfDataNo)
        surfData(surfDataNo).SurfName = SurfName
        surfData(surfDataNo).SurfAverage = SurfAverage
        surfData(surfDataNo).SurfMaxVal = SurfMaxVal
        surfData(surfDataNo).SurfMinVal = SurfMinVal
        ' VB ignores case, so this line resolves by scope: the index is the class count
        ' surfDataNo, and the member is the record's Double field, which receives SurfPointDataNo.
        surfData(surfDataNo).SurfDataNo = SurfPointDataNo
        surfData(surfDataNo).SurfArea = SurfArea
        surfData(surfDataNo).Kanri100 = Kanri100
        surfData(surfDataNo).Kanri80 = Kanri80
        surfData(surfDataNo).Kanri50 = Kanri50
        surfData(surfDataNo).SurfAreaSuccess = SurfAreaSuccess
        surfDataNo += 1
    End Sub
End Class
