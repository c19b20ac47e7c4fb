' Fills the spreadsheet in the form with one sheet per Revit element category, and turns
' spreadsheet IDs back into a Revit selection. CreateNewSheet adds a worksheet and writes a bold
' header row whose columns depend on the sheet name. ExtractToSheet then writes single values into
' that sheet by name and zero-based row and column. Both methods hold the view's lock while they
' touch the workbook. The two SelectGoed overloads read the shared IDMode, ActiveSheetName,
' IDString and Rvtapp to turn integer IDs into ElementIds and set the current selection inside a
' transaction.
Imports Autodesk.Revit.UI
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing
Imports Autodesk.Revit.DB

Partial Public Class frmCoordination
    Inherits System.Windows.Forms.Form

    Private WithEvents FormulaBar1 As SpreadsheetGear.Windows.Forms.FormulaBar
    Private WithEvents WorkbookView1 As SpreadsheetGear.Windows.Forms.WorkbookView

    ''' <summary>
    ''' Writes data as text into cell (row, col) of the sheet named Sheet and always returns True.
    ''' Row and column are zero-based, so row 0 is the header row from CreateNewSheet.
    ''' </summary>
    Public Function ExtractToSheet(Sheet As String, row As Integer, col As Integer, data As String) As Boolean
        ' Access to the active workbook happens between GetLock and ReleaseLock, as
        ' SpreadsheetGear requires when code changes a workbook shown in a WorkbookView.
        WorkbookView1.GetLock()
        Dim wb As SpreadsheetGear.IWorkbook = WorkbookView1.ActiveWorkbook
        Dim cells As SpreadsheetGear.IRange = wb.Worksheets(Sheet).Cells
        cells(row, col).Value = data
        ' Fitting the column after every write lets it grow to the widest value written so far.
        cells(row, col).EntireColumn.AutoFit()
        WorkbookView1.ReleaseLock()
        Return True
    End Function

    ''' <summary>
    ''' Adds a worksheet named SheetName and writes the header row that matches that name. Any other
    ''' name gets an empty sheet. Always returns True.
    ''' </summary>
    Public Function CreateNewSheet(SheetName As String) As Boolean
        WorkbookView1.GetLock()
        Dim wb As SpreadsheetGear.IWorkbook = WorkbookView1.ActiveWorkbook
        ' The count is read before Add so that it becomes the zero-based index of the appended
        ' sheet. For example, with 3 sheets num is 3, and Worksheets(3) is the new one.
        Dim num As Integer = wb.Worksheets.Count
        wb.Worksheets.Add()
        wb.Worksheets(num).Name = SheetName
        ' Turns off the row and column headings for the new sheet only.
        wb.Worksheets(num).WindowInfo.DisplayHeadings = False
        ' After the rename, the sheet can be looked up by SheetName, the same way ExtractToSheet
        ' looks it up later.
        Dim cells As SpreadsheetGear.IRange = wb.Worksheets(SheetName).Cells

        If SheetName = "Walls" Then
            cells(0, 0).Value = "ID:"
            cells(0, 1).Value = "Name:"
            cells(0, 2).Value = "Bottom Level:"
            cells(0, 3).Value = "Top Level:"
            cells(0, 4).Value = "Height:"
            cells(0, 5).Value = "Width:"
            cells(0, 6).Value = "Material:"
            cells(0, 7).Value = "Structural:"
            cells(0, 8).Value = "Total Face Area:"
            cells(0, 9).Value = "Location Orientation Coords:"
            cells(0, 10).Value = "Extended Geometry (Location Point):"
            cells(0, 11).Value = "Extended Geometry (Lengths):"
            ' Every category puts the coordination ID in column 20, so the columns between the
            ' last field and column 20 stay empty.
            cells(0, 20).Value = "Managed Coordination ID:"

            ' Row 0 holds only the headers, so making the whole row bold and size 12 styles just
            ' the header cells.
            cells(0, 0).EntireRow.Font.Bold = True
            cells(0, 0).EntireRow.Font.Size = 12

        End If

        If SheetName = "Floors" Then
            cells(0, 0).Value = "ID:"
            cells(0, 1).Value = "Name:"
            cells(0, 2).Value = "Level:"
            cells(0, 3).Value = "Level Offset:"
            cells(0, 4).Value = "Elevation at Top:"
            cells(0, 5).Value = "Elevation at Bottom:"
            cells(0, 6).Value = "Volume:"
            cells(0, 7).Value = "Thickness:"
            cells(0, 8).Value = "Material:"
            cells(0, 9).Value = "Total Face Area:"
            cells(0, 10).Value = "Extended Geometry (Lengths):"
            cells(0, 20).Value = "Managed Coordination ID:"

            cells(0, 0).EntireRow.Font.Bold = True
            cells(0, 0).EntireRow.Font.Size = 12

        End If

        If SheetName = "Structural Columns" Then
            cells(0, 0).Value = "ID:"
            cells(0, 1).Value = "Name:"
            cells(0, 2).Value = "Base Level:"
            cells(0, 3).Value = "Base Offset:"
            cells(0, 4).Value = "Top Level:"
            cells(0, 5).Value = "Top Offset:"
            cells(0, 6).Value = "Location:"
            cells(0, 7).Value = "Volume:"
            cells(0, 8).Value = "Material:"
            cells(0, 9).Value = "Extended Geometry (Lengths):"
            cells(0, 20).Value = "Managed Coordination ID:"

            cells(0, 0).EntireRow.Font.Bold = True
            cells(0, 0).EntireRow.Font.Size = 12

        End If

        If SheetName = "Structural Beams" Then
            cells(0, 0).Value = "ID:"
            cells(0, 1).Value = "Name:"
            cells(0, 2).Value = "Reference Level:"
            cells(0, 3).Value = "Start Level Offset:"
            cells(0, 4).Value = "End Level Offset:"
            cells(0, 5).Value = "Elevation at Top:"
            cells(0, 6).Value = "Elevation at Bottom:"
            cells(0, 7).Value = "Rotation:"
            cells(0, 8).Value = "Length:"
            cells(0, 9).Value = "Volume:"
            cells(0, 10).Value = "Material:"
            cells(0, 11).Value = "Extended Geometry (Start - End):"
            cells(0, 20).Value = "Managed Coordination ID:"

            cells(0, 0).EntireRow.Font.Bold = True
            cells(0, 0).EntireRow.Font.Size = 12

        End If

        If SheetName = "Structural Footings" Then
            cells(0, 0).Value = "ID:"
            cells(0, 1).Value = "Name:"
            cells(0, 2).Value = "Level:"
            cells(0, 3).Value = "Level Offset:"
            cells(0, 4).Value = "Elevation at Bottom:"
            cells(0, 5).Value = "Elevation at Top:"
            cells(0, 6).Value = "Material:"
            cells(0, 7).Value = "Extended Geometry (Center):"
            cells(0, 20).Value = "Managed Coordination ID:"

            cells(0, 0).EntireRow.Font.Bold = True
            cells(0, 0).EntireRow.Font.Size = 12

        End If

        ' Wall Foundations uses the same Revit category as Structural Footings when SelectGoed
        ' looks for elements, but it has its own columns here.
        If SheetName = "Wall Foundations" Then
            cells(0, 0).Value = "ID:"
            cells(0, 1).Value = "Name:"
            cells(0, 2).Value = "Elevation at Top:"
            cells(0, 3).Value = "Elevation at Bottom:"
            cells(0, 4).Value = "Width:"
            cells(0, 5).Value = "Length:"
            cells(0, 6).Value = "Material:"
            cells(0, 7).Value = "Extended Geometry (Solids):"
            cells(0, 8).Value = "Extended Geometry (Edges):"
            cells(0, 20).Value = "Managed Coordination ID:"

            cells(0, 0).EntireRow.Font.Bold = True
            cells(0, 0).EntireRow.Font.Size = 12

        End If

        WorkbookView1.ReleaseLock()
        Return True
    End Function

    ''' <summary>
    ''' Selects one element and zooms the view to it. The integer iid is resolved to an ElementId
    ''' according to IDMode and the sheet in ActiveSheetName.
    ''' </summary>
    Public Shared Sub SelectGoed(ByVal iid As Integer)
        Dim doc As UIDocument = Rvtapp.ActiveUIDocument

        Dim t As Transaction = Nothing
        ' The transaction is committed on both the success path and the failure path, so it is
        ' never left open.
        t = New Transaction(doc.Document, "Coordination Tool")
        t.Start()
        Dim ids As List(Of ElementId) = New List(Of ElementId)

        Dim id As ElementId

        ' When IDMode is 0, iid is used directly as a Revit element ID. Any other mode searches
        ' for iid in a parameter value.
        If IDMode = 0 Then
            id = New ElementId(iid)
        Else
            ' The sheet in ActiveSheetName decides which category is searched. Structural Footings
            ' and Wall Foundations both map to OST_StructuralFoundation.
            Dim fec As FilteredElementCollector
            If ActiveSheetName = "Walls" Then
                fec = New Autodesk.Revit.DB.FilteredElementCollector(Rvtapp.ActiveUIDocument.Document).OfCategory(BuiltInCategory.OST_Walls)
            End If
            If ActiveSheetName = "Floors" Then
                fec = New Autodesk.Revit.DB.FilteredElementCollector(Rvtapp.ActiveUIDocument.Document).OfCategory(BuiltInCategory.OST_Floors)
            End If
            If ActiveSheetName = "Structural Beams" Then
                fec = New Autodesk.Revit.DB.FilteredElementCollector(Rvtapp.ActiveUIDocument.Document).OfCategory(BuiltInCategory.OST_StructuralFraming)
            End If
            If ActiveSheetName = "Structural Columns" Then
                fec = New Autodesk.Revit.DB.FilteredElementCollector(Rvtapp.ActiveUIDocument.Document).OfCategory(BuiltInCategory.OST_StructuralColumns)
            End If
            If ActiveSheetName = "Structural Footings" Then
                fec = New Autodesk.Revit.DB.FilteredElementCollector(Rvtapp.ActiveUIDocument.Document).OfCategory(BuiltInCategory.OST_StructuralFoundation)
            End If
            If ActiveSheetName = "Wall Foundations" Then
                fec = New Autodesk.Revit.DB.FilteredElementCollector(Rvtapp.ActiveUIDocument.Document).OfCategory(BuiltInCategory.OST_StructuralFoundation)
            End If

            For Each item As Autodesk.Revit.DB.Element In fec
                ' If the IDString parameter is missing, or its value has no "|", the exception is
                ' swallowed and tID stays "0". For example, a value of "abc|42" splits into
                ' {"abc", "42"}, so tID is "42" and matches an iid of 42.
                Dim tID As String = "0"
                Dim idParam As Parameter
                Dim strArray() As String
                Try
                    idParam = item.LookupParameter(IDString)
                    strArray = idParam.AsString().Split("|"c)
                    tID = strArray(1)
                Catch ex As Exception

                End Try

                If tID IsNot Nothing Then
                    ' The loop stops at the first element whose second field equals iid. Later
                    ' elements with the same value are not checked.
                    If CInt(tID) = iid Then
                        id = item.Id
                        Exit For
                    End If
                End If
            Next

        End If

        ' SetElementIds replaces the current selection with this list, and ShowElements brings the
        ' element into view.
        ids.Add(id)
        Try
            doc.Selection.SetElementIds(ids)
            doc.ShowElements(id)
        Catch ex As Exception
            ' A failure to select or show the element tells the user it is not in the model,
            ' commits, and returns.
            MsgBox("Could not locate the element in the current model.", vbInformation, "ZALMETIX")
            t.Commit()
            Exit Sub
        End Try
        t.Commit()


    End Sub
    ''' <summary>
    ''' Selects all the given IDs in one step. Each ID is resolved the same way as in the single-ID
    ''' overload, and the view does not zoom.
    ''' </summary>
    Public Shared Sub SelectGoed(ByVal iids() As Integer)
        Dim doc As UIDocument = Rvtapp.ActiveUIDocument

        Dim t As Transaction = Nothing
        t = New Transaction(doc.Document, "Coordination Tool")
        t.Start()
        Dim ids As List(Of ElementId) = New List(Of ElementId)
        For Each iid As Integer In iids
            Dim id As ElementId
            ' Setting id to Nothing for each input stops an input with no match from reusing the
            ' element found for the previous input.
            id = Nothing
            If IDMode = 0 Then
                id = New ElementId(iid)
            Else
                Dim fec As FilteredElementCollector
                If ActiveSheetName = "Walls" Then
                    fec = New Autodesk.Revit.DB.FilteredElementCollector(Rvtapp.ActiveUIDocument.Document).OfCategory(BuiltInCategory.OST_Walls)
                End If
                If ActiveSheetName = "Floors" Then
                    fec = New Autodesk.Revit.DB.FilteredElementCollector(Rvtapp.ActiveUIDocument.Document).OfCategory(BuiltInCategory.OST_Floors)
                End If
                If ActiveSheetName = "Structural Beams" Then
                    fec = New Autodesk.Revit.DB.FilteredElementCollector(Rvtapp.ActiveUIDocument.Document).OfCategory(BuiltInCategory.OST_StructuralFraming)
                End If
                If ActiveSheetName = "Structural Columns" Then
                    fec = New Autodesk.Revit.DB.FilteredElementCollector(Rvtapp.ActiveUIDocument.Document).OfCategory(BuiltInCategory.OST_StructuralColumns)
                End If
                If ActiveSheetName = "Structural Footings" Then
                    fec = New Autodesk.Revit.DB.FilteredElementCollector(Rvtapp.ActiveUIDocument.Document).OfCategory(BuiltInCategory.OST_StructuralFoundation)
                End If
                If ActiveSheetName = "Wall Foundations" Then
                    fec = New Autodesk.Revit.DB.FilteredElementCollector(Rvtapp.ActiveUIDocument.Document).OfCategory(BuiltInCategory.OST_StructuralFoundation)
                End If

                ' The category is scanned again for each input, so the work grows with the number
                ' of inputs times the number of elements.
                For Each item As Autodesk.Revit.DB.Element In fec
                    Dim tID As String = "0"
                    Dim idParam As Parameter
                    Dim strArray() As String
                    Try
                        idParam = item.LookupParameter(IDString)
                        strArray = idParam.AsString().Split("|"c)
                        tID = strArray(1)
                    Catch ex As Exception

                    End Try

                    If tID IsNot Nothing Then
                        If CInt(tID) = iid Then
                            id = item.Id
                            Exit For
                        End If
                    End If
                Next

            End If
            ' Resolved IDs are added in the same order as the inputs, one per input.
            ids.Add(id)
        Next
        Try
            ' A single call selects the whole list and replaces the previous selection.
            doc.Selection.SetElementIds(ids)

        Catch ex As Exception
            ' On failure the user sees the same message as in the single-ID overload, and the
            ' transaction is still committed before returning.
            MsgBox("Could not locate the element in the current model.", vbInformation, "ZALMETIX")
            t.Commit()
            Exit Sub
        End Try
        t.Commit()


    End Sub


End Class
