' Writes measured-surface statistics into the worksheet "計算用シート" of an existing workbook and saves
' the file in place. The first surface fills column B, and every further surface fills its own
' column to the right, using the same rows.
Imports ClosedXML.Excel
Public Class ClosedXMLExcel
    Public Function SdataExportClosedXMLExcel(ByVal filename As String, ByVal sheetname As String, ByVal surfData As SurfDataInfo, ByVal AdocName As String) As Boolean
        ' surfDataNo counts the entries. Entry 0 is written outside the loop, so the loop runs
        ' from 1 to surfDataNo-1, and with surfDataNo = 1 it writes nothing.
        Dim loopMax As Integer = surfData.surfDataNo - 1
        SdataExportClosedXMLExcel = False

        Using book As XLWorkbook = New XLWorkbook(filename)
            Dim sheet As IXLWorksheet = book.Worksheet("計算用シート")
            sheet.Cell(1, 2).Value = AdocName
            sheet.Cell(2, 2).Value = surfData.surfData(0).SurfName               '測定面の名称
            sheet.Cell(3, 2).Value = surfData.surfData(0).SurfAverage            '測定面の平均標高
            sheet.Cell(5, 2).Value = surfData.surfData(0).SurfMaxVal             '測定面の最大標高
            sheet.Cell(7, 2).Value = surfData.surfData(0).SurfMinVal             '測定面の最小標高
            sheet.Cell(9, 2).Value = surfData.surfData(0).SurfDataNo             '測定点数
            sheet.Cell(11, 2).Value = surfData.surfData(0).SurfArea              '測定面の面積
            sheet.Cell(15, 2).Value = surfData.surfData(0).Kanri80
            sheet.Cell(17, 2).Value = surfData.surfData(0).Kanri50               '測定面の50cm管理高
            sheet.Cell(19, 2).Value = surfData.surfData(0).Kanri100              '測定面の100cm管理高

            ' Entry i goes to column i+3, so entry 1 lands in column D and column C stays
            ' untouched.
            For i = 1 To loopMax Step 1
                sheet.Cell(2, i + 3).Value = surfData.surfData(i).SurfName
                sheet.Cell(3, i + 3).Value = surfData.surfData(i).SurfAverage
                sheet.Cell(5, i + 3).Value = surfData.surfData(i).SurfMaxVal
                sheet.Cell(7, i + 3).Value = surfData.surfData(i).SurfMinVal
                sheet.Cell(9, i + 3).Value = surfData.surfData(i).SurfDataNo
                sheet.Cell(11, i + 3).Value = surfData.surfData(i).SurfArea
                sheet.Cell(15, i + 3).Value = surfData.surfData(i).Kanri80
                sheet.Cell(17, i + 3).Value = surfData.surfData(i).Kanri50
                sheet.Cell(19, i + 3).Value = surfData.surfData(i).Kanri100

            Next

            ' Saves back to the same filename. The function returns True only after Save returns.
            book.Save()
            SdataExportClosedXMLExcel = True
        End Using
    End Function

End Class
