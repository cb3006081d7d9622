' Stand-in for Microsoft Excel, which Form1 drives through CreateObject("Excel.Application") and the
' types of Microsoft.Office.Interop.Excel. There is no Excel or COM here: these classes do the same
' work for the members Form1 calls, with NPOI for .xls and .xlsx, and for .csv as Excel on a Japanese
' system opens it (Shift_JIS unless the file starts with a UTF-8 byte-order mark; numbers and
' year/month/day dates become values, all else stays text).
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlCellType
        xlCellTypeLastCell = 11
    End Enum

    <ProgId("Excel.Application")>
    Public Class Application
        Public Property Visible As Boolean
        Public ReadOnly Property Workbooks As New Workbooks()

        Public Sub Quit()
        End Sub
    End Class

    Public Class Workbooks
        ''' <summary>Throws when the file is not there, as Excel does.</summary>
        Public Function Open(Filename As String) As Workbook
            Return New Workbook(Filename)
        End Function
    End Class

    Public Class Workbook
        Private book As IWorkbook
        Private dateStyleCache As ICellStyle

        Friend Sub New(path As String)
            If path.EndsWith(".csv", StringComparison.OrdinalIgnoreCase) Then
                ReadCsv(path)
            Else
                book = WorkbookFactory.Create(New MemoryStream(File.ReadAllBytes(path)))
            End If
        End Sub

        Public ReadOnly Property Worksheets(Index As Integer) As Worksheet
            Get
                Return New Worksheet(Me, book.GetSheetAt(Index - 1))
            End Get
        End Property

        ''' <summary>Writes the workbook, with the values it holds now, in its own format.</summary>
        Public Sub SaveAs(Filename As String)
            Using stream As New FileStream(Filename, FileMode.Create)
                book.Write(stream)
            End Using
        End Sub

        ''' <summary>Form1 always closes without saving.</summary>
        Public Sub Close(SaveChanges As Boolean)
            book.Close()
        End Sub

        Friend ReadOnly Property DateStyle As ICellStyle
            Get
                If dateStyleCache Is Nothing Then
                    dateStyleCache = book.CreateCellStyle()
                    dateStyleCache.DataFormat = book.CreateDataFormat().GetFormat("yyyy/m/d")
                End If
                Return dateStyleCache
            End Get
        End Property

        Private Sub ReadCsv(path As String)
            Dim bytes = File.ReadAllBytes(path)
            Dim text As String
            If bytes.Length >= 3 AndAlso bytes(0) = &HEF AndAlso bytes(1) = &HBB AndAlso bytes(2) = &HBF Then
                text = Encoding.UTF8.GetString(bytes, 3, bytes.Length - 3)
            Else
                text = Encoding.GetEncoding(932).GetString(bytes)
            End If
            book = New HSSFWorkbook()
            Dim cells = New Worksheet(Me, book.CreateSheet()).Cells
            Dim row = 1, column = 1, quoted = False, i = 0
            Dim field As New StringBuilder()
            Do While i < text.Length
                Dim c = text(i)
                i += 1
                If c = """"c AndAlso quoted AndAlso i < text.Length AndAlso text(i) = """"c Then
                    ' A doubled quote inside quotes stands for one quote.
                    field.Append(c)
                    i += 1
                ElseIf c = """"c Then
                    quoted = Not quoted
                ElseIf quoted OrElse (c <> ","c AndAlso c <> ControlChars.Cr AndAlso c <> ControlChars.Lf) Then
                    field.Append(c)
                ElseIf Not (c = ControlChars.Lf AndAlso i > 1 AndAlso text(i - 2) = ControlChars.Cr) Then
                    cells(row, column).Value = field.ToString()
                    field.Clear()
                    If c = ","c Then column += 1 Else row += 1 : column = 1
                End If
            Loop
            cells(row, column).Value = field.ToString()
        End Sub
    End Class

    Public Class Worksheet
        Friend ReadOnly Book As Workbook
        Friend ReadOnly Sheet As ISheet

        Friend Sub New(book As Workbook, sheet As ISheet)
            Me.Book = book
            Me.Sheet = sheet
        End Sub

        Public Sub Activate()
        End Sub

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1)
            End Get
        End Property
    End Class

    Public Class Range
        Private Shared ReadOnly NumberPattern As New Regex("^[+-]?(\d{1,3}(,\d{3})+|\d+)(\.\d+)?$")
        Private Shared ReadOnly DatePattern As New Regex("^\d{4}/\d{1,2}/\d{1,2}$")
        Private ReadOnly owner As Worksheet
        Private ReadOnly column As Integer

        Public ReadOnly Property Row As Integer

        Friend Sub New(owner As Worksheet, row As Integer, column As Integer)
            Me.owner = owner
            Me.Row = row
            Me.column = column
        End Sub

        Default Public ReadOnly Property Cells(RowIndex As Integer, ColumnIndex As Integer) As Range
            Get
                Return New Range(owner, Row + RowIndex - 1, column + ColumnIndex - 1)
            End Get
        End Property

        ''' <summary>xlCellTypeLastCell: the last used row and the last used column.</summary>
        Public Function SpecialCells(Type As XlCellType) As Range
            Dim lastColumn = 1
            For Each used As IRow In owner.Sheet
                lastColumn = Math.Max(lastColumn, used.LastCellNum)
            Next
            Return New Range(owner, owner.Sheet.LastRowNum + 1, lastColumn)
        End Function

        ''' <summary>
        ''' A number reads back as Double, a date-formatted number as Date, text as String and an
        ''' empty cell as Nothing. Text that is written is taken as Excel takes typed text.
        ''' </summary>
        Public Property Value As Object
            Get
                Dim cell = owner.Sheet.GetRow(Row - 1)?.GetCell(column - 1)
                If cell Is Nothing Then Return Nothing
                Select Case If(cell.CellType = CellType.Formula, cell.CachedFormulaResultType, cell.CellType)
                    Case CellType.Numeric
                        If DateUtil.IsCellDateFormatted(cell) Then Return cell.DateCellValue
                        Return cell.NumericCellValue
                    Case CellType.String
                        Return cell.StringCellValue
                End Select
                Return Nothing
            End Get
            Set(value As Object)
                If TypeOf value Is String Then value = Typed(value)
                Dim line = owner.Sheet.GetRow(Row - 1)
                Dim cell = line?.GetCell(column - 1)
                If value Is Nothing Then
                    If cell IsNot Nothing Then line.RemoveCell(cell)
                    Return
                End If
                If line Is Nothing Then line = owner.Sheet.CreateRow(Row - 1)
                If cell Is Nothing Then cell = line.CreateCell(column - 1)
                If TypeOf value Is Date Then
                    cell.SetCellValue(CDate(value))
                    cell.CellStyle = owner.Book.DateStyle
                ElseIf TypeOf value Is String Then
                    cell.SetCellValue(CStr(value))
                Else
                    cell.SetCellValue(CDbl(value))
                End If
            End Set
        End Property

        Private Shared Function Typed(text As String) As Object
            If text = "" Then Return Nothing
            If NumberPattern.IsMatch(text) Then Return Double.Parse(text, NumberStyles.Number, CultureInfo.InvariantCulture)
            Dim day As Date
            If DatePattern.IsMatch(text) AndAlso Date.TryParseExact(text, "yyyy/M/d", CultureInfo.InvariantCulture, DateTimeStyles.None, day) Then Return day
            Return text
        End Function
    End Class

End Namespace
