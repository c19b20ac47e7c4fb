' Stand-in for the SpreadsheetGear workbook component: workbook sets, workbooks, worksheets and
' zero-based cell ranges held in memory; SaveAs writes a real .xlsx and Open reads .xlsx and .csv,
' both through MiniExcel.
Imports MiniExcelLibs

Namespace SpreadsheetGear

    Public Enum FileFormat
        OpenXMLWorkbook
    End Enum

    Public Interface IWorkbookSet
        ReadOnly Property Workbooks As Workbooks
    End Interface

    Public Interface IWorkbook
        Property Name As String
        ReadOnly Property Worksheets As Worksheets
        Property ActiveWorksheet As IWorksheet
        Sub SaveAs(filename As String, fileFormat As FileFormat)
        Sub Close()
    End Interface

    Public Interface IWorksheet
        Property Name As String
        ReadOnly Property Workbook As IWorkbook
        ReadOnly Property Cells As IRange
        ReadOnly Property UsedRange As IRange
        ReadOnly Property WindowInfo As WindowInfo
    End Interface

    Public Interface IRange
        Inherits IEnumerable
        Default ReadOnly Property Item(row As Integer, column As Integer) As IRange
        Property Value As Object
        ReadOnly Property Row As Integer
        ReadOnly Property Column As Integer
        ReadOnly Property RowCount As Integer
        ReadOnly Property ColumnCount As Integer
        ReadOnly Property Rows As IRange
        ReadOnly Property EntireColumn As IRange
        ReadOnly Property EntireRow As IRange
        ReadOnly Property Font As Font
        Sub AutoFit()
    End Interface

    Friend Class WorkbookSet
        Implements IWorkbookSet
        Public ReadOnly Property Workbooks As New Workbooks(Me) Implements IWorkbookSet.Workbooks
    End Class

    ''' <summary>
    ''' The workbooks of a set, by zero-based index or by name. New ones are Book1, Book2 and so on.
    ''' </summary>
    Public Class Workbooks
        Inherits ObjectModel.Collection(Of IWorkbook)
        Private ReadOnly owner As IWorkbookSet
        Private created As Integer

        Friend Sub New(owner As IWorkbookSet)
            Me.owner = owner
        End Sub

        Default Public Overloads ReadOnly Property Item(name As String) As IWorkbook
            Get
                Return Me.FirstOrDefault(Function(b) b.Name = name)
            End Get
        End Property

        Public Overloads Function Add() As IWorkbook
            created += 1
            Dim book As New Workbook(owner, "Book" & created)
            book.Worksheets.Add()
            MyBase.Add(book)
            Return book
        End Function

        ''' <summary>
        ''' Opens a .xlsx (every sheet) or a .csv file as a workbook named after the file.
        ''' </summary>
        Public Function Open(filename As String) As IWorkbook
            Dim file = Workbook.LocalPath(filename)
            Dim book As New Workbook(owner, Path.GetFileName(file))
            Dim csv = Path.GetExtension(file).Equals(".csv", StringComparison.OrdinalIgnoreCase)
            Dim names = If(csv, {Path.GetFileNameWithoutExtension(file)}.ToList, MiniExcel.GetSheetNames(file))
            For Each name In names
                Dim sheet = book.Worksheets.Add()
                sheet.Name = name
                Dim rows = If(csv, MiniExcel.Query(file, excelType:=ExcelType.CSV), MiniExcel.Query(file, sheetName:=name))
                Dim r = 0
                For Each row As IDictionary(Of String, Object) In rows
                    For Each cell In row.Where(Function(c) c.Value IsNot Nothing)
                        Dim number As Double
                        Dim value = cell.Value
                        If csv AndAlso Double.TryParse(CStr(value), NumberStyles.Float, CultureInfo.InvariantCulture, number) Then value = number
                        sheet.Cells(r, Workbook.ColumnIndex(cell.Key)).Value = value
                    Next
                    r += 1
                Next
            Next
            MyBase.Add(book)
            Return book
        End Function
    End Class

    Friend Class Workbook
        Implements IWorkbook
        Public Property Name As String Implements IWorkbook.Name
        Private ReadOnly owner As IWorkbookSet
        Public ReadOnly Property Worksheets As Worksheets Implements IWorkbook.Worksheets
        Private active As IWorksheet

        Public Sub New(owner As IWorkbookSet, name As String)
            Me.owner = owner
            Me.Name = name
            Worksheets = New Worksheets(Me)
        End Sub

        Public Property ActiveWorksheet As IWorksheet Implements IWorkbook.ActiveWorksheet
            Get
                If Not Worksheets.Contains(active) Then active = Worksheets.FirstOrDefault
                Return active
            End Get
            Set(value As IWorksheet)
                active = value
            End Set
        End Property

        ''' <summary>
        ''' Writes every sheet to a .xlsx file, and the workbook takes the file's name. '\' and '/'
        ''' both separate folders, as on Windows.
        ''' </summary>
        Public Sub SaveAs(filename As String, fileFormat As FileFormat) Implements IWorkbook.SaveAs
            Dim file = LocalPath(filename)
            Dim sheets As New Dictionary(Of String, Object)
            For Each sheet As Worksheet In Worksheets
                Dim used = sheet.UsedRange
                ' Only cell values are written, so row fonts, fitted columns and WindowInfo are
                ' lost on save in this stub, while the library keeps a workbook's formatting in
                ' the .xlsx it writes.
                Dim columns = Enumerable.Range(0, used.Column + used.ColumnCount).Select(AddressOf ColumnName).ToList
                sheets(sheet.Name) = Enumerable.Range(0, used.Row + used.RowCount).Select(
                    Function(r) columns.Select(Function(c, i) New KeyValuePair(Of String, Object)(c, sheet.Cells(r, i).Value)).
                        ToDictionary(Function(kv) kv.Key, Function(kv) kv.Value)).ToList
            Next
            MiniExcel.SaveAs(file, sheets, printHeader:=False, overwriteFile:=True)
            Name = Path.GetFileName(file)
        End Sub

        Public Sub Close() Implements IWorkbook.Close
            owner.Workbooks.Remove(Me)
        End Sub

        Friend Shared Function LocalPath(filename As String) As String
            Return filename.Replace("\"c, Path.DirectorySeparatorChar).Replace("/"c, Path.DirectorySeparatorChar)
        End Function

        Friend Shared Function ColumnName(index As Integer) As String
            Return If(index >= 26, ColumnName(index \ 26 - 1), "") & ChrW(AscW("A"c) + index Mod 26)
        End Function

        Friend Shared Function ColumnIndex(name As String) As Integer
            Return name.Aggregate(0, Function(n, ch) n * 26 + AscW(ch) - AscW("A"c) + 1) - 1
        End Function
    End Class

    ''' <summary>
    ''' The sheets of a workbook, by zero-based index or by name. Add appends Sheet1, Sheet2 and so on.
    ''' </summary>
    Public Class Worksheets
        Inherits ObjectModel.Collection(Of IWorksheet)
        Private ReadOnly owner As IWorkbook
        Private created As Integer

        Friend Sub New(owner As IWorkbook)
            Me.owner = owner
        End Sub

        Default Public Overloads ReadOnly Property Item(name As String) As IWorksheet
            Get
                Return Me.FirstOrDefault(Function(s) s.Name = name)
            End Get
        End Property

        Public Overloads Function Add() As IWorksheet
            created += 1
            Dim sheet As New Worksheet(owner, "Sheet" & created)
            MyBase.Add(sheet)
            Return sheet
        End Function
    End Class

    Public Class WindowInfo
        Public Property DisplayHeadings As Boolean = True
        Public Property DisplayGridlines As Boolean = True
    End Class

    Public Class Font
        Public Property Bold As Boolean
        Public Property Size As Double = 10
    End Class

    Friend Class Worksheet
        Implements IWorksheet
        Public Property Name As String Implements IWorksheet.Name
        Public ReadOnly Property Workbook As IWorkbook Implements IWorksheet.Workbook
        Public ReadOnly Property WindowInfo As New WindowInfo Implements IWorksheet.WindowInfo
        Friend ReadOnly Values As New Dictionary(Of Long, Object)
        Friend ReadOnly RowFonts As New Dictionary(Of Integer, Font)
        Friend ReadOnly FittedColumns As New HashSet(Of Integer)
        Friend Const MaxRows As Integer = 1048576, MaxColumns As Integer = 16384

        Public Sub New(owner As IWorkbook, name As String)
            Workbook = owner
            Me.Name = name
        End Sub

        Public ReadOnly Property Cells As IRange Implements IWorksheet.Cells
            Get
                Return New Range(Me, 0, 0, MaxRows, MaxColumns)
            End Get
        End Property

        ''' <summary>
        ''' The rectangle from the first to the last filled cell; A1 on an empty sheet.
        ''' </summary>
        Public ReadOnly Property UsedRange As IRange Implements IWorksheet.UsedRange
            Get
                If Values.Count = 0 Then Return New Range(Me, 0, 0, 1, 1)
                Dim rows = Values.Keys.Select(Function(k) CInt(k \ MaxColumns)), cols = Values.Keys.Select(Function(k) CInt(k Mod MaxColumns))
                Return New Range(Me, rows.Min, cols.Min, rows.Max - rows.Min + 1, cols.Max - cols.Min + 1)
            End Get
        End Property
    End Class

    Friend Class Range
        Implements IRange
        Private ReadOnly sheet As Worksheet
        Private ReadOnly byRows As Boolean
        Public ReadOnly Property Row As Integer Implements IRange.Row
        Public ReadOnly Property Column As Integer Implements IRange.Column
        Public ReadOnly Property RowCount As Integer Implements IRange.RowCount
        Public ReadOnly Property ColumnCount As Integer Implements IRange.ColumnCount

        Public Sub New(sheet As Worksheet, row As Integer, column As Integer, rowCount As Integer, columnCount As Integer, Optional byRows As Boolean = False)
            Me.sheet = sheet
            Me.Row = row
            Me.Column = column
            Me.RowCount = rowCount
            Me.ColumnCount = columnCount
            Me.byRows = byRows
        End Sub

        Default Public ReadOnly Property Item(row As Integer, column As Integer) As IRange Implements IRange.Item
            Get
                Return New Range(sheet, Me.Row + row, Me.Column + column, 1, 1)
            End Get
        End Property

        ''' <summary>
        ''' The top left cell's value, Nothing when it is empty. Setting fills every cell of the
        ''' range: numbers are kept as Double, and Nothing or "" empties the cells.
        ''' </summary>
        Public Property Value As Object Implements IRange.Value
            Get
                ' Only the top left value comes back, even for a range of many cells, where the
                ' library returns a two-dimensional array of the values.
                Dim v As Object = Nothing
                sheet.Values.TryGetValue(CLng(Row) * SpreadsheetGear.Worksheet.MaxColumns + Column, v)
                Return v
            End Get
            Set(value As Object)
                If TypeOf value Is Integer OrElse TypeOf value Is Long OrElse TypeOf value Is Single OrElse TypeOf value Is Decimal Then value = CDbl(value)
                For r = Row To Row + RowCount - 1
                    For c = Column To Column + ColumnCount - 1
                        Dim key = CLng(r) * SpreadsheetGear.Worksheet.MaxColumns + c
                        If value Is Nothing OrElse value.Equals("") Then sheet.Values.Remove(key) Else sheet.Values(key) = value
                    Next
                Next
            End Set
        End Property

        Public ReadOnly Property Rows As IRange Implements IRange.Rows
            Get
                Return New Range(sheet, Row, Column, RowCount, ColumnCount, True)
            End Get
        End Property

        Public ReadOnly Property EntireColumn As IRange Implements IRange.EntireColumn
            Get
                Return New Range(sheet, 0, Column, SpreadsheetGear.Worksheet.MaxRows, ColumnCount)
            End Get
        End Property

        Public ReadOnly Property EntireRow As IRange Implements IRange.EntireRow
            Get
                Return New Range(sheet, Row, 0, RowCount, SpreadsheetGear.Worksheet.MaxColumns)
            End Get
        End Property

        ''' <summary>
        ''' The font of the range's first row.
        ''' </summary>
        Public ReadOnly Property Font As Font Implements IRange.Font
            Get
                ' Fonts are kept per row, so every range that starts on the same row shares one
                ' Font in this stub, whereas the library gives each range the formatting of its
                ' own cells.
                If Not sheet.RowFonts.ContainsKey(Row) Then sheet.RowFonts(Row) = New Font
                Return sheet.RowFonts(Row)
            End Get
        End Property

        ''' <summary>
        ''' Marks the range's columns to be sized to their contents in the view.
        ''' </summary>
        Public Sub AutoFit() Implements IRange.AutoFit
            sheet.FittedColumns.Add(Column)
        End Sub

        ''' <summary>
        ''' One range per row for Rows, else one per cell.
        ''' </summary>
        Public Iterator Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            For r = 0 To RowCount - 1
                If byRows Then
                    Yield New Range(sheet, Row + r, Column, 1, ColumnCount)
                Else
                    For c = 0 To ColumnCount - 1
                        Yield Item(r, c)
                    Next
                End If
            Next
        End Function
    End Class

End Namespace
