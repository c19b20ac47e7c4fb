' Exports the current Revit selection to a SpreadsheetGear workbook. StartupRun first saves the
' active workbook to a temporary copy, adds it to a ribbon dropdown, and writes an Info sheet with
' the date, user, selection count and model path. It then walks the selected elements and filters
' each one by its status parameter against ElSet. Each element that passes is routed by category,
' runtime class or structural type to one of six sheets: walls, wall foundations, floors,
' structural beams, columns and footings. Each sheet is created on first use through
' CreateNewSheet and filled through ExtractToSheet with parameter text, material names, geometry
' figures and the IDString parameter. The Info writes happen under the workbook view lock, while
' the element reads run inside a Revit transaction that is started before the selection is read
' and committed after the loop.
Imports SpreadsheetGear
Imports System
Imports System.IO
Imports System.Collections.Generic
Imports System.Linq
Imports System.Text
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports Autodesk.Revit.UI
Partial Public Class frmCoordination
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True once the transaction is committed; the only early exit is a failed save, which
    ''' rethrows. Each xxfirst flag records whether a category's sheet has been created in this run.
    ''' Each xxcounter numbers that category's exported elements from 1. All of them are locals, so
    ''' every call starts with no sheets created and every counter at zero.
    ''' </summary>
    Function StartupRun() As Boolean
        Dim pbfirst As Boolean
        Dim pbcounter As Integer
        Dim cocounter As Integer
        Dim cofirst As Boolean
        Dim fdcounter As Integer
        Dim fdfirst As Boolean
        Dim frfirst As Boolean
        Dim frcounter As Integer
        Dim wdFtfirst As Boolean
        Dim wdfirst As Boolean
        Dim wdFtcounter As Integer
        Dim wdcounter As Integer

        WorkbookView1.GetLock()


        Dim wb As IWorkbook = WorkbookView1.ActiveWorkbook
        ' GetTempPath already ends in a separator. The doubled separator still resolves on
        ' Windows, and each run overwrites the same "Current Model.xlsx".
        ' A file that cannot be written (still open elsewhere) ends the run with the lock released.
        Try
            wb.SaveAs(System.IO.Path.GetTempPath & "\" & "Current Model.xlsx", SpreadsheetGear.FileFormat.OpenXMLWorkbook)
        Catch ex As Exception
            WorkbookView1.ReleaseLock()
            Throw
        End Try


        ' Read after SaveAs, so it holds whatever name the workbook carries once that save has
        ' completed.
        CurrentDocName = wb.Name

        ' ------------------ gequeerd nav, ivm wijzigingslog ---------------------
        Dim newbutton As New xRibbonButton
        ' The new dropdown item keeps the workbook name twice: as its visible text and in
        ' xWorkbookName.
        newbutton.Text = wb.Name
        newbutton.xWorkbookName = wb.Name
        RibbonButton12.DropDownItems.Add(newbutton)
        Dim cnt As Integer = RibbonButton12.DropDownItems.Count
        ' Add appends, so index Count - 1 is the item just added. ClickWorkbook is attached to
        ' that item only, which means earlier items from previous runs do not get a second
        ' handler.
        AddHandler RibbonButton12.DropDownItems(cnt - 1).Click, AddressOf ClickWorkbook
        ' ------------------------------------------------------------------------

        'Set to first page
        wb.Worksheets(0).Name = "Info"
        ' The lookup by name works only because worksheet 0 was renamed to "Info" on the line
        ' above; reversing the two would fail to find the sheet.
        Dim cel As IRange = wb.Worksheets("Info").Cells

        'Meta
        CurrentDocType = "Model Information Document"
        Rvtapp = ZALMETIXSelectStuff.gvlf.globalapp
        'Info

        'Mededeling
        cel(0, 0).Value = "Model Information Document"
        ' Info layout uses zero-based row and column indexes. Column 0 holds the labels and column
        ' 1 the values, in rows 1 to 4, while row 0 holds only the title.
        cel(1, 0).Value = "Date:"
        cel(1, 1).Value = DateTime.Now
        cel(2, 0).Value = "Extraction by:"
        cel(2, 1).Value = Rvtapp.Application.Username

        Dim trns As Transaction = Nothing

        Dim uidoc As UIDocument = Rvtapp.ActiveUIDocument
        ' The transaction targets the active document and stays open from here until the Commit
        ' after the loop, so every element read below happens inside it.
        trns = New Transaction(uidoc.Document, "Coordination Tool")

        trns.Start()

        ' The element ids of the current selection; their count is written to Info and drives the
        ' element loop.
        Dim selset As System.Collections.Generic.ICollection(Of Autodesk.Revit.DB.ElementId) =
       uidoc.Application.ActiveUIDocument.Selection.GetElementIds

        Dim wtype As Boolean = False
        ' With a selection, frmShowWhat runs modally and the method waits for it to close. ElSet
        ' is not assigned in that branch here; the loop reads whatever value it holds after the
        ' dialog. With an empty selection ElSet is reset, and the loop below does not run at all.
        If selset.Count > 0 Then

            Dim inst As New frmShowWhat
            inst.ShowDialog()
            inst.Dispose()

        Else
            ElSet = ""
        End If

        'Info
        cel(3, 0).Value = "Elements in selection:"
        ' This is the count before status filtering. For example, with 10 selected elements and
        ' the "Pending" filter, Info shows 10 even if only 3 rows are exported.
        cel(3, 1).Value = selset.Count

        cel(4, 0).Value = "Document Name:"
        cel(4, 1).Value = uidoc.Application.ActiveUIDocument.Document.PathName

        ' AutoFit runs after both columns have their text, so the widths fit the written labels
        ' and values.
        cel(0, 0).EntireColumn.AutoFit()
        cel(0, 1).EntireColumn.AutoFit()

        ' Gridlines and headings are hidden on the Info sheet only; the category sheets are not
        ' touched here.
        wb.Worksheets("Info").WindowInfo.DisplayGridlines = False
        wb.Worksheets("Info").WindowInfo.DisplayHeadings = False

        ' Released before the element loop, so the loop runs without this method holding the lock.
        WorkbookView1.ReleaseLock()

        ' Outer guard: an exception that escapes a section's own Try ends the whole loop. An
        ' example is reading Category.Name on an element without a category. The Catch is empty,
        ' so control falls through to Commit and the method still returns True.
        Try
            Dim doc As Document = uidoc.Document

            ' Indexing selset relies on Visual Basic calling ElementAtOrDefault on a collection
            ' with no indexer, which the System.Linq import makes available.
            For i = 0 To selset.Count - 1
                Dim el As Element = doc.GetElement(selset(i))

                Dim st As String
                Try

                    ' If the element lacks the StatusString parameter, LookupParameter yields
                    ' Nothing and AsString throws. st then becomes "Nothing", which matches none
                    ' of the status values below.
                    st = el.LookupParameter(StatusString).AsString
                Catch ex As Exception
                    st = "Nothing"
                End Try

                ' Filter trace. "All" keeps every element. "Approved-1" drops only elements whose
                ' status is "Approved", so an element with st = "Nothing" is kept. "Pending",
                ' "Rejected" and "Ignore" each keep only elements with exactly that status. Any
                ' other ElSet value lets every element through.
                If ElSet = "All" Then
                ElseIf ElSet = "Approved-1" Then
                    If st = "Approved" Then
                        Continue For
                    End If
                ElseIf ElSet = "Pending" Then
                    If st <> "Pending" Then
                        Continue For
                    End If
                ElseIf ElSet = "Rejected" Then
                    If st <> "Rejected" Then
                        Continue For
                    End If
                ElseIf ElSet = "Ignore" Then
                    If st <> "Ignore" Then
                        Continue For
                    End If
                End If

                ' The sections below are separate Ifs rather than ElseIfs, so every element is
                ' tested against every section. Walls are matched by category name text.
                If el.Category.Name = "Walls" Then
                    Try
                        Dim WInd As Integer
                        ' The counter rises before anything can fail. An element that throws later
                        ' still uses up its number, and whatever cells were already written for it
                        ' stay on the sheet.
                        wdcounter += 1

                        ' The Walls sheet is created once per run, when the first wall arrives,
                        ' before any ExtractToSheet call for it.
                        If Not wdfirst Then
                            CreateNewSheet("Walls")
                            wdfirst = True
                        End If
                        Dim wallObj As Wall = TryCast(el, Wall)
                        Dim CellContent As String
                        Dim CellID As String
                        Dim IDParam As Parameter
                        CellContent = el.Id.IntegerValue.ToString
                        IDParam = el.LookupParameter(IDString)

                        ' If the element has no IDString parameter, AsString throws before any
                        ' ExtractToSheet call. The Catch then swallows it, leaving that counter
                        ' value with nothing written.
                        CellID = IDParam.AsString
                        ExtractToSheet("Walls", wdcounter, 20, CellID)

                        Dim MName As String
                        Dim Toppnt As String
                        Dim Bottompnt As String
                        Dim Width As Double
                        Dim wsrttxt As String

                        MName = "Not Found"
                        Toppnt = "Not Found"
                        Bottompnt = "Not Found"
                        Width = wallObj.Width
                        ' Wall width is in Revit internal feet and is converted to millimetres
                        ' here. For example, 0.5 becomes 152.4.
                        Width = UnitUtils.Convert(Width, _
                                                DisplayUnitType.DUT_DECIMAL_FEET _
                                                , DisplayUnitType.DUT_MILLIMETERS)
                        wsrttxt = ""

                        ExtractToSheet("Walls", wdcounter, 0, CellContent)

                        MName = el.Name

                        ExtractToSheet("Walls", wdcounter, 1, MName)

                        ' If LevelId does not resolve to a Level, lvl is Nothing and lvl.Name
                        ' throws. The rest of this wall's row is then skipped.
                        Dim lvl As Level = TryCast(doc.GetElement(wallObj.LevelId), Level)
                        ExtractToSheet("Walls", wdcounter, 2, lvl.Name)

                        Dim wparm As Parameter

                        wparm = el.LookupParameter("Top Constraint")

                        ' AsValueString gives the parameter's formatted display text, not a raw
                        ' number. A missing parameter throws here and ends the row.
                        Toppnt = wparm.AsValueString
                        ExtractToSheet("Walls", wdcounter, 3, Toppnt)

                        wparm = el.LookupParameter("Unconnected Height")

                        ' Despite its name, Bottompnt holds the "Unconnected Height" value.
                        Bottompnt = wparm.AsValueString
                        ExtractToSheet("Walls", wdcounter, 4, Bottompnt)

                        ExtractToSheet("Walls", wdcounter, 5, Width.ToString)


                        Dim materiaallist As ICollection(Of ElementId)
                        ' GetMaterialIds(False) excludes paint materials. Each name is prefixed
                        ' with "|", so Concrete and Brick give "|Concrete|Brick" and an empty list
                        ' gives an empty string.
                        materiaallist = wallObj.GetMaterialIds(False)

                        For WInd = 0 To materiaallist.Count - 1

                            Try
                                Dim mat As Material = TryCast(doc.GetElement(materiaallist(WInd)), Material)
                                ' An id that is not a Material makes mat Nothing, and mat.Name
                                ' throws. The inner Catch records "|Unknown" for that id and moves
                                ' on to the next material.
                                wsrttxt = wsrttxt + "|" + mat.Name
                            Catch ex As Exception
                                wsrttxt = wsrttxt + "|Unknown"
                            End Try

                        Next
                        ExtractToSheet("Walls", wdcounter, 6, wsrttxt)

                        ' Only NonBearing gives False; every other structural usage is written as
                        ' True.
                        If wallObj.StructuralUsage = Autodesk.Revit.DB.Structure.StructuralWallUsage.NonBearing Then
                            wtype = False
                        Else
                            wtype = True
                        End If
                        ExtractToSheet("Walls", wdcounter, 7, wtype.ToString)

                        Dim vol As String
                        Dim edgestckst As String

                        vol = "Not Found"
                        edgestckst = ""
                        Dim opt As Options = New Options

                        ' Only geometry objects that are themselves a Solid are counted; any other
                        ' kind of object is passed over. vol is replaced for each solid, so with
                        ' several solids the last one's figure is kept.
                        For Each geoobj As GeometryObject In wallObj.Geometry(opt)


                            Dim solidObj As Solid = TryCast(geoobj, Solid)

                            If solidObj IsNot Nothing Then

                                Dim totals As Double = 0
                                For Each faceObj As Autodesk.Revit.DB.Face In solidObj.Faces
                                    ' Sums face areas in internal square feet. For example, faces
                                    ' of 2, 2, 3, 3, 6 and 6 give "22".
                                    totals = totals + faceObj.Area
                                Next
                                vol = totals.ToString

                                For Each edgeObj As Autodesk.Revit.DB.Edge In solidObj.Edges

                                    ' Edge lengths from all solids are joined, each followed by a
                                    ' comma. For example, edges of 10 and 3 give "10,3,".
                                    edgestckst = edgestckst & edgeObj.ApproximateLength & ","

                                Next
                            End If

                        Next


                        ExtractToSheet("Walls", wdcounter, 8, vol)

                        Dim velemints As String
                        ' Each orientation component goes through the same feet-to-millimetre
                        ' conversion. For example, a vector of (0, 1, 0) becomes "0,304.8,0".
                        velemints = UnitUtils.Convert(wallObj.Orientation.X, _
                                                    DisplayUnitType.DUT_DECIMAL_FEET, _
                                                    DisplayUnitType.DUT_MILLIMETERS) _
                            & "," & UnitUtils.Convert(wallObj.Orientation.Y, _
                                                    DisplayUnitType.DUT_DECIMAL_FEET, _
                                                    DisplayUnitType.DUT_MILLIMETERS) _
                             & "," & UnitUtils.Convert(wallObj.Orientation.Z, _
                                                    DisplayUnitType.DUT_DECIMAL_FEET, _
                                                    DisplayUnitType.DUT_MILLIMETERS)


                        ExtractToSheet("Walls", wdcounter, 9, velemints)

                        ' Any recorded edge adds at least two characters, such as "3,". So only an
                        ' empty string is replaced with "Not Found".
                        If edgestckst.Length < 2 Then
                            edgestckst = "Not Found"
                        End If
                        ExtractToSheet("Walls", wdcounter, 11, edgestckst)

                    Catch ex As Exception

                    End Try

                End If


                ' Wall foundations are matched by the runtime class name, not by category name
                ' like walls and floors.
                If el.GetType.Name = "WallFoundation" Then
                    Try
                        wdFtcounter += 1

                        If Not wdFtfirst Then
                            CreateNewSheet("Wall Foundations")
                            wdFtfirst = True
                        End If
                        Dim foundation As WallFoundation = TryCast(el, WallFoundation)
                        Dim CellContent As String
                        Dim CellID As String
                        Dim IDParam As Parameter
                        CellContent = el.Id.IntegerValue.ToString
                        IDParam = el.LookupParameter(IDString)

                        ' A missing IDString parameter throws here, before any cell is written,
                        ' and the counter value is left unused.
                        CellID = IDParam.AsString
                        ExtractToSheet("Wall Foundations", wdFtcounter, 20, CellID)

                        Dim MName As String
                        Dim Toppnt As String
                        Dim Bottompnt As String
                        Dim Height As Double
                        Dim wmtrs As Parameter
                        Dim wsrttxt As String
                        Dim ftheight As String
                        Dim ftlengte As String
                        Dim ftwid As String

                        Height = 200
                        MName = "Not Found"
                        Toppnt = "Not Found"
                        Bottompnt = "Not Found"
                        ftheight = "Not Found"
                        ftwid = "Not Found"
                        ftlengte = "Not Found"
                        wsrttxt = ""

                        ExtractToSheet("Wall Foundations", wdFtcounter, 0, CellContent)

                        MName = el.Name

                        ExtractToSheet("Wall Foundations", wdFtcounter, 1, MName)

                        wmtrs = el.LookupParameter("Elevation at Top")

                        Toppnt = wmtrs.AsValueString
                        ' Only the exact text "0" is replaced with "Varies"; any other formatted
                        ' value is written as it is.
                        If Toppnt = "0" Then Toppnt = "Varies"

                        ExtractToSheet("Wall Foundations", wdFtcounter, 2, Toppnt)

                        wmtrs = el.LookupParameter("Elevation at Bottom")

                        Bottompnt = wmtrs.AsValueString
                        If Bottompnt = "0" Then Bottompnt = "Varies"
                        ExtractToSheet("Wall Foundations", wdFtcounter, 3, Bottompnt)

                        wmtrs = el.LookupParameter("Width")
                        ftwid = wmtrs.AsValueString
                        ExtractToSheet("Wall Foundations", wdFtcounter, 4, ftwid)

                        wmtrs = el.LookupParameter("Length")
                        ftlengte = wmtrs.AsValueString
                        ExtractToSheet("Wall Foundations", wdFtcounter, 5, ftlengte)

                        Dim materiaallist As ICollection(Of ElementId)
                        materiaallist = foundation.GetMaterialIds(False)

                        ' Same material string as for walls: each material name is prefixed with
                        ' "|", and unresolved ids give "|Unknown".
                        For WInd = 0 To materiaallist.Count - 1

                            Try
                                Dim mat As Material = TryCast(doc.GetElement(materiaallist(WInd)), Material)
                                wsrttxt = wsrttxt + "|" + mat.Name
                            Catch ex As Exception
                                wsrttxt = wsrttxt + "|Unknown"
                            End Try

                        Next
                        ExtractToSheet("Wall Foundations", wdFtcounter, 6, wsrttxt)


                        Dim vol As String
                        Dim edgestckst As String

                        vol = "Not Found"
                        edgestckst = ""
                        Dim opt As Options = New Options

                        ' Same solid pass as for walls: the face-area sum of the last solid goes
                        ' to index 7, and all edge lengths go to index 8.
                        For Each geoobj As GeometryObject In foundation.Geometry(opt)


                            Dim solidObj As Solid = TryCast(geoobj, Solid)

                            If solidObj IsNot Nothing Then

                                Dim totals As Double = 0
                                For Each faceObj As Autodesk.Revit.DB.Face In solidObj.Faces
                                    totals = totals + faceObj.Area
                                Next
                                vol = totals.ToString

                                For Each edgeObj As Autodesk.Revit.DB.Edge In solidObj.Edges

                                    edgestckst = edgestckst & edgeObj.ApproximateLength & ","

                                Next
                            End If

                        Next
                        ExtractToSheet("Wall Foundations", wdFtcounter, 7, vol)

                        ' With no solid edges the text stays empty and becomes "Not Found".
                        If edgestckst.Length < 2 Then
                            edgestckst = "Not Found"
                        End If
                        ExtractToSheet("Wall Foundations", wdFtcounter, 8, edgestckst)

                    Catch ex As Exception

                    End Try

                End If

                ' Floors are matched by category name text, like walls.
                If el.Category.Name = "Floors" Then
                    Try
                        fdcounter += 1

                        If Not fdfirst Then
                            CreateNewSheet("Floors")
                            fdfirst = True
                        End If
                        Dim floorObj As Floor = TryCast(el, Floor)
                        Dim CellContent As String
                        Dim CellID As String
                        Dim IDParam As Parameter
                        CellContent = el.Id.IntegerValue.ToString
                        IDParam = el.LookupParameter(IDString)

                        ' Throws before any floor cell is written when the IDString parameter is
                        ' missing.
                        CellID = IDParam.AsString
                        ExtractToSheet("Floors", fdcounter, 20, CellID)

                        Dim MName As String
                        Dim Toppnt As String
                        Dim Bottompnt As String
                        Dim wmtrs As Parameter
                        Dim wsrttxt As String
                        Dim fdthicknes As String
                        Dim voleloffs As String


                        MName = "Not Found"
                        Toppnt = ""
                        Bottompnt = "Not Found"
                        fdthicknes = "Not Found"
                        wsrttxt = ""

                        ExtractToSheet("Floors", fdcounter, 0, CellContent)

                        MName = el.Name

                        ExtractToSheet("Floors", fdcounter, 1, MName)

                        ' A LevelId that does not resolve to a Level makes lvl.Name throw, and the
                        ' remaining floor cells are skipped.
                        Dim lvl As Level = TryCast(doc.GetElement(floorObj.LevelId), Level)
                        ExtractToSheet("Floors", fdcounter, 2, lvl.Name)

                        ' Each LookupParameter/AsValueString pair throws when the named parameter
                        ' is absent, which ends the floor row at that cell.
                        wmtrs = el.LookupParameter("Height Offset From Level")

                        voleloffs = wmtrs.AsValueString
                        ExtractToSheet("Floors", fdcounter, 3, voleloffs)

                        wmtrs = el.LookupParameter("Elevation at Top")

                        Toppnt = wmtrs.AsValueString
                        ExtractToSheet("Floors", fdcounter, 4, Toppnt)

                        wmtrs = el.LookupParameter("Elevation at Bottom")

                        Bottompnt = wmtrs.AsValueString
                        ExtractToSheet("Floors", fdcounter, 5, Bottompnt)

                        wmtrs = el.LookupParameter("Volume")
                        Dim volum As String

                        volum = wmtrs.AsValueString
                        ExtractToSheet("Floors", fdcounter, 6, volum)
                        wmtrs = el.LookupParameter("Thickness")
                        fdthicknes = wmtrs.AsValueString
                        ExtractToSheet("Floors", fdcounter, 7, fdthicknes)

                        Dim materiaallist As ICollection(Of ElementId)
                        ' Same "|"-joined material names as for walls, with "|Unknown" for ids
                        ' that do not resolve to a Material.
                        materiaallist = floorObj.GetMaterialIds(False)

                        For WInd = 0 To materiaallist.Count - 1

                            Try
                                Dim mat As Material = TryCast(doc.GetElement(materiaallist(WInd)), Material)
                                wsrttxt = wsrttxt + "|" + mat.Name
                            Catch ex As Exception
                                wsrttxt = wsrttxt + "|Unknown"
                            End Try

                        Next
                        ExtractToSheet("Floors", fdcounter, 8, wsrttxt)

                        Dim vol As String
                        Dim edgestckst As String

                        vol = "Not Found"
                        edgestckst = ""
                        Dim opt As Options = New Options

                        ' Same geometry pass as for walls: the last solid's face-area sum goes to
                        ' index 9, and the comma-joined edge lengths go to index 10.
                        For Each geoobj As GeometryObject In floorObj.Geometry(opt)


                            Dim solidObj As Solid = TryCast(geoobj, Solid)

                            If solidObj IsNot Nothing Then

                                Dim totals As Double = 0
                                For Each faceObj As Autodesk.Revit.DB.Face In solidObj.Faces
                                    totals = totals + faceObj.Area
                                Next
                                vol = totals.ToString

                                For Each edgeObj As Autodesk.Revit.DB.Edge In solidObj.Edges

                                    edgestckst = edgestckst & edgeObj.ApproximateLength & ","

                                Next
                            End If

                        Next
                        ExtractToSheet("Floors", fdcounter, 9, vol)

                        If edgestckst.Length < 2 Then
                            edgestckst = "Not Found"
                        End If
                        ExtractToSheet("Floors", fdcounter, 10, edgestckst)

                    Catch ex As Exception

                    End Try

                End If


                ' structuralcolums

                If TypeOf el Is FamilyInstance Then
                    Dim fam As FamilyInstance = TryCast(el, FamilyInstance)
                    ' Only family instances reach this Select. The Beam, Column and Footing cases
                    ' export rows; Brace, NonStructural, UnknownFraming and any other structural
                    ' type write nothing.
                    Select Case fam.StructuralType
                        Case Autodesk.Revit.DB.Structure.StructuralType.Beam
                            Try
                                ' Incremented before the lookups that can throw, so an element
                                ' that fails partway still uses up its row number.
                                pbcounter += 1

                                If Not pbfirst Then
                                    CreateNewSheet("Structural Beams")

                                    pbfirst = True
                                End If

                                Dim wmtrs As Parameter


                                Dim CellContent As String
                                Dim CellID As String
                                Dim IDParam As Parameter
                                CellContent = el.Id.IntegerValue.ToString
                                IDParam = el.LookupParameter(IDString)

                                ' A missing IDString parameter throws here, before any beam cell
                                ' is written.
                                CellID = IDParam.AsString
                                ExtractToSheet("Structural Beams", pbcounter, 20, CellID)

                                Dim MName As String
                                Dim wsrttxt As String
                                Dim vollnge As String
                                Dim roterig As String
                                Dim ondoff As String
                                Dim bndoff As String

                                wsrttxt = ""

                                ExtractToSheet("Structural Beams", pbcounter, 0, CellContent)
                                MName = fam.Name

                                ExtractToSheet("Structural Beams", pbcounter, 1, MName)

                                ' Each parameter below is read by its display name, and any absent
                                ' one throws and ends the beam row. ondoff and bndoff are reused
                                ' for several different parameters.
                                wmtrs = el.LookupParameter("Reference Level")
                                ondoff = wmtrs.AsValueString
                                ExtractToSheet("Structural Beams", pbcounter, 2, ondoff)

                                wmtrs = el.LookupParameter("Start Level Offset")
                                bndoff = wmtrs.AsValueString
                                ExtractToSheet("Structural Beams", pbcounter, 3, bndoff)

                                wmtrs = el.LookupParameter("End Level Offset")
                                bndoff = wmtrs.AsValueString
                                ExtractToSheet("Structural Beams", pbcounter, 4, bndoff)

                                wmtrs = el.LookupParameter("Elevation at Top")
                                ondoff = wmtrs.AsValueString
                                ExtractToSheet("Structural Beams", pbcounter, 5, ondoff)

                                wmtrs = el.LookupParameter("Elevation at Bottom")
                                bndoff = wmtrs.AsValueString
                                ExtractToSheet("Structural Beams", pbcounter, 6, bndoff)

                                wmtrs = el.LookupParameter("Cross-Section Rotation")
                                roterig = wmtrs.AsValueString
                                ExtractToSheet("Structural Beams", pbcounter, 7, roterig)

                                wmtrs = el.LookupParameter("Length")
                                vollnge = wmtrs.AsValueString
                                ExtractToSheet("Structural Beams", pbcounter, 8, vollnge)

                                wmtrs = el.LookupParameter("Volume")
                                vollnge = wmtrs.AsValueString
                                ExtractToSheet("Structural Beams", pbcounter, 9, vollnge)


                                Dim materiaallist As ICollection(Of ElementId)
                                ' Same "|"-joined material names as for walls, with "|Unknown" for
                                ' ids that do not resolve to a Material.
                                materiaallist = fam.GetMaterialIds(False)

                                For WInd = 0 To materiaallist.Count - 1

                                    Try
                                        Dim mat As Material = TryCast(doc.GetElement(materiaallist(WInd)), Material)
                                        wsrttxt = wsrttxt + "|" + mat.Name
                                    Catch ex As Exception
                                        wsrttxt = wsrttxt + "|Unknown"
                                    End Try

                                Next

                                ExtractToSheet("Structural Beams", pbcounter, 10, wsrttxt)

                                ' location 
                                Dim wlocatnt As String
                                wlocatnt = ""
                                Dim lcoation As Autodesk.Revit.DB.LocationCurve
                                ' A location that is not a LocationCurve makes lcoation Nothing,
                                ' and reading Curve throws. The location cell is then not written.
                                lcoation = TryCast(fam.Location, Autodesk.Revit.DB.LocationCurve)
                                Dim lcurve As Autodesk.Revit.DB.Curve
                                lcurve = lcoation.Curve
                                Dim pt1 As Autodesk.Revit.DB.XYZ
                                Dim pt2 As Autodesk.Revit.DB.XYZ
                                pt1 = lcurve.GetEndPoint(0)
                                pt2 = lcurve.GetEndPoint(1)
                                ' The start and end points are written in internal feet without
                                ' conversion, start first. For example, "0,0,10,20,0,10".
                                wlocatnt = pt1.X & "," & pt1.Y & "," & pt1.Z & "," & pt2.X & "," & pt2.Y & "," & pt2.Z

                                If wlocatnt.Length < 1 Then
                                    wlocatnt = "Not Found"
                                End If
                                ExtractToSheet("Structural Beams", pbcounter, 11, wlocatnt)

                            Catch ex As Exception

                            End Try

                        ' No row is written for braces; this case exists only so they skip the
                        ' other branches.
                        Case Autodesk.Revit.DB.Structure.StructuralType.Brace

                        Case Autodesk.Revit.DB.Structure.StructuralType.Column
                            Try
                                ' Incremented before the parts that can throw, so a failed column
                                ' still uses up its row number.
                                cocounter += 1

                                If Not cofirst Then
                                    CreateNewSheet("Structural Columns")

                                    cofirst = True
                                End If

                                Dim wmtrs As Parameter


                                Dim CellContent As String
                                Dim CellID As String
                                Dim IDParam As Parameter
                                CellContent = el.Id.IntegerValue.ToString
                                IDParam = el.LookupParameter(IDString)

                                ' Throws before any column cell is written when the IDString
                                ' parameter is missing.
                                CellID = IDParam.AsString
                                ExtractToSheet("Structural Columns", cocounter, 20, CellID)

                                Dim MName As String
                                Dim wsrttxt As String
                                Dim roterig As String
                                Dim ondoff As String
                                Dim bndoff As String
                                Dim ptintst As String

                                wsrttxt = ""

                                ExtractToSheet("Structural Columns", cocounter, 0, CellContent)
                                MName = fam.Name

                                ExtractToSheet("Structural Columns", cocounter, 1, MName)

                                ' A LevelId that does not resolve to a Level makes lvl.Name throw,
                                ' and the rest of the column row is skipped.
                                Dim lvl As Level = TryCast(doc.GetElement(fam.LevelId), Level)
                                ExtractToSheet("Structural Columns", cocounter, 2, lvl.Name)

                                ' Each parameter is read by its display name; an absent one throws
                                ' and ends the row at that cell.
                                wmtrs = el.LookupParameter("Base Offset")
                                ondoff = wmtrs.AsValueString
                                ExtractToSheet("Structural Columns", cocounter, 3, ondoff)

                                wmtrs = el.LookupParameter("Top Level")
                                bndoff = wmtrs.AsValueString
                                ExtractToSheet("Structural Columns", cocounter, 4, bndoff)

                                wmtrs = el.LookupParameter("Top Offset")
                                roterig = wmtrs.AsValueString
                                ExtractToSheet("Structural Columns", cocounter, 5, roterig)

                                ' location 

                                Dim pntlocatn As Autodesk.Revit.DB.Location
                                pntlocatn = fam.Location
                                Dim locatpnt As Autodesk.Revit.DB.LocationPoint
                                ' CType throws if the location is not a LocationPoint, and the
                                ' remaining column cells are then skipped. The point is written in
                                ' internal feet without conversion, for example "5,2,0".
                                locatpnt = CType(pntlocatn, Autodesk.Revit.DB.LocationPoint)
                                ptintst = locatpnt.Point.X & "," & locatpnt.Point.Y & "," & locatpnt.Point.Z

                                ExtractToSheet("Structural Columns", cocounter, 6, ptintst)

                                wmtrs = el.LookupParameter("Volume")
                                ondoff = wmtrs.AsValueString
                                ExtractToSheet("Structural Columns", cocounter, 7, ondoff)


                                Dim materiaallist As ICollection(Of ElementId)
                                ' Same "|"-joined material names as for walls, with "|Unknown" for
                                ' ids that do not resolve to a Material.
                                materiaallist = fam.GetMaterialIds(False)

                                For WInd = 0 To materiaallist.Count - 1

                                    Try
                                        Dim mat As Material = TryCast(doc.GetElement(materiaallist(WInd)), Material)
                                        wsrttxt = wsrttxt + "|" + mat.Name
                                    Catch ex As Exception
                                        wsrttxt = wsrttxt + "|Unknown"
                                    End Try

                                Next
                                ExtractToSheet("Structural Columns", cocounter, 8, wsrttxt)

                                Dim wlocatnt As String
                                wlocatnt = ""


                                Dim vol As String
                                vol = "Not Found"
                                Dim edgestckst As String
                                edgestckst = ""
                                Dim opt As Options = New Options

                                ' For columns only edge lengths are gathered; no face-area sum is
                                ' written. The result goes to index 9 or becomes "Not Found" when
                                ' empty.
                                For Each geoobj As GeometryObject In fam.Geometry(opt)


                                    Dim solidObj As Solid = TryCast(geoobj, Solid)

                                    If solidObj IsNot Nothing Then

                                        For Each edgeObj As Autodesk.Revit.DB.Edge In solidObj.Edges

                                            edgestckst = edgestckst & edgeObj.ApproximateLength & ","

                                        Next
                                    End If
                                Next

                                If edgestckst.Length < 2 Then
                                    edgestckst = "Not Found"
                                End If
                                ExtractToSheet("Structural Columns", cocounter, 9, edgestckst)

                            Catch ex As Exception

                            End Try

                        Case Autodesk.Revit.DB.Structure.StructuralType.Footing
                            Try
                                Dim MName As String
                                Dim wsrttxt As String
                                Dim roterig As String
                                Dim ondoff As String
                                Dim bndoff As String

                                ' Incremented after the local declarations but still before any
                                ' call that can throw, so a failed footing keeps its row number.
                                frcounter += 1

                                If Not frfirst Then
                                    CreateNewSheet("Structural Footings")

                                    frfirst = True
                                End If

                                Dim wmtrs As Parameter


                                Dim CellContent As String
                                Dim CellID As String
                                Dim IDParam As Parameter
                                CellContent = el.Id.IntegerValue.ToString
                                IDParam = el.LookupParameter(IDString)

                                ' Throws before any footing cell is written when the IDString
                                ' parameter is missing.
                                CellID = IDParam.AsString
                                ExtractToSheet("Structural Footings", frcounter, 20, CellID)


                                wsrttxt = ""

                                ExtractToSheet("Structural Footings", frcounter, 0, CellContent)
                                MName = fam.Name

                                ExtractToSheet("Structural Footings", frcounter, 1, MName)

                                ' Each parameter below is read by its display name; an absent one
                                ' throws and ends the footing row.
                                wmtrs = el.LookupParameter("Level")
                                bndoff = wmtrs.AsValueString
                                ExtractToSheet("Structural Footings", frcounter, 2, bndoff)

                                wmtrs = el.LookupParameter("Offset")
                                roterig = wmtrs.AsValueString
                                ExtractToSheet("Structural Footings", frcounter, 3, roterig)

                                wmtrs = el.LookupParameter("Elevation at Bottom")
                                bndoff = wmtrs.AsValueString
                                ExtractToSheet("Structural Footings", frcounter, 4, bndoff)

                                wmtrs = el.LookupParameter("Elevation at Top")
                                ondoff = wmtrs.AsValueString
                                ExtractToSheet("Structural Footings", frcounter, 5, ondoff)


                                ' render material

                                Dim materiaallist As ICollection(Of ElementId)
                                ' Same "|"-joined material names as for walls, with "|Unknown" for
                                ' ids that do not resolve to a Material.
                                materiaallist = fam.GetMaterialIds(False)

                                For WInd = 0 To materiaallist.Count - 1

                                    Try
                                        Dim mat As Material = TryCast(doc.GetElement(materiaallist(WInd)), Material)
                                        wsrttxt = wsrttxt + "|" + mat.Name
                                    Catch ex As Exception
                                        wsrttxt = wsrttxt + "|Unknown"
                                    End Try

                                Next
                                ExtractToSheet("Structural Footings", frcounter, 6, wsrttxt)

                                'location

                                Dim pntlocatn As Autodesk.Revit.DB.LocationPoint

                                pntlocatn = TryCast(fam.Location, Autodesk.Revit.DB.LocationPoint)

                                ' The point is written in internal feet without conversion, as
                                ' "X,Y,Z".
                                ExtractToSheet("Structural Footings", frcounter, 7, pntlocatn.Point.X & "," & pntlocatn.Point.Y & "," & pntlocatn.Point.Z)


                            Catch ex As Exception

                            End Try

                        ' No rows are exported for non-structural or unknown-framing instances.
                        Case Autodesk.Revit.DB.Structure.StructuralType.NonStructural
                        Case Autodesk.Revit.DB.Structure.StructuralType.UnknownFraming

                    End Select



                End If

            Next
        Catch ex As Exception

        End Try


        ' The commit is reached after the loop whether it finished or was stopped by the outer
        ' Catch. Only an exception from Commit itself would keep the method from returning True.
        trns.Commit()

        Return True

    End Function

End Class
