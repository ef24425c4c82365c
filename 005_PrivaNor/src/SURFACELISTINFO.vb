' Builds a list of surface records in a growable array. Each of the three Add overloads resizes
' SurfaceData to index SurfaceDataNo, fills that slot and increments the count. Readers must use
' SurfaceDataNo, not SurfaceData.Length, because the array holds one default slot even when no
' record has been added.
Imports Autodesk.AutoCAD.DatabaseServices

Public Class SURFACELISTINFO

    ''' <summary>
    ''' After three Adds the length is 3 and SurfaceDataNo is 3, so valid entries are 0 to
    ''' SurfaceDataNo - 1.
    ''' </summary>
    Public SurfaceData(0) As SURFACEDATADEF
    Public SurfaceDataNo As Integer = 0

    Public Sub Add(Name As String, ID As ObjectId, iType As String)
        ' ReDim Preserve copies the whole array on each call, so it grows by one slot per record
        ' after the first.
        ReDim Preserve SurfaceData(SurfaceDataNo)
        ' This overload sets only name, id and type, leaving the nine G values at 0.
        SurfaceData(SurfaceDataNo).SurfaceName = Name
        SurfaceData(SurfaceDataNo).SurfaceID = ID
        SurfaceData(SurfaceDataNo).SurfaceType = iType
        SurfaceDataNo += 1
    End Sub
    Public Sub Add(dataDef As SURFACEDATADEF)
        ' The record is copied field by field, and SURFACEDATADEF is a structure, so later changes
        ' to dataDef do not reach the stored entry.
        ReDim Preserve SurfaceData(SurfaceDataNo)
        SurfaceData(SurfaceDataNo).SurfaceName = dataDef.SurfaceName
        SurfaceData(SurfaceDataNo).SurfaceID = dataDef.SurfaceID
        SurfaceData(SurfaceDataNo).SurfaceType = dataDef.SurfaceType
        SurfaceData(SurfaceDataNo).Gx = dataDef.Gx
        SurfaceData(SurfaceDataNo).Gy = dataDef.Gy
        SurfaceData(SurfaceDataNo).Gz = dataDef.Gz
        SurfaceData(SurfaceDataNo).GxMin = dataDef.GxMin
        SurfaceData(SurfaceDataNo).GyMin = dataDef.GyMin
        SurfaceData(SurfaceDataNo).GzMin = dataDef.GzMin
        SurfaceData(SurfaceDataNo).GxMax = dataDef.GxMax
        SurfaceData(SurfaceDataNo).GyMax = dataDef.GyMax
        SurfaceData(SurfaceDataNo).GzMax = dataDef.GzMax
        SurfaceDataNo += 1
    End Sub
    Public Sub Add(Name As String, ID As ObjectId, iType As String, Gx As Double, Gy As Double, Gz As Double, GxMin As Double, GyMin As Double, GzMin As Double, GxMax As Double, GyMax As Double, GzMax As Double)
        ReDim Preserve SurfaceData(SurfaceDataNo)
        SurfaceData(SurfaceDataNo).SurfaceName = Name
        SurfaceData(SurfaceDataNo).SurfaceID = ID
        SurfaceData(SurfaceDataNo).SurfaceType = iType
        SurfaceData(SurfaceDataNo).Gx = Gx
        SurfaceData(SurfaceDataNo).Gy = Gy
        SurfaceData(SurfaceDataNo).Gz = Gz
        SurfaceData(SurfaceDataNo).GxMin = GxMin
        SurfaceData(SurfaceDataNo).GyMin = GyMin
        SurfaceData(SurfaceDataNo).GzMin = GzMin
        SurfaceData(SurfaceDataNo).GxMax = GxMax
        SurfaceData(SurfaceDataNo).GyMax = GyMax
        SurfaceData(SurfaceDataNo).GzMax = GzMax
        SurfaceDataNo += 1
    End Sub

    ''' <summary>
    ''' One surface record. Any of the nine G values that an overload does not set stays at the
    ''' Double default of 0.
    ''' </summary>
    Structure SURFACEDATADEF
        Dim SurfaceName As String
        Dim SurfaceID As ObjectId
        Dim SurfaceType As String
        Dim Gx As Double
        Dim Gy As Double
        Dim Gz As Double
        Dim GxMin As Double
        Dim GyMin As Double
        Dim GzMin As Double
        Dim GxMax As Double
        Dim GyMax As Double
        Dim GzMax As Double
    End Structure

End Class
