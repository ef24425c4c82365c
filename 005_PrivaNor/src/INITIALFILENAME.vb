''' <summary>
''' Holds shared string and boolean settings as auto-properties with no validation. Every instance
''' and caller sees the same values, so one assignment changes them process-wide until it is
''' reassigned.
''' </summary>
Public Class INITIALFILENAME
    Public Shared Property HelpFileName As String

    Public Shared Property LegendTabalesINIFileName As String

    Public Shared Property TemplateFilename As String

    Public Shared Property TemplateFolder As String

    Public Shared Property ImportFolder As String

    Public Shared Property ExportFolder As String

    Private Shared _ImageFileName As String

    Public Shared Property KanrichiINIFileName As String

    Public Shared Property CsvOutput As Boolean

    Public Shared Property TaisyouKoushuCode As String

    Public Shared Property GridInterval As String

    Private Shared _MeasureCSVFileName As String
End Class
