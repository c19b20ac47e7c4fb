' Keeps a status-tracking workbook in a SpreadsheetGear workbook view alongside the active Revit
' model, and passes status between the two. RibbonButton13_Click builds a "Status Information
' Document" from a "Model Information Document". The Approved, Pending and Rejected buttons then
' stamp a status and the Revit user name on the selected rows. RibbonButton14_Click writes column
' 4 of every data sheet into a Revit parameter inside one transaction, and clicking the grid
' selects the elements of the chosen rows. The handlers share CurrRow and currRange for the
' selection, CurrentDocType and CurrentDocName for the workbook, and IDMode to pick the ID column.
' Workbook access is bracketed by GetLock and ReleaseLock.
Imports System.Data.SqlClient
Imports System.Threading
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports System.Windows.Forms.VisualStyles
Imports System.Runtime.InteropServices
Imports System.IO
Imports SpreadsheetGear

Partial Public Class frmCoordination
    Inherits System.Windows.Forms.Form

    'Global Variables

    'Set Status
    Private Sub RibbonButton9_Click(sender As Object, e As EventArgs) Handles RibbonButton9.Click

        'Check For Header Row
        If CurrRow = 0 Then
            ' Row 0 carries the column titles written by RibbonButton13_Click, so stamping a
            ' status there would overwrite "Status:" and "Approver:".
            MsgBox("Cannot write this information into the header row...", vbOKOnly + vbInformation, "ZALMETIX")
            Return
        End If

        'Check if Current Document is a Status Sheet
        If Not CurrentDocType = "Status Information Document" Then
            ' CurrentDocType only takes this value once RibbonButton13_Click has built a status
            ' workbook, so the status buttons do nothing until that step has run.
            MsgBox("This is not a Status Information Document.", vbOKOnly + vbInformation, "ZALMETIX")
            Return
        End If

        'Set Status
        WorkbookView1.GetLock()
        Dim MyBook As IWorkbook = WorkbookView1.ActiveWorkbook
        Dim mycells = MyBook.ActiveWorksheet.Cells
        Dim count As Integer = 0
        ' Only the number of rows in currRange matters, and cells are addressed from CurrRow
        ' downward: a selection starting at row 3 that spans 2 rows writes rows 3 and 4. Columns 4
        ' and 5 are the "Status:" and "Approver:" columns of the header layout.
        For Each row As IRange In currRange.Rows
            mycells(CurrRow + count, 4).Value = "Approved"
            mycells(CurrRow + count, 5).Value = Rvtapp.Application.Username
            count = count + 1
        Next
        ' Widths are fitted once after the loop so both columns fit the longest new text.
        mycells(CurrRow, 4).EntireColumn.AutoFit()
        mycells(CurrRow, 5).EntireColumn.AutoFit()
        WorkbookView1.ReleaseLock()

    End Sub

    'Set Status
    Private Sub RibbonButton10_Click(sender As Object, e As EventArgs) Handles RibbonButton10.Click

        'Check For Header Row
        If CurrRow = 0 Then
            MsgBox("Cannot write this information into the header row...", vbOKOnly + vbInformation, "ZALMETIX")
            Return
        End If

        'Check if Current Document is a Status Sheet
        If Not CurrentDocType = "Status Information Document" Then
            MsgBox("This is not a Status Information Document.", vbOKOnly + vbInformation, "ZALMETIX")
            Return
        End If

        'Set Status
        WorkbookView1.GetLock()
        Dim MyBook As IWorkbook = WorkbookView1.ActiveWorkbook
        Dim mycells = MyBook.ActiveWorksheet.Cells
        Dim count As Integer = 0
        For Each row As IRange In currRange.Rows
            ' Same checks and write pattern as the Approved handler; only the stored word differs.
            mycells(CurrRow + count, 4).Value = "Pending"
            mycells(CurrRow + count, 5).Value = Rvtapp.Application.Username
            count = count + 1
        Next
        mycells(CurrRow, 4).EntireColumn.AutoFit()
        mycells(CurrRow, 5).EntireColumn.AutoFit()
        WorkbookView1.ReleaseLock()

    End Sub

    'Set Status
    Private Sub RibbonButton11_Click(sender As Object, e As EventArgs) Handles RibbonButton11.Click

        'Check For Header Row
        If CurrRow = 0 Then
            MsgBox("Cannot write this information into the header row...", vbOKOnly + vbInformation, "ZALMETIX")
            Return
        End If

        'Check if Current Document is a Status Sheet
        If Not CurrentDocType = "Status Information Document" Then
            MsgBox("This is not a Status Information Document.", vbOKOnly + vbInformation, "ZALMETIX")
            Return
        End If

        'Set Status
        WorkbookView1.GetLock()
        Dim MyBook As IWorkbook = WorkbookView1.ActiveWorkbook
        Dim mycells = MyBook.ActiveWorksheet.Cells
        Dim count As Integer = 0
        For Each row As IRange In currRange.Rows
            ' Same checks and write pattern as the Approved handler, writing "Rejected" instead.
            mycells(CurrRow + count, 4).Value = "Rejected"
            mycells(CurrRow + count, 5).Value = Rvtapp.Application.Username
            count = count + 1
        Next
        mycells(CurrRow, 4).EntireColumn.AutoFit()
        mycells(CurrRow, 5).EntireColumn.AutoFit()
        WorkbookView1.ReleaseLock()

    End Sub

    'Set Status In Current Revit File
    Private Sub RibbonButton14_Click(sender As Object, e As EventArgs) Handles RibbonButton14.Click

        'Check for Response
        Dim Response = MsgBox("Change the status of Revit elements according to the current Comparison-Sheet status entries?", vbYesNo)
        ' The confirmation comes before the document-type check, so answering Yes on another kind
        ' of workbook still ends at the type message.
        If Response = vbNo Then Exit Sub

        'Check if Current Document is a Status Sheet
        If Not CurrentDocType = "Status Information Document" Then
            MsgBox("This is not a Status Information Document.", vbOKOnly + vbInformation, "ZALMETIX")
            Return
        End If

        'Get Workbook and Worksheet
        WorkbookView1.GetLock()
        ' The workbook is fetched by CurrentDocName rather than taken from the active view, so the
        ' status document is read even when another workbook is displayed.
        Dim MyBook As IWorkbook = WorkbookView1.ActiveWorkbookSet.Workbooks(CurrentDocName)
        ' MySheet is reassigned for each data sheet inside the loop, so this first assignment to
        ' the Info sheet is replaced before any row is read.
        Dim MySheet As IRange = MyBook.Worksheets("Info").Cells

        'Create Transaction
        Dim tr As Transaction = Nothing
        Dim uidoc As UIDocument
        uidoc = Rvtapp.ActiveUIDocument
        ' One transaction covers every parameter edit and is committed only after all sheets are
        ' processed, so the whole write-back is applied as a single change.
        tr = New Transaction(uidoc.Document, "Coordination Tool")
        tr.Start()

        'Set Variables
        Dim elementid As Int32
        Dim elementstring As String

        'Get all Changes
        Dim mysheetcount As Integer = MyBook.Worksheets.Count
        ' Starting at 1 skips sheet 0, the Info sheet; with four worksheets, sheets 1 to 3 are
        ' read.
        For k As Integer = 1 To mysheetcount - 1 Step 1

            'Set Sheet
            MySheet = MyBook.Worksheets(k).Cells

            'Loop Rows
            For i As Integer = 1 To MyBook.Worksheets(k).UsedRange.RowCount - 1 Step 1

                'Get Id
                elementid = -1
                ' Both values are reset for each row. A failed parse then leaves -1, and an empty
                ' status cell leaves Nothing, instead of carrying over the previous row's values.
                elementstring = Nothing
                ' Any parse failure is swallowed here, so a row with a blank or non-numeric ID
                ' goes on with elementid = -1.
                Try
                    ' Column 0 holds the model ID and column 7 the compare ID, unwrapped from
                    ' "None(4512)" as in Dynamic Link. The toggle button chooses which one is used.
                    If IDMode = 0 Then
                        elementid = Convert.ToInt32(MySheet(i, 0).Value.ToString())
                    Else
                        elementid = Convert.ToInt32(MySheet(i, 7).Value.ToString().Replace("None(", "").Replace(")", ""))
                    End If
                    If MySheet(i, 4).Value IsNot Nothing Then
                        elementstring = MySheet(i, 4).Value.ToString()
                    End If
                Catch ex As Exception
                End Try

                'Set Status
                Try
                    'Get Document
                    Dim doc As Document = uidoc.Document

                    'Get Element
                    Dim oElem As Element
                    ' If no element matches the ID, the failure on the next lines falls to the
                    ' outer Catch, and that row is skipped without stopping the loop.
                    Dim LookupID As New ElementId(elementid)
                    oElem = doc.GetElement(LookupID)
                    Dim pset As ParameterSet = oElem.Parameters

                    ' Elements without a parameter named StatusString are left untouched. When it
                    ' exists, the value from column 4 (possibly Nothing) is handed to
                    ' SetParameterValue, and a failed set is ignored.
                    For Each para As Parameter In pset
                        If para.Definition.Name = StatusString Then
                            Try
                                'Define Parameter
                                Dim p As Parameter = oElem.LookupParameter(StatusString)

                                'Edit Parameter
                                SetParameterValue(p, elementstring)

                            Catch ex As Exception
                            End Try
                        End If
                    Next


                Catch ex As Exception
                End Try

            Next

        Next

        'Release Lock
        WorkbookView1.ReleaseLock()

        'Commit
        tr.Commit()
        ' The lock is released before the commit, and the form closes right after the commit.
        Me.Close()

    End Sub

    'Toggle ID Mode
    Private Sub RibbonButton15_Click(sender As Object, e As EventArgs) Handles RibbonButton15.Click
        ' IDMode 0 reads the ID from column 0. IDMode 1 reads the compare ID: column 7 in status
        ' documents, or the part after "|" in column 20 elsewhere. The icon changes so the current
        ' mode is visible.
        If IDMode = 0 Then
            IDMode = 1
            RibbonButton15.Image = My.Resources.Letter_C_blue_icon
        Else
            IDMode = 0
            RibbonButton15.Image = My.Resources.Letter_M_blue_icon
        End If
    End Sub

    Private Sub WorkbookView1_ActiveTabChanged(sender As Object, e As SpreadsheetGear.Windows.Forms.ActiveTabChangedEventArgs) Handles WorkbookView1.ActiveTabChanged
        ' Records the name of the sheet that just became active in ActiveSheetName.
        ActiveSheetName = e.Sheet.Name
    End Sub

    Private Sub RibbonButton13_Click(sender As Object, e As EventArgs) Handles RibbonButton13.Click

        'Get Current Document
        WorkbookView1.GetLock()
        Dim MyBook As IWorkbook = WorkbookView1.ActiveWorkbookSet.Workbooks(CurrentDocName)
        Dim MySheet As IRange = MyBook.Worksheets("Info").Cells
        ' Cell A1 of the Info sheet holds the document-type string; RibbonButton13_Click itself
        ' writes this cell for status documents.
        Dim currenttype As String = MySheet(0, 0).Value.ToString()

        'Check Current Document
        If Not currenttype = "Model Information Document" Then
            MsgBox("This function only supports Model Information Documents.", vbOKOnly + vbInformation, "ZALMETIX")
            ' The lock taken above must be released on this early exit too.
            WorkbookView1.ReleaseLock()
            Return
        End If

        'Create new Spreadsheet
        Dim MyNewBook As IWorkbook = WorkbookView1.ActiveWorkbookSet.Workbooks.Add
        ' The new book is saved to the temp folder straight away, so its Name becomes the file
        ' name that CurrentDocName stores below.
        MyNewBook.SaveAs(System.IO.Path.GetTempPath() & "\Info Document.xlsx", FileFormat.OpenXMLWorkbook)
        ' The first sheet is renamed "Info" because the type checks and the write-back find the
        ' sheet by that name.
        MyNewBook.Worksheets(0).Name = "Info"
        Dim MyNewSheet As IRange = MyNewBook.Worksheets(0).Cells

        'Set Info
        Dim IDGrab As IRange = MyNewBook.Worksheets("Info").Cells
        ' This string is the value that CurrentDocType is compared against throughout the form.
        IDGrab(0, 0).Value = "Status Information Document"
        IDGrab(1, 0).Value = "Date:"
        IDGrab(1, 1).Value = DateTime.Now
        IDGrab(2, 0).Value = "Extraction by:"
        IDGrab(2, 1).Value = Rvtapp.Application.Username
        IDGrab(0, 0).EntireColumn.AutoFit()
        IDGrab(0, 1).EntireColumn.AutoFit()
        MyNewBook.Worksheets("Info").WindowInfo.DisplayGridlines = False
        MyNewBook.Worksheets("Info").WindowInfo.DisplayHeadings = False

        'Set Current Document Type
        CurrentDocType = "Status Information Document"
        ' RibbonButton14_Click later uses this name to look the book up in the workbook set.
        CurrentDocName = MyNewBook.Name

        'Loop Sheets
        For k As Integer = 1 To MyBook.Worksheets.Count - 1 Step 1

            'Add Sheet
            MyNewBook.Worksheets.Add()

            'Set Sheet Name
            MyNewBook.Worksheets(k).Name = MyBook.Worksheets(k).Name

            'Set cells
            MyNewSheet = MyNewBook.Worksheets(k).Cells
            MySheet = MyBook.Worksheets(k).Cells

            'Set Header Row
            MyNewSheet(0, 0).Value = "ID:"
            ' These column positions are the ones the other handlers address: 4 and 5 by the
            ' status buttons, 0, 4 and 7 by the write-back, and 1 by the grid click.
            MyNewSheet(0, 1).Value = "Tracked Changes:"
            MyNewSheet(0, 2).Value = "Modifier:"
            MyNewSheet(0, 3).Value = "Modifier Comments:"
            MyNewSheet(0, 4).Value = "Status:"
            MyNewSheet(0, 5).Value = "Approver:"
            MyNewSheet(0, 6).Value = "Approver Comments:"
            MyNewSheet(0, 7).Value = "Compare ID:"

            'Set Header Row Font
            MyNewSheet(0, 0).EntireRow.Font.Bold = True
            MyNewSheet(0, 0).EntireRow.Font.Size = 12

            'Loop Rows
            For i As Integer = 1 To MyBook.Worksheets(k).UsedRange.RowCount - 1 Step 1

                'Set Initial Values
                If currenttype = "Model Information Document" Then
                    ' The model ID is copied as is, and column 1 gets a "..." placeholder for the
                    ' tracked changes.
                    MyNewSheet(i, 0).Value = MySheet(i, 0).Value
                    MyNewSheet(i, 1).Value = "..."

                    'Get Id
                    Try
                        ' Column 20 of the model sheet holds a "|"-separated value, and the part
                        ' after the first "|" becomes the compare ID: "x|123" gives "123". An
                        ' empty cell or one without "|" throws, and the compare ID cell stays
                        ' blank.
                        Dim GetString As String = MySheet(i, 20).Value.ToString()
                        Dim GetArray = GetString.Split("|"c)
                        Dim GetS As String = GetArray(1)
                        MyNewSheet(i, 7).Value = GetS
                    Catch ex As Exception
                    End Try
                End If

            Next

            'Set Column Widths
            MyNewSheet(0, 2).EntireColumn.AutoFit()
            MyNewSheet(0, 3).EntireColumn.AutoFit()
            MyNewSheet(0, 4).EntireColumn.AutoFit()
            MyNewSheet(0, 5).EntireColumn.AutoFit()
            MyNewSheet(0, 6).EntireColumn.AutoFit()
            MyNewSheet(0, 7).EntireColumn.AutoFit()

        Next

        'Active new Book
        WorkbookView1.ActiveWorkbook = MyNewBook
        ' The new status book is made the displayed workbook before the lock is released, so later
        ' clicks and status buttons act on it.
        WorkbookView1.ReleaseLock()

        'Disable Step 1 Button
        RibbonButton13.Enabled = False

        'Set Title
        Me.Text = "ZALMETIX | Coordination | " & CurrentDocType & " | " & CurrentDocName

    End Sub

    Private Sub RibbonButton16_Click(sender As Object, e As EventArgs) Handles RibbonButton16.Click
        Me.Visible = False
        ' The form is hidden while the settings dialog runs modally and is shown again once that
        ' dialog closes.
        Dim dlg = New frmSettings
        dlg.ShowDialog()
        Me.Visible = True
    End Sub

    Private Sub WorkbookView1_Click(sender As Object, e As EventArgs) Handles WorkbookView1.Click

        'Check Status
        If CurrRow = 0 Then Exit Sub

        'Check if Select is on
        Dim checkedstate = RibbonButton1.Checked
        ' Clicking the grid selects elements only while RibbonButton1 is checked.
        If checkedstate = True Then

            'Set Array
            Dim intArray() As Integer
            Dim insert As Integer = 0
            Dim ItemList As New List(Of Int32)

            'Loop Through Rows
            Dim count As Integer = 0
            ' i starts at CurrRow and advances once per row of currRange, so a three-row selection
            ' starting at row 5 reads rows 5, 6 and 7.
            Dim i As Integer = count + CurrRow
            Do While Not count = currRange.RowCount

                Dim element_id As Integer
                Dim myworkbook As IWorkbook
                Dim myactivesheet As IRange

                'Get Workbook and Worksheet
                WorkbookView1.GetLock()
                myworkbook = WorkbookView1.ActiveWorkbook
                myactivesheet = myworkbook.ActiveWorksheet.Cells
                Try
                    'Ignore Not Present In This Model Comparison
                    If myactivesheet(i, 1).Value.ToString() = "Not present in this model" Then
                    Else

                        'Get Element ID
                        If IDMode = 0 Then
                            Try
                                ' A bad ID in mode 0 shows a message but does not stop the loop;
                                ' the row is simply not added.
                                element_id = Convert.ToInt32(myactivesheet(i, 0).Value.ToString())
                                ItemList.Add(element_id)
                            Catch ex As Exception
                                MsgBox("Could not locate the element id", vbOKOnly + vbInformation, "ZALMETIX")
                            End Try
                        Else
                            ' In mode 1, status documents keep the compare ID in column 7 wrapped
                            ' in "None(...)", while other documents keep it after the "|" in
                            ' column 20.
                            If CurrentDocType = "Status Information Document" Then

                                Dim GetInt As String = myactivesheet(i, 7).Value.ToString()
                                GetInt = GetInt.Replace("None(", "")
                                GetInt = GetInt.Replace(")", "")
                                element_id = CInt(GetInt)
                                ItemList.Add(element_id)
                            Else
                                Dim GetString As String = myactivesheet(i, 20).Value.ToString()
                                Dim GetArray = GetString.Split("|"c)
                                Dim GetS As String = GetArray(1)

                                element_id = CInt(GetS)
                                ItemList.Add(element_id)
                            End If
                        End If

                        'Check If Selection OUt of Range
                        If CurrRow > WorkbookView1.ActiveWorksheet.UsedRange.RowCount - 1 Then
                            WorkbookView1.ReleaseLock()
                            Exit Sub
                        End If

                    End If

                    WorkbookView1.ReleaseLock()
                Catch ex As Exception
                    ' Any failure while reading a row, such as an empty cell whose Value is
                    ' Nothing, skips that row and still releases the lock.
                    WorkbookView1.ReleaseLock()
                End Try

                count += 1
                i += 1
            Loop

            'Check For Empty
            If ItemList.Count = 0 Then
                ' When no row produced an ID, nothing is selected.
                Exit Sub
            End If

            'Check For One Item
            If ItemList.Count > 1 Then
                ' The list is copied into an array grown by one slot per item, so three IDs end up
                ' in intArray(0) to intArray(2).
                For Each item As Integer In ItemList
                    ReDim Preserve intArray(0 To insert)
                    intArray(insert) = item
                    insert += 1
                Next
                SelectGoed(intArray)
            Else
                ' A single ID is passed to SelectGoed on its own rather than as a one-element
                ' array.
                SelectGoed(ItemList(0))
            End If

        End If

    End Sub
    
End Class

''' <summary>
''' A RibbonButton subclass that adds two string properties, a workbook name and a person name, each
''' stored in a private field with no other logic.
''' </summary>
Public Class xRibbonButton
    Inherits RibbonButton
    Private xWbName As String
    Private xNameofP As String
    Public Property xWorkbookName() As String
        Get
            Return xWbName
        End Get
        Set(ByVal value As String)
            xWbName = value
        End Set
    End Property
    Public Property xNameofPerson() As String
        Get
            Return xNameofP
        End Get
        Set(ByVal value As String)
            xNameofP = value
        End Set
    End Property
End Class
