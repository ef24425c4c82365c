Imports Autodesk.AutoCAD.Runtime

''' <summary>Starts the boring context menu when the plug-in loads and removes it at unload.</summary>
Public Class GBoringApp
    Implements IExtensionApplication

    Private _menu As BoringContextMenu

    Public Sub Initialize() Implements IExtensionApplication.Initialize
        _menu = New BoringContextMenu()
        _menu.Init()
    End Sub

    Public Sub Terminate() Implements IExtensionApplication.Terminate
        If _menu IsNot Nothing Then _menu.Terminate()
    End Sub
End Class
