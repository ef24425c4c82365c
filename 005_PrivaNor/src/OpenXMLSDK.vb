Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DocumentFormat.OpenXml

Public Class OpenXMLSDK
    Private _FileName As String = Nothing
    Private _SheetName As String = Nothing

    ''' <summary>
    ''' These fields are Shared, so every instance works on the same open document, and opening
    ''' another file replaces it for all instances.
    ''' </summary>
    Private Shared s_document As SpreadsheetDocument = Nothing
    Private Shared s_wbPart As WorkbookPart = Nothing

    Private Shared s_WSPart As WorksheetPart = Nothing
    Private Shared s_WorkSheet As Sheet = Nothing
    Private Shared sharedStringPart As SharedStringTablePart = Nothing

    Public Sub openSpreadSheet(ByVal fname As String, ByVal sName As String)
        ' The file is opened read/write so that edits can be saved back to fname.
        s_document = SpreadsheetDocument.Open(fname, True)
        s_wbPart = s_document.WorkbookPart
        Try
            ' An unknown sheet name makes FirstOrDefault return Nothing, so reading Id throws and
            ' the Catch clears both sheet fields.
            s_WorkSheet = s_wbPart.Workbook.Descendants(Of Sheet)().Where(Function(s) s.Name = sName).FirstOrDefault()
            s_WSPart = s_wbPart.GetPartById(s_WorkSheet.Id)
        Catch
            s_WorkSheet = Nothing
            s_WSPart = Nothing
        End Try
        OpensharedStringPart()
    End Sub

    Private Shared Sub OpensharedStringPart()
        If s_document Is Nothing Then
            Return
        End If

        ' Reuse the first shared string table or add one, so that text writes always have a table
        ' to index into.
        If s_document.WorkbookPart.GetPartsOfType(Of SharedStringTablePart)().Count() > 0 Then
            sharedStringPart = s_document.WorkbookPart.GetPartsOfType(Of SharedStringTablePart)().First()
        Else
            sharedStringPart = s_document.WorkbookPart.AddNewPart(Of SharedStringTablePart)()
        End If
    End Sub

    Public ReadOnly Property WorkSheet() As Sheet
        Get
            Return s_WorkSheet
        End Get
    End Property

    ''' <summary>
    ''' The first index becomes column letters and the second is the row number, so CellData(3, 5)
    ''' means cell C5.
    ''' </summary>
    Default Public Property CellData(i As Integer, j As Integer) As Object
        Get
            Return GetCellValue(i, j)
        End Get
        Set(value As Object)
            SetCellValue(i, j, value)
        End Set
    End Property

    Public Property FileName As String
        Get
            Return _FileName
        End Get
        Set(value As String)
            _FileName = value
        End Set
    End Property

    Public Property SheetName As String
        Get
            Return _SheetName
        End Get
        Set(value As String)
            _SheetName = value
        End Set
    End Property

    Public Sub InsertCellText(ByVal columnName As String, ByVal rowIndex As UInteger, ByVal text As String)
        ' Get the SharedStringTablePart. If it does not exist, create a new one.
        Dim shareStringPart As SharedStringTablePart
        If s_document.WorkbookPart.GetPartsOfType(Of SharedStringTablePart)().Count() > 0 Then
            shareStringPart = s_document.WorkbookPart.GetPartsOfType(Of SharedStringTablePart)().First()
        Else
            shareStringPart = s_document.WorkbookPart.AddNewPart(Of SharedStringTablePart)()
        End If

        ' Insert the text into the SharedStringTablePart.
        Dim index As Integer = InsertSharedStringItem(text)

        ' Insert the cell into the worksheet.
        Dim targetCell As Cell = InsertCellInWorksheet(columnName, rowIndex, -1)

        ' Set the value of the cell.
        targetCell.CellValue = New CellValue(index.ToString())
        ' This saves only the worksheet part; FileSave saves the workbook part.
        targetCell.DataType = New EnumValue(Of CellValues)(CellValues.SharedString)

        ' Save the worksheet.
        s_WSPart.Worksheet.Save()
    End Sub

    ''' <summary>
    ''' This always writes to cell A1 and always returns 0.
    ''' </summary>
    Public Function InsertText(ByVal text As String) As Object
        ' Get the SharedStringTablePart. If it does not exist, create a new one.
        Dim shareStringPart As SharedStringTablePart
        If s_document.WorkbookPart.GetPartsOfType(Of SharedStringTablePart)().Count() > 0 Then
            shareStringPart = s_document.WorkbookPart.GetPartsOfType(Of SharedStringTablePart)().First()
        Else
            shareStringPart = s_document.WorkbookPart.AddNewPart(Of SharedStringTablePart)()
        End If

        ' Insert the text into the SharedStringTablePart.
        Dim index As Integer = InsertSharedStringItem(text)

        ' Insert cell A1 into the worksheet.
        Dim targetCell As Cell = InsertCellInWorksheet("A", 1, -1)

        ' Set the value of cell A1.
        targetCell.CellValue = New CellValue(index.ToString())
        targetCell.DataType = New EnumValue(Of CellValues)(CellValues.SharedString)

        ' Save the worksheet.
        s_WSPart.Worksheet.Save()
        Return 0
    End Function

    ' Given text, creates a SharedStringItem with the specified text 
    ' and inserts it into the SharedStringTablePart. If the item already exists, returns its index.
    Private Shared Function InsertSharedStringItem(ByVal text As String) As Integer
        ' Returns -1 when no spreadsheet has been opened.
        If sharedStringPart Is Nothing Then
            Return -1
        End If

        If sharedStringPart.SharedStringTable Is Nothing Then
            sharedStringPart.SharedStringTable = New SharedStringTable()
        End If

        ' Shared string indexes are positions in the table, counted from zero.
        Dim i As Integer = 0

        ' Iterate through all the items in the SharedStringTable. If the text already exists, return its index.
        For Each item As SharedStringItem In sharedStringPart.SharedStringTable.Elements(Of SharedStringItem)()
            ' This is a linear scan: identical text reuses one entry, so each write costs time in
            ' proportion to the table size.
            If item.InnerText = text Then
                Return i
            End If

            i += 1
        Next

        ' The text does not exist in the part. Create the SharedStringItem and return its index.
        sharedStringPart.SharedStringTable.AppendChild(New SharedStringItem(New DocumentFormat.OpenXml.OpenXmlElement() {New DocumentFormat.OpenXml.Spreadsheet.Text(text)}))

        ' After the loop, i equals the item count, which is the new item's index; with two items
        ' it returns 2.
        Return i
    End Function

    Private Function GetSpreadsheetCell(ByVal columnName As String, ByVal rowIndex As UInteger) As Cell
        Dim cellReference As String = columnName & rowIndex

        Dim wsPart As WorksheetPart = s_wbPart.GetPartById(s_WorkSheet.Id)

        Dim cells As Cell = wsPart.Worksheet.Descendants(Of Cell).Where(Function(c) c.CellReference = cellReference).FirstOrDefault()

        ' A cell element with no child elements, that is no value or formula, is treated as
        ' absent.
        If cells Is Nothing OrElse cells.Count() = 0 Then
            Return Nothing
        End If

        Return cells
    End Function

    Public Function GetCellValue(ByVal RowNo As Integer, ByVal ColNo As Integer) As String
        Dim strColNo As String = Nothing

        'アドレスを計算
        strColNo = n2column(RowNo)

        Dim targetCell = GetSpreadsheetCell(strColNo, ColNo)
        If targetCell IsNot Nothing Then
            ' This is the raw stored text; for a shared-string cell it is the table index, not the
            ' string.
            Return targetCell.CellValue.Text

        Else
            Return Nothing
        End If
    End Function

    Public Sub SetCellValue(ByVal RowNo As Integer, ByVal addressNo As Integer, ByVal strval As Object)
        Dim strColNo As String = Nothing
        Dim strRowNo As String

        'アドレスを計算
        strRowNo = n2column(RowNo)

        SetValue(strRowNo, addressNo, strval)

    End Sub

    Private Shared Sub SetValue(ByVal columnName As String, ByVal rowIndex As Integer, ByVal value As Object)
        ' Nothing is written as an empty shared string, and any type other than String is stored
        ' as a number using its ToString text.
        Dim valType As Type = If(value Is Nothing, GetType(String), value.GetType())
        Dim str As String = ""
        If Not value Is Nothing Then
            str = value.ToString()
        End If

        Dim targetCell = InsertCellInWorksheet(columnName, rowIndex, -1)

        If valType Is GetType(String) Then
            ' Insert the text into the SharedStringTablePart.
            Dim index As Integer = InsertSharedStringItem(str)
            targetCell.CellValue = New CellValue(index.ToString())
            targetCell.DataType = New EnumValue(Of CellValues)(CellValues.SharedString)
        Else
            targetCell.CellValue = New CellValue(str)
            targetCell.DataType = New EnumValue(Of CellValues)(CellValues.Number)
        End If
    End Sub

    ' Given a column name, a row index and a style index, inserts a cell into the worksheet. 
    ' If the cell already exists, returns it. 
    Private Shared Function InsertCellInWorksheet(ByVal columnName As String, ByVal rowIndex As Integer, ByVal styleIndex As Integer) As Cell
        ' Returns Nothing when the sheet was not found or no file is open.
        If s_WSPart Is Nothing Then
            Return Nothing
        End If

        Dim ws As Worksheet = s_WSPart.Worksheet
        Dim sheetDataElem = ws.GetFirstChild(Of SheetData)()
        Dim cellReference As String = columnName + rowIndex.ToString()

        ' If the worksheet does not contain a row with the specified row index, insert one.
        Dim targetRow As Row
        If sheetDataElem.Elements(Of Row)().Where(Function(r) r.RowIndex.Value = rowIndex).Count() <> 0 Then
            targetRow = sheetDataElem.Elements(Of Row)().Where(Function(r) r.RowIndex.Value = rowIndex).First()
        Else
            ' Rows must stay sorted by RowIndex, so the new row goes before the first higher row,
            ' or at the end when refrow stays Nothing.
            Dim refrow As Row = Nothing
            For Each search As Row In sheetDataElem.Elements(Of Row)()
                If search.RowIndex.Value > rowIndex Then
                    refrow = search
                    Exit For
                End If
            Next
            targetRow = New Row()
            targetRow.RowIndex = CUInt(rowIndex)
            sheetDataElem.InsertBefore(targetRow, refrow)
        End If

        ' If there is not a cell with the specified column name, insert one.  
        If targetRow.Elements(Of Cell).Where(Function(c) c.CellReference.Value = columnName + rowIndex.ToString()).Count() > 0 Then
            Return (targetRow.Elements(Of Cell)().Where(Function(c) c.CellReference.Value = cellReference).First())
        Else
            ' Cells must be in sequential order according to CellReference. Determine where to insert the new cell.
            Dim refCell As Cell = Nothing
            For Each curCell As Cell In targetRow.Elements(Of Cell)()
                ' The new cell goes before the first cell whose reference is longer, or of equal
                ' length and greater as a string.
                If curCell.CellReference.Value.Length > cellReference.Length OrElse (curCell.CellReference.Value.Length = cellReference.Length AndAlso String.CompareOrdinal(curCell.CellReference.Value, cellReference) > 0) Then
                    refCell = curCell
                    Exit For
                End If
            Next

            Dim newCell As Cell = New Cell()
            newCell.CellReference = cellReference
            ' A negative styleIndex leaves StyleIndex unset, so the cell keeps the default style.
            If Not (styleIndex < 0) Then
                newCell.StyleIndex = New UInt32Value(CUInt(styleIndex))
            End If
            targetRow.InsertBefore(newCell, refCell)

            Return newCell
        End If
    End Function

    ''' <summary>
    ''' Converts a 1-based column number to letters; &amp;H1A is 26 and &amp;H40 + 1 is "A". For
    ''' example, 26 gives Z, and 28 gives i=1, j=2, so AB. Only 1 to 702 (A to ZZ) map to letters.
    ''' </summary>
    Public Function n2column(ByVal n As Integer) As String
        Dim i As Integer
        Dim j As Integer
        Dim strval As String = ""

        'アドレスを計算
        i = (n - 1) \ &H1A
        j = (n - 1) Mod &H1A + 1
        If i <> 0 Then
            strval = String.Format("{0:c}{1:c}", Chr(&H40 + i), Chr(&H40 + j))
        Else
            strval = String.Format("{0:c}", Chr(&H40 + j))
        End If
        Return strval
    End Function

    Public Sub FileSave()
        s_wbPart.Workbook.Save()
    End Sub

    Public Sub FileClose()
        ' This closes the shared document; open a file again before any further cell access.
        s_document.Close()
    End Sub

End Class
