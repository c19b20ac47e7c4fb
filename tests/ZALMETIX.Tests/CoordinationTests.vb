' One test for each tool of the coordination window, opened as the command opens it.
Public Class CoordinationTests
    Inherits Harness

    ''' <summary>
    ''' Anchored only at the start; each test appends an element number and "$", so that number must
    ''' end the stamped value exactly.
    ''' </summary>
    Private Const IDPattern As String = "^\d+/\d+/\d+ - \d+:\d+:\d+ - \(\d+\)\|"

    <Fact>
    Public Sub ExportWritesTheSelectedElementsToAModelInformationDocument()
        OpenModel()
        SelectElements(100, 101, 200, 300, 400, 500, 600)
        ' The file is deleted first, so the File.Exists check at the end proves that opening the
        ' window wrote it again.
        File.Delete(Path.Combine(Path.GetTempPath, "Current Model.xlsx"))
        Dim frm = Coordination()

        Dim book = View(frm).ActiveWorkbook
        Assert.Equal("Current Model.xlsx", book.Name)
        ' Besides Info, one sheet per category of the seven selected elements is expected, in this
        ' order.
        Assert.Equal({"Info", "Walls", "Floors", "Wall Foundations", "Structural Beams", "Structural Columns", "Structural Footings"},
                     book.Worksheets.Select(Function(s) s.Name))
        Assert.Equal("Model Information Document", Cells(frm, "Info")(0, 0).Value)
        ' Seven elements are selected, and the count reads back as 7.0 because the workbook's
        ' Value setter turns an Integer into a Double.
        Assert.Equal(7.0, Cells(frm, "Info")(3, 1).Value)
        Dim walls = Cells(frm, "Walls")
        ' Row 0 of each category sheet holds headings, so the first element sits in row 1, with
        ' all eight cells compared as text.
        Assert.Equal({"100", "Basic Wall 300", "Level 1", "Level 2", "3000", "300.0000096", "|Concrete", "True"},
                     Enumerable.Range(0, 8).Select(Function(c) walls(1, c).Value))
        Assert.Equal("101", walls(2, 0).Value)
        Assert.Equal("6096", Cells(frm, "Structural Beams")(1, 8).Value)
        Assert.True(File.Exists(Path.Combine(Path.GetTempPath, "Current Model.xlsx")))
        ' The saved workbook's name becomes the last entry of the Current Sheet drop-down.
        Assert.Equal("Current Model.xlsx", Ribbon(frm, "Current Sheet").DropDownItems.Last.Text)
    End Sub

    <Fact>
    Public Sub RunIDsStampsTheSelectedElementsWithAnIDAndAStatus()
        OpenModel()
        SelectElements(100, 101)
        Dim frm = Coordination()

        ' The answers are queued before Click because the dialogs open during it, in this order.
        Answer("Assign IDs + Approve")
        Answer("Yes")
        Answer("OK")
        Click(frm, "Run IDs")

        Assert.Matches(IDPattern & "100$", Param(100, "Managed Coordination ID"))
        Assert.Matches(IDPattern & "101$", Param(101, "Managed Coordination ID"))
        Assert.Equal("Approved", Param(101, "Coordination Status"))
        ' Running the IDs closes the window.
        Assert.True(frm.IsDisposed)
    End Sub

    <Fact>
    Public Sub GetIDAndSetIDCopyOneManagedIDOntoTheSelection()
        ' A model line reads as an element number followed by Parameter=Value.
        OpenModel("100 Managed Coordination ID=t|100")
        SelectElements(100)
        Dim frm = Coordination()

        Click(frm, "Get ID")
        ' The ID taken by Get ID shows in the title of the third panel of the first tab.
        Assert.Equal("Model Tools (t|100)", frm.Controls.OfType(Of Ribbon).Single.Tabs(0).Panels(2).Text)
        SelectElements(101, 200)
        Click(frm, "Set ID")

        Assert.Equal("t|100", Param(101, "Managed Coordination ID"))
        Assert.Equal("t|100", Param(200, "Managed Coordination ID"))
    End Sub

    <Fact>
    Public Sub DynamicLinkSelectsTheRowsElementsByElementIDOrByManagedID()
        OpenModel("100 Managed Coordination ID=t|100", "101 Managed Coordination ID=t|100")
        SelectElements(100, 101)
        Dim frm = Coordination()
        Click(frm, "Dynamic Link")

        SelectRows(frm, "Walls", 1, 2)
        ' Rows 1 and 2 select elements 100 and 101 by element ID.
        Assert.Equal({100, 101}, Selected())
        Click(frm, "Toggle ID")
        SelectRows(frm, "Walls", 2, 2)
        ' Both elements share t|100, yet after Toggle ID row 2 alone selects only 100.
        Assert.Equal({100}, Selected())
    End Sub

    <Fact>
    Public Sub SaveWritesTheActiveWorkbookAsXlsx()
        OpenModel()
        SelectElements(100)
        Dim frm = Coordination()

        Dim saved = SaveAs(frm, "saved.xlsx")

        Assert.Contains("Saved as " & saved, Shown)
        ' Only a wall is selected, so no sheet is written for a category without selected
        ' elements.
        Assert.Equal({"Info", "Walls"}, MiniExcelLibs.MiniExcel.GetSheetNames(saved))
        Dim rows = MiniExcelLibs.MiniExcel.Query(saved, sheetName:="Walls").Cast(Of IDictionary(Of String, Object)).ToList
        ' The file is written without a header row, so MiniExcel keys each column by its letter
        ' and row 1 is the first element.
        Assert.Equal("100", rows(1)("A").ToString)
    End Sub

    <Fact>
    Public Sub OpenMakesAModelInformationDocumentTheComparisonAndCloseTakesItOut()
        OpenModel()
        SelectElements(100)
        ' A first window writes old.xlsx from the same model, to serve as the comparison.
        Dim old = SaveAs(Coordination(), "old.xlsx")
        Dim frm = Coordination()

        OpenFile(frm, old)
        Assert.Equal("old.xlsx", View(frm).ActiveWorkbook.Name)
        Assert.Equal("ZALMETIX | Coordination | Model Information Document | old.xlsx", frm.Text)
        Assert.True(Ribbon(frm, "Compare").Enabled)

        Click(frm, "Close")
        ' After Close only the model's own workbook is left, and Close and Compare are then both
        ' disabled.
        Assert.Equal({"Current Model.xlsx"}, View(frm).ActiveWorkbookSet.Workbooks.Select(Function(b) b.Name))
        Assert.False(Ribbon(frm, "Close").Enabled)
        Assert.False(Ribbon(frm, "Compare").Enabled)
    End Sub

    <Fact>
    Public Sub CurrentSheetSwitchesBetweenTheOpenWorkbooks()
        OpenModel()
        SelectElements(100)
        Dim frm = Coordination()
        Dim notes = Path.Combine(Path.GetTempPath, "notes.csv")
        ' The text in cell A1 makes this file a Status Information Document; Open names its one
        ' sheet "notes", puts "x" in column B and keeps both cells as text.
        File.WriteAllText(notes, "Status Information Document,x" & vbLf)
        OpenFile(frm, notes)

        Dim items = Ribbon(frm, "Current Sheet").DropDownItems
        Assert.Equal({"Current Model.xlsx", "notes.csv"}, items.Select(Function(i) i.Text))
        items(0).PerformClick()
        Assert.Equal({"Current Model.xlsx", "Model Information Document"}, {View(frm).ActiveWorkbook.Name, frmCoordination.CurrentDocType})
        items(1).PerformClick()
        Assert.Equal({"notes.csv", "Status Information Document"}, {View(frm).ActiveWorkbook.Name, frmCoordination.CurrentDocType})
    End Sub

    <Fact>
    Public Sub CompareListsChangedMissingAndNewElements()
        OpenModel(WithIDs)
        SelectElements(100, 101)
        Dim old = SaveAs(Coordination(), "old.xlsx")
        ' In the new model, 100 has a changed height and 101 has a new managed ID.
        OpenModel(WithIDs.Concat({"100 Unconnected Height=3500", "101 Managed Coordination ID=t|999"}).ToArray)
        SelectElements(100, 101)
        Dim frm = Coordination()
        OpenFile(frm, old)

        Click(frm, "Compare")

        Assert.Equal("Comparison Document.xlsx", View(frm).ActiveWorkbook.Name)
        Assert.Equal("Status Information Document", Cells(frm, "Info")(0, 0).Value)
        Dim walls = Cells(frm, "Walls")
        Assert.Equal({"100", "Height", "100"}, {walls(1, 0).Value, walls(1, 1).Value, walls(1, 7).Value})
        ' Under its new ID t|999, 101 matches no row of old.xlsx, so it is listed here as new and
        ' again in row 3 as missing, and row 4 is left empty.
        Assert.Equal({"101", "Not present in comparison model", "None(101)"}, {walls(2, 0).Value, walls(2, 1).Value, walls(2, 7).Value})
        Assert.Equal({"None", "Not present in this model", "101"}, {walls(3, 0).Value, walls(3, 1).Value, walls(3, 7).Value})
        Assert.Null(walls(4, 0).Value)
    End Sub

    <Fact>
    Public Sub StatusDocumentIsMadeFromTheModelInformationDocument()
        ' Only the first entry of WithIDs is used, so row 2 has no compare ID.
        OpenModel(WithIDs(0))
        SelectElements(100, 101)
        Dim frm = Coordination()

        Click(frm, "Status Document")

        Assert.Equal("Info Document.xlsx", View(frm).ActiveWorkbook.Name)
        Assert.Equal("Status Information Document", Cells(frm, "Info")(0, 0).Value)
        Dim walls = Cells(frm, "Walls")
        Assert.Equal({"ID:", "Status:", "Compare ID:"}, {walls(0, 0).Value, walls(0, 4).Value, walls(0, 7).Value})
        Assert.Equal({"100", "...", "100"}, {walls(1, 0).Value, walls(1, 1).Value, walls(1, 7).Value})
        Assert.Equal({"101", "...", Nothing}, {walls(2, 0).Value, walls(2, 1).Value, walls(2, 7).Value})
        Assert.False(Ribbon(frm, "Status Document").Enabled)
    End Sub

    <Fact>
    Public Sub ApprovedPendingAndRejectMarkTheSelectedRows()
        OpenModel(WithIDs)
        SelectElements(100, 101, 200, 400)
        Dim frm = Coordination()
        Click(frm, "Status Document")

        SelectRows(frm, "Walls", 1, 2)
        Click(frm, "Approved")
        SelectRows(frm, "Floors", 1, 1)
        Click(frm, "Pending")
        SelectRows(frm, "Structural Beams", 1, 1)
        Click(frm, "Reject")

        Dim marks = {Cells(frm, "Walls")(1, 4), Cells(frm, "Walls")(2, 4), Cells(frm, "Floors")(1, 4), Cells(frm, "Structural Beams")(1, 4)}
        Assert.Equal({"Approved", "Approved", "Pending", "Rejected"}, marks.Select(Function(c) c.Value))
        ' Offset (0, 1) from each mark is the cell to its right, for example Walls (1, 4) gives
        ' (1, 5), which must hold the user's name.
        Assert.All(marks, Sub(c) Assert.Equal(Environment.UserName, c(0, 1).Value))
    End Sub

    <Fact>
    Public Sub ApplyStatusWritesTheMarkedStatusesIntoTheModel()
        OpenModel(WithIDs)
        SelectElements(100, 101)
        Dim frm = Coordination()
        Click(frm, "Status Document")
        SelectRows(frm, "Walls", 1, 1)
        Click(frm, "Approved")

        Answer("Yes")
        Click(frm, "Apply Status")

        Assert.Equal("Approved", Param(100, "Coordination Status"))
        ' Row 2 was never marked, so 101 keeps no status, and answering Yes closes the window.
        Assert.Null(Param(101, "Coordination Status"))
        Assert.True(frm.IsDisposed)
    End Sub

    <Fact>
    Public Sub SettingsKeepsMaterialsCheckAndTolerance()
        OpenModel()
        SelectElements(100)
        Dim frm = Coordination()
        Dim materials As Boolean, tolerance As Decimal

        ' The values read at the second opening prove that the first OK kept them; the third
        ' opening only checks that the window stays open after saving again.
        Answer("OK", Sub(d) Settings(d, True, 0.5D))
        Click(frm, "Settings")
        Answer("Cancel", Sub(d)
                             materials = Controls(d).OfType(Of CheckBox).Single.Checked
                             tolerance = Controls(d).OfType(Of NumericUpDown).Single.Value
                         End Sub)
        Click(frm, "Settings")
        Answer("OK", Sub(d) Settings(d, False, 10D))
        Click(frm, "Settings")

        Assert.True(materials)
        Assert.Equal(0.5D, tolerance)
        Assert.True(frm.Visible)
    End Sub

End Class
