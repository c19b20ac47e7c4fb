' The Status Update window, opened as its command opens it, on the changes the add-in recorded.
Public Class StatusUpdateTests
    Inherits Harness

    <Fact>
    Public Sub StatusUpdateListsEachModifiedElementOnceWithItsLatestStatus()
        ' Wall 100 is modified twice and floor 200 once.
        OpenModel("100 Managed Coordination ID=t|100", "100 Coordination Status=Approved", "200 Managed Coordination ID=t|200",
                  "200 Coordination Status=Rejected")
        Modify(100, "Unconnected Height", "3500")
        Modify(100, "Coordination Status", "Pending")
        Modify(200, "Thickness", "300")

        Dim frm = Run(New ZALMETIXStatUpdate)

        Dim list = Cells(frm, "Modifications")
        Assert.Equal({"ID", "Status", "Managed ID"}, {list(0, 0).Value, list(0, 1).Value, list(0, 2).Value})
        ' Wall 100 appears once, with the status set by its later edit; floor 200 keeps its
        ' unchanged Rejected status.
        Assert.Equal({"100", "Pending", "t|100"}, {list(1, 0).Value, list(1, 1).Value, list(1, 2).Value})
        Assert.Equal({"200", "Rejected", "t|200"}, {list(2, 0).Value, list(2, 1).Value, list(2, 2).Value})
        ' Row 3 is empty, so exactly two elements are listed.
        Assert.Null(list(3, 0).Value)
    End Sub

    <Fact>
    Public Sub PendingIgnoreApplyClearAndDynamicLinkWorkOnTheListedElements()
        OpenModel()
        For Each id In {100, 101, 200, 300, 400}
            ' Setting each ID in a "Modify" transaction records these five elements, in this
            ' order.
            Modify(id, "Managed Coordination ID", "t|" & id)
        Next
        Dim frm = Run(New ZALMETIXStatUpdate)

        Click(frm, "Dynamic Link")
        SelectRows(frm, "Modifications", 1, 2)
        ' With Dynamic Link on, grid rows 1 and 2 select elements 100 and 101 in the model.
        Assert.Equal({100, 101}, Selected())
        Click(frm, "Pending")
        SelectRows(frm, "Modifications", 5, 6)
        Assert.Equal({400}, Selected())
        ' Writes an id that is not in the model into row 6, so choosing it opens the not-found
        ' dialog, answered OK.
        View(frm).Controls.OfType(Of DataGridView).Single()(0, 6).Value = "999"
        Answer("OK")
        SelectRows(frm, "Modifications", 6, 6)
        Assert.Equal({"Could not locate the element in the current model."}, Shown)
        SelectRows(frm, "Modifications", 3, 4)
        Click(frm, "Ignore")
        Click(frm, "Apply")

        ' Element 400 was never marked, so Apply leaves it without a status.
        Assert.Equal({"Pending", "Pending", "Ignore", "Ignore", Nothing}, {100, 101, 200, 300, 400}.Select(Function(i) Param(i, "Coordination Status")))
        ' Apply rewrites the managed ID, keeping the element id after the pipe.
        Assert.Matches("^\d+/\d+/\d+ - \d+:\d+:\d+ - \(\d+\)\|100$", Param(100, "Managed Coordination ID"))
        ' Apply empties the record; a new edit is recorded again until Clear empties it.
        Assert.Empty(RecordsOffice.strIDs)
        Modify(500, "Volume", "0.3")
        Assert.Equal({"500"}, RecordsOffice.strIDs)
        Click(frm, "Clear")
        Assert.Empty(RecordsOffice.strIDs)
    End Sub

End Class
