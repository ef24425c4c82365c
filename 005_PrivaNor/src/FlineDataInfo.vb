' Collects feature line entries in a growable array. Add resizes FlineData to index FlineDataNo,
' fills that slot from the arguments and the line's ObjectId, then increments the count. Fline
' must not be Nothing, since its ObjectId is read.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil.DatabaseServices

Public Class FlineDataInfo

    Structure FUTURELINEDATA
        Dim FlineName As String
        Dim FlineCheck As Boolean
        Dim FlineObjectId As ObjectId
        Dim FlineColor As Long
    End Structure
    ''' <summary>
    ''' Starts with one empty slot, so the first Add keeps the length at 1 and fills index 0.
    ''' </summary>
    Public FlineData(0) As FUTURELINEDATA
    Public FlineDataNo As Integer = 0
    Sub Add(FlineName As String, FlineCheck As Boolean, Fline As FeatureLine, iColor As Integer)
        ReDim Preserve FlineData(FlineDataNo)
        FlineData(FlineDataNo).FlineName = FlineName
        FlineData(FlineDataNo).FlineCheck = FlineCheck
        FlineData(FlineDataNo).FlineObjectId = Fline.ObjectId
        FlineData(FlineDataNo).FlineColor = iColor
        FlineDataNo += 1
    End Sub
End Class
