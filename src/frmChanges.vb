' Shows element IDs, statuses and managed IDs from shared lists in a spreadsheet grid, lets the
' user mark selected rows, and writes the statuses back to model elements. Load fills the sheet.
' The range-selection handler stores the current selection in shared fields, which the mark
' buttons and the click handler then read, so a selection has to happen before those act. While
' RibbonButton4 is checked, selecting or clicking rows selects the matching elements in the active
' document through SelectGoed. The update button walks the data rows inside one transaction, sets
' each element's status and restamps its ID parameter, then empties the shared lists.
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI.Selection
Imports System.Text
Imports System.Windows
Imports System.Runtime.CompilerServices
Imports System.Windows.Media.Animation
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms

Public Class frmChanges
    ''' <summary>
    ''' Names of the parameters looked up on elements, resolved once when the class is first used
    ''' and shared by every instance of the form.
    ''' </summary>
    Public Shared StatusString As String = CSTools.ReturnStatusstring()
    Public Shared IDString As String = CSTools.ReturnIDstring()

    Public Shared Rvtapp As UIApplication
    ''' <summary>
    ''' Last selection recorded by WorkbookView1_RangeSelectionChanged. CurrRow 0 is both the header
    ''' row and the default before any selection, and every handler that reads these fields exits on
    ''' it.
    ''' </summary>
    Public Shared currRange As IRange
    Public Shared CurrRow As Integer
    Public Shared CurrCol As Integer

    Private Sub frmChanges_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Ribbon1.OrbStyle = System.Windows.Forms.RibbonOrbStyle.Office_2010
        ' SelectGoed and the update button read the active document through Rvtapp, so they depend
        ' on this assignment having run.
        Rvtapp = ZALMETIXStatUpdate.gvlf.globalapp

        ' The lock stays held until ReleaseLock at the end of the method, so the view does not
        ' redraw while the sheet is being filled.
        Me.WorkbookView1.GetLock()
        Dim wb As IWorkbook = Me.WorkbookView1.ActiveWorkbook
        wb.Worksheets(0).Name = "Modifications"
        Dim cells As IRange = wb.Worksheets(0).Cells

        cells(0, 0).Value = "ID"
        cells(0, 1).Value = "Status"
        cells(0, 2).Value = "Managed ID"

        ' Row 0 holds the headers, so entry i goes to row i + 1. The status and managed ID columns
        ' take the entries at the same index i from the other two lists.
        Dim uniqueIDlist As List(Of String) = RecordsOffice.strIDs.Distinct.ToList

        If uniqueIDlist.Count > 0 Then
            Dim i As Integer
            For Each c In uniqueIDlist
                cells(1 + i, 0).Value = c
                cells(1 + i, 1).Value = RecordsOffice.strStats(i)
                cells(1 + i, 2).Value = RecordsOffice.strManagedIDs(i)
                i += 1
            Next
        End If

        wb.Worksheets(0).WindowInfo.DisplayHeadings = False
        cells(0, 0).EntireRow.Font.Bold = True
        cells(0, 0).EntireRow.Font.Size = 12
        cells(0, 0).EntireColumn.AutoFit()
        cells(0, 1).EntireColumn.AutoFit()
        cells(0, 2).EntireColumn.AutoFit()

        Me.WorkbookView1.ReleaseLock()
    End Sub

    Private Sub RibbonButton2_Click(sender As Object, e As EventArgs) Handles RibbonButton2.Click
        ' A row count of the selection drives the loop, so selecting rows 3 to 5 writes "Pending"
        ' into column 1 of rows 3, 4 and 5, whichever columns were selected.
        If CurrRow = 0 Then Exit Sub

        Me.WorkbookView1.GetLock()
        Dim wb As IWorkbook = Me.WorkbookView1.ActiveWorkbook
        Dim cells As IRange = wb.ActiveWorksheet.Cells

        Dim r As Integer
        For Each row As IRange In currRange.Rows
            cells(CurrRow + r, 1).Value = "Pending"
            r += 1
        Next

        cells(CurrRow, 4).EntireColumn.AutoFit()
        cells(CurrRow, 5).EntireColumn.AutoFit()

        Me.WorkbookView1.ReleaseLock()
    End Sub

    Private Sub WorkbookView1_RangeSelectionChanged(sender As Object, e As RangeSelectionChangedEventArgs) Handles WorkbookView1.RangeSelectionChanged
        currRange = e.RangeSelection
        CurrRow = e.RangeSelection.Row
        CurrCol = e.RangeSelection.Column

        If CurrRow = 0 Then Exit Sub

        ' RibbonButton4 works as a toggle that makes sheet selections follow through to element
        ' selection in the model.
        If RibbonButton4.Checked = True Then
            Dim newrow As Integer
            Dim idlist As List(Of Integer) = New List(Of Integer)
            Dim i As Integer = CurrRow
            Me.WorkbookView1.GetLock()
            ' Reads column 0 of each selected row; a row whose cell is empty or not a number is
            ' passed over.
            Do Until newrow = currRange.RowCount
                Dim wb As IWorkbook = Me.WorkbookView1.ActiveWorkbook
                Dim cells As IRange = wb.ActiveWorksheet.Cells
                Try
                    Dim newIID As String = cells(i, 0).Value.ToString
                    Dim newIIDint As Integer = CInt(newIID)
                    idlist.Add(newIIDint)
                Catch ex As Exception
                End Try
                newrow += 1
                i += 1
            Loop
            Me.WorkbookView1.ReleaseLock()

            ' A single ID goes to the overload that also brings the element into view. Several IDs
            ' only replace the selection.
            If idlist.Count = 0 Then
                Exit Sub
            ElseIf idlist.Count > 1 Then
                ' bewaar grows one slot per ID in row order, so IDs 12, 40 and 7 become {12, 40,
                ' 7}.
                Dim bewaar As Integer() = Nothing
                Dim x As Integer
                For Each id In idlist
                    ReDim Preserve bewaar(0 To x)
                    bewaar(x) = id
                    x += 1
                Next
                SelectGoed(bewaar)
            Else
                SelectGoed(idlist.Item(0))
            End If

        End If
    End Sub

    ''' <summary>
    ''' Replaces the current selection with one element and shows it. The transaction is committed
    ''' on both paths, and a failure from the selection or show call appears as a message box
    ''' instead of an exception.
    ''' </summary>
    Public Shared Sub SelectGoed(ByVal iid As Integer)
        Dim doc As UIDocument = Rvtapp.ActiveUIDocument
        Dim myT2 As Transaction = Nothing
        myT2 = New Transaction(doc.Document, "Coordination Tool")
        myT2.Start()
        Dim targetElementId As ElementId = New ElementId(iid)
        Dim targetList = New List(Of ElementId)
        targetList.Add(targetElementId)
        Try
            doc.Selection.SetElementIds(targetList)
            doc.ShowElements(targetElementId)
        Catch ex As Exception
            MsgBox("Could not locate the element in the current model.", vbInformation, "ZALMETIX")
            myT2.Commit()
            Exit Sub
        End Try
        myT2.Commit()
    End Sub

    ''' <summary>
    ''' Passes all IDs in a single SetElementIds call, so one failure reports a single message for
    ''' the whole set and nothing is zoomed to.
    ''' </summary>
    Public Shared Sub SelectGoed(ByVal iids() As Integer)
        Dim targetList = New List(Of ElementId)
        Dim doc As UIDocument = Rvtapp.ActiveUIDocument
        Dim myT2 As Transaction = Nothing
        myT2 = New Transaction(doc.Document, "Coordination Tool")
        myT2.Start()
        For Each iid In iids
            Dim targetElementId As ElementId = New ElementId(iid)
            targetList.Add(targetElementId)
        Next
        Try
            doc.Selection.SetElementIds(targetList)
        Catch ex As Exception
            MsgBox("Could not locate the element in the current model.", vbInformation, "ZALMETIX")
            myT2.Commit()
            Exit Sub
        End Try
        myT2.Commit()
    End Sub

    ''' <summary>
    ''' Only the CSTools strings are reset on close. The RecordsOffice lists are cleared by the
    ''' update button and RibbonButton5.
    ''' </summary>
    Private Sub frmChanges_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        CSTools.strIDs = ""
        CSTools.strStatus = ""
    End Sub

    Private Sub RibbonButton3_Click(sender As Object, e As EventArgs) Handles RibbonButton3.Click
        ' Same as the Pending button, except it writes "Ignore".
        If CurrRow = 0 Then Exit Sub

        Me.WorkbookView1.GetLock()
        Dim wb As IWorkbook = Me.WorkbookView1.ActiveWorkbook
        Dim cells As IRange = wb.ActiveWorksheet.Cells

        Dim r As Integer
        For Each row As IRange In currRange.Rows
            cells(CurrRow + r, 1).Value = "Ignore"
            r += 1
        Next

        cells(CurrRow, 4).EntireColumn.AutoFit()
        cells(CurrRow, 5).EntireColumn.AutoFit()

        Me.WorkbookView1.ReleaseLock()
    End Sub

    Private Sub RibbonButton1_Click(sender As Object, e As EventArgs) Handles RibbonButton1.Click
        Me.WorkbookView1.GetLock()

        Dim wb As IWorkbook = Me.WorkbookView1.ActiveWorkbook
        Dim cells As IRange = wb.Worksheets(0).Cells

        Dim myT2 As Transaction = Nothing
        Dim doc As UIDocument = Rvtapp.ActiveUIDocument
        ' Every row's changes are made inside this one transaction, which is committed only after
        ' the loop.
        myT2 = New Transaction(doc.Document, "Coordination Update")
        myT2.Start()

        ' Subtracting 1 skips the header row. For example, a header plus 4 data rows gives i = 1
        ' to 4.
        For i As Integer = 1 To wb.ActiveWorksheet.UsedRange.RowCount - 1
            Dim id As Integer
            Dim stat As String

            ' If the ID cell is empty or not a number, id stays -1 and stat stays Nothing. A later
            ' failure in the element lookup is caught by the second Try, which skips that row.
            id = -1
            stat = Nothing
            Try
                id = Convert.ToInt32(cells(i, 0).Value.ToString)
                ' An empty status cell leaves stat as Nothing, and SetParameterValue then fails on
                ' it. That failure is swallowed, so the status parameter is left unchanged.
                If cells(i, 1).Value Is Nothing Then

                Else
                    stat = cells(i, 1).Value.ToString
                End If
            Catch ex As Exception

            End Try

            Try
                Dim el As Element = doc.Document.GetElement(New ElementId(id))
                Dim els As ParameterSet = el.Parameters
                For Each p As Parameter In els
                    ' An element is only updated when one of its parameters is named StatusString.
                    ' The status and ID writes sit in separate Try blocks, so either can fail
                    ' without stopping the other.
                    If p.Definition.Name = StatusString Then
                        Try
                            Dim paramStat As Parameter = el.LookupParameter(StatusString)
                            SetParameterValue(paramStat, stat)
                        Catch ex As Exception

                        End Try

                        Try
                            Dim paramID As Parameter = el.LookupParameter(IDString)
                            ' Only the part after the first '|' is kept and prefixed with a new
                            ' timestamp, so "x|ABC" becomes "<timestamp>|ABC". The date parts are
                            ' not zero-padded, so month 3 is written as "3". A value with no '|'
                            ' makes tempID(1) throw, and the parameter is left unchanged.
                            Dim tempID As String() = paramID.AsString.Split("|"c)
                            Dim newID As String = DateTime.Now.Year & "/" & DateTime.Now.Month & "/" & DateTime.Now.Day & " - " & DateTime.Now.Hour & ":" & DateTime.Now.Minute & ":" & DateTime.Now.Second & " - (" & DateTime.Now.Millisecond & ")"
                            SetParameterValue(paramID, newID & "|" & tempID(1))
                        Catch ex As Exception

                        End Try
                    End If
                Next
            Catch ex As Exception

            End Try
        Next i

        Me.WorkbookView1.ReleaseLock()

        ' Clearing the shared lists means the next load of this form shows only the header row.
        RecordsOffice.strIDs.Clear()
        RecordsOffice.strStats.Clear()
        RecordsOffice.strManagedIDs.Clear()

        myT2.Commit()
    End Sub

    ''' <summary>
    ''' For a string value, SetValueString is tried first. If it returns False, the code falls back
    ''' to converting by storage type. A Nothing value throws on GetType, and any failure is
    ''' rethrown as a generic exception that drops the original one.
    ''' </summary>
    Public Shared Sub SetParameterValue(p As Parameter, ByVal value As Object)

        Try
            If value.GetType().Equals(GetType(String)) Then
                If p.SetValueString(TryCast(value, String)) Then
                    Return
                End If
            End If

            ' A storage type not listed here, such as None, leaves the parameter untouched without
            ' an error.
            Select Case p.StorageType
                Case StorageType.[Double]
                    If value.GetType().Equals(GetType(String)) Then
                        ' Double.Parse and Int32.Parse use the current culture, so the decimal
                        ' separator follows the machine settings.
                        p.[Set](Double.Parse(TryCast(value, String)))
                    Else
                        p.[Set](Convert.ToDouble(value))
                    End If
                    Exit Select
                Case StorageType.Integer
                    If value.GetType().Equals(GetType(String)) Then
                        p.[Set](Int32.Parse(TryCast(value, String)))
                    Else
                        p.[Set](Convert.ToInt32(value))
                    End If
                    Exit Select
                Case StorageType.ElementId
                    If value.GetType().Equals(GetType(ElementId)) Then
                        p.[Set](TryCast(value, ElementId))
                    ElseIf value.GetType().Equals(GetType(String)) Then
                        p.[Set](New ElementId(Int32.Parse(TryCast(value, String))))
                    Else
                        p.[Set](New ElementId(Convert.ToInt32(value)))
                    End If
                    Exit Select
                Case StorageType.String
                    p.[Set](value.ToString())
                    Exit Select
            End Select
        Catch
            Throw New Exception("Invalid Value Input!")
        End Try
    End Sub

    ''' <summary>
    ''' Empties the shared lists without changing the rows already shown in the sheet.
    ''' </summary>
    Private Sub RibbonButton5_Click(sender As Object, e As EventArgs) Handles RibbonButton5.Click
        RecordsOffice.strIDs.Clear()
        RecordsOffice.strStats.Clear()
        RecordsOffice.strManagedIDs.Clear()
    End Sub

    ''' <summary>
    ''' Repeats the selection-follow logic with the range stored by RangeSelectionChanged. Clicking
    ''' an already selected range therefore selects its elements again, even though the
    ''' selection-changed event does not fire.
    ''' </summary>
    Private Sub WorkbookView1_Click(sender As Object, e As EventArgs) Handles WorkbookView1.Click
        If CurrRow = 0 Then Exit Sub

        If RibbonButton4.Checked = True Then
            Dim newrow As Integer
            Dim idlist As List(Of Integer) = New List(Of Integer)
            Dim i As Integer = CurrRow
            Me.WorkbookView1.GetLock()
            Do Until newrow = currRange.RowCount
                Dim wb As IWorkbook = Me.WorkbookView1.ActiveWorkbook
                Dim cells As IRange = wb.ActiveWorksheet.Cells
                Try
                    Dim newIID As String = cells(i, 0).Value.ToString
                    Dim newIIDint As Integer = CInt(newIID)
                    idlist.Add(newIIDint)
                Catch ex As Exception
                End Try
                newrow += 1
                i += 1
            Loop
            Me.WorkbookView1.ReleaseLock()

            If idlist.Count = 0 Then
                Exit Sub
            ElseIf idlist.Count > 1 Then
                Dim bewaar As Integer() = Nothing
                Dim x As Integer
                For Each id In idlist
                    ReDim Preserve bewaar(0 To x)
                    bewaar(x) = id
                    x += 1
                Next
                SelectGoed(bewaar)
            Else
                SelectGoed(idlist.Item(0))
            End If

        End If
    End Sub
End Class
