' The rules, branches and error paths that the tools rest on.
Public Class RuleTests
    Inherits Harness

    ''' <summary>
    ''' The element ids on every sheet of the active workbook but Info.
    ''' </summary>
    Private Shared Function Exported(frm As Form) As String()
        ' Skips the first sheet (Info), then reads column 0 of rows 1 through RowCount-1 of each
        ' remaining sheet, because row 0 is the header; a sheet holding only its header gives
        ' Range(1, 0) and adds no ids.
        Return View(frm).ActiveWorkbook.Worksheets.Skip(1).SelectMany(
            Function(s) Enumerable.Range(1, s.UsedRange.RowCount - 1).Select(Function(r) CStr(s.Cells(r, 0).Value))).ToArray
    End Function

    ''' <summary>
    ''' Each filter button must export only the elements whose status it names, and an empty
    ''' selection must not ask for a filter at all.
    ''' </summary>
    <Fact>
    Public Sub ExportFilterKeepsTheStatusesTheButtonAsksFor()
        ' Element 400 gets no status, so it is kept by All Elements and All but Approved and
        ' dropped by the three single-status filters.
        OpenModel("100 Coordination Status=Approved", "101 Coordination Status=Pending", "200 Coordination Status=Rejected",
                  "300 Coordination Status=Ignore")
        For Each choice In {"All Elements=100 101 200 300 400", "All but Approved=101 200 300 400", "Pending Only=101",
                            "Rejected Only=200", "Ignored Only=300"}
            ' Text before "=" is the filter button to click and text after it is the expected ids
            ' in export order, e.g. "Pending Only=101" expects only element 101.
            Dim parts = choice.Split("="c)
            SelectElements(100, 101, 200, 300, 400)
            ' Coordination queues the filter answer before running the command, because the filter
            ' dialog is modal and Run would block until the timer answers it.
            Dim frm = Coordination(parts(0))
            Assert.Equal(parts(1).Split(" "c), Exported(frm))
            frm.Dispose()
        Next

        ' No filter answer is queued here; the timer is still running and would close and record
        ' any dialog that opened.
        SelectElements()
        Dim none = Run(New ZALMETIXSelectStuff)
        Assert.Equal({"Info"}, View(none).ActiveWorkbook.Worksheets.Select(Function(s) s.Name))
        Assert.Equal(0.0, Cells(none, "Info")(3, 1).Value)
        ' The five filter dialogs of the loop account for all of Shown, so the empty selection
        ' opened no dialog.
        Assert.Equal(5, Shown.Count)
    End Sub

    ''' <summary>
    ''' Exports walls 100 and 101 and floor 200, saves that as the comparison, then exports the model
    ''' with the edits and compares the two in the window it returns.
    ''' </summary>
    Private Function Compared(materials As Boolean, ParamArray edits As String()) As Form
        ' Both models carry the same managed IDs "t|id", so the second export can be matched row
        ' by row against the saved one.
        OpenModel(WithIDs)
        SelectElements(100, 101, 200)
        Dim old = SaveAs(Coordination(), "old.xlsx")
        OpenModel(WithIDs.Concat(edits).ToArray)
        SelectElements(100, 101, 200)
        Dim frm = Coordination()
        ' The Settings answer is queued before its button is clicked, because the modal dialog
        ' holds Click until the timer fills it in and presses OK.
        Answer("OK", Sub(d) Settings(d, materials, 10D))
        Click(frm, "Settings")
        OpenFile(frm, old)
        Click(frm, "Compare")
        Return frm
    End Function

    <Fact>
    Public Sub CompareSnapsNumbersToTheToleranceAndComparesMaterialsOnlyWhenAsked()
        ' With materials off and tolerance 10, only wall 101 is listed, as a Height change, and
        ' row 2 is empty, so wall 100's 3004 height and material edit produce no row.
        Dim walls = Cells(Compared(False, "100 Unconnected Height=3004", "100 materials=11", "101 Unconnected Height=3006"), "Walls")
        Assert.Equal({"101", "Height", Nothing}, {walls(1, 0).Value, walls(1, 1).Value, walls(2, 0).Value})

        Dim frm = Compared(True, "100 Unconnected Height=3004", "100 materials=11")
        walls = Cells(frm, "Walls")
        ' Turning materials on lists wall 100 as a Material change while its 3004 height still
        ' gives no row.
        Assert.Equal({"100", "Material", Nothing}, {walls(1, 0).Value, walls(1, 1).Value, walls(2, 0).Value})
        ' Puts the setting back to materials off before the test ends.
        Answer("OK", Sub(d) Settings(d, False, 10D))
        Click(frm, "Settings")
    End Sub

    <Fact>
    Public Sub CompareNamesEachChangedFloorValueAfterItsOwnColumn()
        ' The edit is made to "Height Offset From Level", yet the sheet reports it under "Level
        ' Offset".
        Dim floors = Cells(Compared(False, "200 Height Offset From Level=100"), "Floors")
        Assert.Equal({"200", "Level Offset", Nothing}, {floors(1, 0).Value, floors(1, 1).Value, floors(2, 0).Value})
    End Sub

    <Fact>
    Public Sub DynamicLinkTakesTheKeyAfterThePipeAndUnwrapsNoneCompareIDs()
        ' Wall 100 changes beyond the tolerance and wall 101's key changes from 101 to 999, so 101
        ' no longer matches its saved row.
        Dim frm = Compared(False, "100 Unconnected Height=3500", "101 Managed Coordination ID=t|999")
        Dim walls = Cells(frm, "Walls")
        Click(frm, "Dynamic Link")
        Click(frm, "Toggle ID")
        Assert.Equal({"None(101)", "Not present in this model"}, {walls(2, 7).Value, walls(3, 1).Value})
        ' With Dynamic Link on, choosing row 3, whose element is not present, opens no "Could not"
        ' dialog.
        SelectRows(frm, "Walls", 3, 3)
        Assert.Empty(Shown.Where(Function(s) s.StartsWith("Could not")))
        ' Row 2 opens the not-found dialog, which the timer closes and records because no answer
        ' is waiting; choosing rows 1 and 2 together adds exactly one more.
        SelectRows(frm, "Walls", 2, 2)
        Assert.Equal("Could not locate the element in the current model.", Shown.Last)
        SelectRows(frm, "Walls", 1, 2)
        Assert.Equal(2, Shown.Where(Function(s) s.StartsWith("Could not")).Count)
    End Sub

    <Fact>
    Public Sub SetParameterValueSetsByStorageTypeOrFailsWithInvalidValueInput()
        OpenModel()
        Dim height = Doc.GetElement(New ElementId(100)).LookupParameter("Unconnected Height")
        Dim status = Doc.GetElement(New ElementId(100)).LookupParameter("Coordination Status")
        ' One transaction is started for all the sets below, since Revit parameters can only be
        ' set inside an open transaction.
        Call New Transaction(Doc, "Modify").Start()

        frmCoordination.SetParameterValue(height, "3500")
        Assert.Equal("3500", height.AsValueString)
        frmCoordination.SetParameterValue(height, 12.5)
        Assert.Equal("12.5", height.AsValueString)
        frmChanges.SetParameterValue(status, "Pending")
        Assert.Equal("Pending", status.AsString)
        ' A text value that is not a number for a numeric parameter, and Nothing for a text
        ' parameter, both fail with the same message.
        Assert.Equal("Invalid Value Input!", Assert.Throws(Of Exception)(Sub() frmCoordination.SetParameterValue(height, "high")).Message)
        Assert.Equal("Invalid Value Input!", Assert.Throws(Of Exception)(Sub() frmChanges.SetParameterValue(status, Nothing)).Message)
    End Sub

    <Fact>
    Public Sub StatusButtonsRefuseTheHeaderRowAndOtherDocuments()
        OpenModel(WithIDs)
        SelectElements(100)
        Dim frm = Coordination()
        SelectRows(frm, "Walls", 1, 1)
        ' Marking a row of a comparison sheet is refused with "This is not a Status Information
        ' Document.", which the timer closes unanswered.
        Click(frm, "Approved")
        Answer("Yes")
        ' The confirmation is answered Yes, yet Apply Status is refused again and the height cell
        ' keeps "3000".
        Click(frm, "Apply Status")
        Assert.Equal("3000", Cells(frm, "Walls")(1, 4).Value)

        Click(frm, "Status Document")
        ' After switching to the Status Document, row 0 is the header, so Pending is refused and
        ' the cell keeps "Status:".
        SelectRows(frm, "Walls", 0, 0)
        Click(frm, "Pending")
        Assert.Equal("Status:", Cells(frm, "Walls")(0, 4).Value)
        ' Skip(1) drops the filter dialog that Coordination opened.
        Assert.Equal({"This is not a Status Information Document.",
                      "Change the status of Revit elements according to the current Comparison-Sheet status entries?",
                      "This is not a Status Information Document.", "Cannot write this information into the header row..."}, Shown.Skip(1))
    End Sub

    <Fact>
    Public Sub ApplyStatusWritesOnlyMarkedRowsOfElementsInTheModel()
        Dim frm = Compared(False, "100 Unconnected Height=3500", "101 Managed Coordination ID=t|999")
        SelectRows(frm, "Walls", 1, 1)
        Click(frm, "Approved")
        SelectRows(frm, "Walls", 3, 3)
        ' Row 3 is the saved element that is not present in this model, so its Reject has no
        ' element to reach.
        Click(frm, "Reject")

        Answer("Yes")
        Click(frm, "Apply Status")

        Assert.Equal("Approved", Param(100, "Coordination Status"))
        ' Wall 101 keeps no status, so only the marked row whose element exists was written.
        Assert.Null(Param(101, "Coordination Status"))

        ' The two managed IDs are swapped between walls 100 and 101.
        OpenModel("100 Managed Coordination ID=t|101", "101 Managed Coordination ID=t|100")
        SelectElements(100, 101)
        frm = Coordination()
        Click(frm, "Status Document")
        SelectRows(frm, "Walls", 1, 1)
        Click(frm, "Approved")
        Click(frm, "Toggle ID")
        Answer("Yes")
        Click(frm, "Apply Status")
        ' With Toggle ID on, the status reaches 101 and not 100, so the row is matched through the
        ' swapped managed IDs.
        Assert.Equal({Nothing, "Approved"}, {Param(100, "Coordination Status"), Param(101, "Coordination Status")})

        frm = Compared(False, "101 Managed Coordination ID=t|999")
        Click(frm, "Toggle ID")
        SelectRows(frm, "Walls", 1, 1)
        Click(frm, "Pending")
        Answer("Yes")
        Click(frm, "Apply Status")
        Assert.Equal("Pending", Param(101, "Coordination Status"))
    End Sub

    <Fact>
    Public Sub FailedCompareSaveAndOpenLeaveTheViewDrawing()
        ' Reads the value the grid shows, not the workbook cell, to check that the view still
        ' draws after each failure.
        Dim drawn = Function(f As Form, row As Integer, column As Integer) View(f).Controls.OfType(Of DataGridView).Single()(column, row).Value
        ' A managed ID with no pipe makes the comparison throw; the window stays open and is taken
        ' as the last open form.
        Assert.ThrowsAny(Of Exception)(Function() Compared(False, "101 Managed Coordination ID=abc"))
        Dim frm = Application.OpenForms.Cast(Of Form).Last
        Dim items = Ribbon(frm, "Current Sheet").DropDownItems
        items(0).PerformClick()
        Assert.Equal(Doc.PathName, drawn(frm, 4, 1))

        Dim held = Path.Combine(Path.GetTempPath, "held.xlsx")
        ' FileShare.None holds the file open so the save throws, while the Current Sheet menu
        ' still switches the view.
        Using New FileStream(held, FileMode.Create, FileAccess.ReadWrite, FileShare.None)
            Answer("Save", Sub(d) Controls(d).OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = held)
            Answer("OK")
            Assert.ThrowsAny(Of Exception)(Sub() Click(frm, "Save"))
            items(2).PerformClick()
            Assert.Equal("Status Information Document", drawn(frm, 0, 0))
        End Using

        Dim bad = Path.Combine(Path.GetTempPath, "bad.xlsx")
        File.WriteAllText(bad, "not a workbook")
        ' Text that is not a workbook makes Open throw, after which the first sheet still draws
        ' with the model path.
        Assert.ThrowsAny(Of Exception)(Sub() OpenFile(frm, bad))
        items(0).PerformClick()
        Assert.Equal(Doc.PathName, drawn(frm, 4, 1))
    End Sub

    <Fact>
    Public Sub RunIDsOnlyAndPendingStampWhileCancelAndNoWriteNothingAndShowTheWindowAgain()
        OpenModel("100 Coordination Status=Rejected")
        SelectElements(100)
        Dim frm = Coordination()

        ' Cancel, and No after each choice, must write nothing and leave the window visible.
        Answer("Cancel")
        Click(frm, "Run IDs")
        Assert.True(frm.Visible)
        For Each choice In {"Assign IDs Only", "Assign IDs + Approve", "Assign IDs + Pending"}
            Answer(choice)
            Answer("No")
            Click(frm, "Run IDs")
            Assert.True(frm.Visible)
        Next
        Assert.Null(Param(100, "Managed Coordination ID"))
        Assert.Equal("Rejected", Param(100, "Coordination Status"))

        For Each choice In {"Assign IDs Only=Rejected", "Assign IDs + Pending=Pending"}
            frm = Coordination()
            Answer(choice.Split("="c)(0))
            Answer("Yes")
            Answer("OK")
            Click(frm, "Run IDs")
            Assert.Matches("\|100$", Param(100, "Managed Coordination ID"))
            Assert.Equal(choice.Split("="c)(1), Param(100, "Coordination Status"))
            ' Clears the ID so that the next round starts again from an element without one.
            Modify(100, "Managed Coordination ID", "")
        Next
    End Sub

    <Fact>
    Public Sub GetIDAndSetIDNeedOneSelectedElementAndACapturedID()
        OpenModel(WithIDs)
        SelectElements(100)
        Dim frm = Coordination()
        ' Set ID before any Get ID, Get ID on two elements, and Get ID on none each stop with
        ' their own message, recorded in order after the filter dialog.
        Click(frm, "Set ID")
        SelectElements(100, 101)
        Click(frm, "Get ID")
        SelectElements()
        Click(frm, "Get ID")

        Assert.Equal({"No ID set. Use 'Get ID' first.", "Only one selected object allowed for this tool", "Select an element first."},
                     Shown.Skip(1))
        ' Wall 101 keeps its own ID, so nothing was copied.
        Assert.Equal("t|101", Param(101, "Managed Coordination ID"))
    End Sub

    <Fact>
    Public Sub ChangeRecorderSkipsTheToolsOwnTransactionsAndElementsWithoutStatus()
        OpenModel()
        ' Modify(1, "Elevation", ...) changes element 1, which has no coordination status, and is
        ' not recorded.
        Modify(1, "Elevation", "100")
        ' Status changes made in transactions named "Coordination Tool" and "Coordination Update"
        ' are not recorded.
        For Each tool In {"Coordination Tool", "Coordination Update"}
            Dim t As New Transaction(Doc, tool)
            t.Start()
            Doc.GetElement(New ElementId(100)).LookupParameter("Coordination Status").Set("Approved")
            t.Commit()
        Next
        Assert.Empty(RecordsOffice.strIDs)

        ' A user's "Modify" transaction on a status is recorded as the element id and its new
        ' status.
        Modify(101, "Coordination Status", "Rejected")
        Assert.Equal({"101"}, RecordsOffice.strIDs)
        Assert.Equal({"Rejected"}, RecordsOffice.strStats)
    End Sub

End Class
