''' <summary>Starts the boring context menu when the plug-in loads and removes it at unload.</summary>
Public Class GBoringApp
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication

    Private _menu As BoringContextMenu

    Public Sub Initialize() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Initialize
        _menu = New BoringContextMenu()
        _menu.Init()
    End Sub

    Public Sub Terminate() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Terminate
        If _menu IsNot Nothing Then _menu.Terminate()
    End Sub
End Class
