' Stand-in for the SpreadsheetGear WinForms controls: WorkbookView shows the active sheet of a
' workbook set as an editable grid with a tab per sheet; FormulaBar is a plain control.
Imports System.Threading

Namespace SpreadsheetGear.Windows.Forms

    Public Class RangeSelectionChangedEventArgs
        Inherits EventArgs
        Public ReadOnly Property RangeSelection As IRange

        Public Sub New(rangeSelection As IRange)
            Me.RangeSelection = rangeSelection
        End Sub
    End Class

    Public Class ActiveTabChangedEventArgs
        Inherits EventArgs
        Public ReadOnly Property Sheet As IWorksheet

        Public Sub New(sheet As IWorksheet)
            Me.Sheet = sheet
        End Sub
    End Class

    ''' <summary>
    ''' An empty control in this stub: it neither shows nor edits the active cell, as the library's
    ''' formula bar does.
    ''' </summary>
    Public Class FormulaBar
        Inherits UserControl
    End Class

    Public Class WorkbookView
        Inherits UserControl
        Public Event RangeSelectionChanged As EventHandler(Of RangeSelectionChangedEventArgs)
        Public Event ActiveTabChanged As EventHandler(Of ActiveTabChangedEventArgs)
        Public ReadOnly Property ActiveWorkbookSet As IWorkbookSet = New WorkbookSet
        Public Property WorkbookSetState As String
        Private ReadOnly grid As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False,
            .AllowUserToDeleteRows = False, .AllowUserToResizeRows = False, .BackgroundColor = Color.White}
        Private ReadOnly tabs As New TabControl With {.Dock = DockStyle.Bottom, .Height = 24, .Alignment = TabAlignment.Bottom}
        Private book As IWorkbook
        Private locks As Integer
        Private drawing As Boolean
        Private pressed, changedWhilePressed As Boolean
        Private shownSheet As IWorksheet

        Public Sub New()
            book = ActiveWorkbookSet.Workbooks.Add()
            Controls.Add(grid)
            Controls.Add(tabs)
            AddHandler grid.CellStateChanged, AddressOf GridSelectionChanged
            AddHandler grid.CellValueChanged, AddressOf GridCellValueChanged
            AddHandler grid.MouseDown, Sub() pressed = True
            AddHandler grid.KeyDown, Sub() pressed = True
            AddHandler grid.Click, Sub()
                                       Released()
                                       OnClick(EventArgs.Empty)
                                   End Sub
            AddHandler grid.MouseUp, Sub() Released()
            AddHandler grid.KeyUp, Sub() Released()
            AddHandler tabs.SelectedIndexChanged, AddressOf TabChosen
            Redraw()
        End Sub

        ''' <summary>
        ''' Takes the workbook set's lock; it is re-entrant, and the view redraws when the last lock
        ''' is released.
        ''' </summary>
        Public Sub GetLock()
            Monitor.Enter(ActiveWorkbookSet)
            locks += 1
        End Sub

        Public Sub ReleaseLock()
            locks -= 1
            Monitor.Exit(ActiveWorkbookSet)
            If locks = 0 Then Redraw()
        End Sub

        Public Property ActiveWorkbook As IWorkbook
            Get
                If Not ActiveWorkbookSet.Workbooks.Contains(book) Then book = ActiveWorkbookSet.Workbooks.FirstOrDefault
                Return book
            End Get
            Set(value As IWorkbook)
                book = value
                If locks = 0 Then Redraw()
            End Set
        End Property

        Public Property ActiveWorksheet As IWorksheet
            Get
                Return ActiveWorkbook?.ActiveWorksheet
            End Get
            Set(value As IWorksheet)
                value.Workbook.ActiveWorksheet = value
                ActiveWorkbook = value.Workbook
            End Set
        End Property

        ''' <summary>
        ''' Shows the active sheet's used cells with room around them, and a tab per sheet. The
        ''' selection stays while the same sheet is shown.
        ''' </summary>
        Private Sub Redraw()
            drawing = True
            tabs.TabPages.Clear()
            Dim sheet = CType(ActiveWorksheet, Worksheet)
            If sheet IsNot Nothing Then
                For Each s In ActiveWorkbook.Worksheets
                    tabs.TabPages.Add(s.Name)
                Next
                tabs.SelectedIndex = ActiveWorkbook.Worksheets.IndexOf(sheet)
                Dim used = sheet.UsedRange
                ' Only the used area plus one more row and column is built, with at least 26
                ' columns and 50 rows, unlike the library's view, which scrolls over the whole
                ' sheet.
                grid.ColumnCount = Math.Max(26, used.Column + used.ColumnCount + 1)
                grid.RowCount = Math.Max(50, used.Row + used.RowCount + 1)
                grid.RowHeadersVisible = sheet.WindowInfo.DisplayHeadings
                grid.ColumnHeadersVisible = sheet.WindowInfo.DisplayHeadings
                grid.GridColor = If(sheet.WindowInfo.DisplayGridlines, Color.LightGray, Color.White)
                For r = 0 To grid.RowCount - 1
                    grid.Rows(r).HeaderCell.Value = (r + 1).ToString
                    Dim rowFont As Font = Nothing
                    grid.Rows(r).DefaultCellStyle.Font = If(sheet.RowFonts.TryGetValue(r, rowFont),
                        New Drawing.Font(grid.Font.FontFamily, CSng(rowFont.Size), If(rowFont.Bold, FontStyle.Bold, FontStyle.Regular)), Nothing)
                    For c = 0 To grid.ColumnCount - 1
                        grid(c, r).Value = sheet.Cells(r, c).Value
                    Next
                Next
                For c = 0 To grid.ColumnCount - 1
                    Dim column = c
                    grid.Columns(c).HeaderText = Workbook.ColumnName(c)
                    grid.Columns(c).SortMode = DataGridViewColumnSortMode.NotSortable
                    grid.Columns(c).Width = If(sheet.FittedColumns.Contains(c), Enumerable.Range(0, grid.RowCount).Max(
                        Function(r) TextRenderer.MeasureText(CStr(grid(column, r).Value), grid(column, r).InheritedStyle.Font).Width + 12), 100)
                Next
            End If
            If sheet IsNot shownSheet Then grid.ClearSelection()
            shownSheet = sheet
            drawing = False
        End Sub

        ''' <summary>
        ''' A cell selected in code raises RangeSelectionChanged at once; a click or key changes the
        ''' cells one at a time (Mono reports a deselection as a change to None), so the change is
        ''' raised once, when the button or key is released.
        ''' </summary>
        Private Sub GridSelectionChanged(sender As Object, e As DataGridViewCellStateChangedEventArgs)
            If drawing OrElse (e.StateChanged <> DataGridViewElementStates.Selected AndAlso Not pressed) Then Return
            If pressed Then
                changedWhilePressed = True
            Else
                RaiseRangeSelectionChanged()
            End If
        End Sub

        Private Sub Released()
            pressed = False
            If Not changedWhilePressed Then Return
            changedWhilePressed = False
            RaiseRangeSelectionChanged()
        End Sub

        ''' <summary>
        ''' Raises RangeSelectionChanged with the rectangle around the selected cells.
        ''' </summary>
        Private Sub RaiseRangeSelectionChanged()
            If grid.SelectedCells.Count = 0 Then Return
            Dim selected = grid.SelectedCells.Cast(Of DataGridViewCell)()
            Dim top = selected.Min(Function(c) c.RowIndex), left = selected.Min(Function(c) c.ColumnIndex)
            Dim area As New Range(ActiveWorksheet, top, left,
                selected.Max(Function(c) c.RowIndex) - top + 1, selected.Max(Function(c) c.ColumnIndex) - left + 1)
            RaiseEvent RangeSelectionChanged(Me, New RangeSelectionChangedEventArgs(area))
        End Sub

        ''' <summary>
        ''' A typed value goes into the cell: a number as Double, else the text.
        ''' </summary>
        Private Sub GridCellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
            If drawing Then Return
            Dim value = grid(e.ColumnIndex, e.RowIndex).Value
            Dim number As Double
            ' Text starting with "=" is kept as plain text in this stub, whereas the library's
            ' view turns it into a formula and calculates it.
            If Double.TryParse(CStr(value), number) Then value = number
            ActiveWorksheet.Cells(e.RowIndex, e.ColumnIndex).Value = value
        End Sub

        Private Sub TabChosen(sender As Object, e As EventArgs)
            If drawing OrElse tabs.SelectedIndex < 0 Then Return
            ActiveWorksheet = ActiveWorkbook.Worksheets(tabs.SelectedIndex)
            RaiseEvent ActiveTabChanged(Me, New ActiveTabChangedEventArgs(ActiveWorksheet))
        End Sub
    End Class

End Namespace
