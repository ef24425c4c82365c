''' <summary>
''' Writes a message plus CRLF to the active document's command line.
''' </summary>
Public Class Response

    Public Shared Sub Write(ByVal msg As String)
        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(msg & vbCrLf)
    End Sub

End Class
