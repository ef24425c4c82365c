''' <summary>
''' Declares the public class frmProcess; this declaration itself defines no members.
''' </summary>
Public Class frmProcess
End Class
