' Builds a comparison report from two extracted-model workbooks held in WorkbookView1's workbook
' set: "Current Model.xlsx" and the workbook named by CompareDocName. The single click handler
' locks the view, then creates and saves a new report workbook and lists it on a ribbon drop-down.
' It warns about sheets found on only one side, then mirrors the current model's sheets into the
' report. For six element categories it pairs rows by a tracking key taken from column 20 and
' writes one report row per changed, missing or extra element. Both inputs are read by absolute
' cell position, with row 0 as the header. The form-level CurrentDocType and CurrentDocName are
' set while the lock is held and only shown in the window title after it is released.
Imports System.Threading
Imports ZALMETIX.RevitLookup
Imports System.IO
Imports SpreadsheetGear
Imports System.Windows.Controls
Imports ZALMETIX.CoordinationClasses
Imports System.Windows.Forms
Imports Autodesk.Revit.DB


Partial Public Class frmCoordination
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Each category block follows the same pattern, with its own column map and labels. If the
    ''' category is absent from the comparison workbook, every current row is listed as absent.
    ''' Otherwise three passes run: current rows are paired with comparison rows by tracking key,
    ''' and only rows with differences are written; unpaired current rows are listed as absent;
    ''' comparison rows whose key is not in the current sheet are appended last. Exceptions from
    ''' cell reads or conversions are not caught at this level, so they propagate to the caller
    ''' after the lock is released.
    ''' </summary>
    Private Sub RibbonButton6_Click(sender As Object, e As EventArgs) Handles RibbonButton6.Click


        'Lock Status Information Document
        WorkbookView1.GetLock()
        ' Everything up to End Try runs under the view lock, and Finally releases it even when a
        ' read or conversion throws. In that case the handler leaves before RibbonPanel4 is
        ' enabled and before the title is updated, because those lines follow End Try.
        Try

        Dim CurrentWB As SpreadsheetGear.IWorkbook
        ' The current model must already be open in the view's workbook set under exactly this
        ' name; all reads of the current model go through this reference.
        CurrentWB = WorkbookView1.ActiveWorkbookSet.Workbooks("Current Model.xlsx")

        Dim CompareWB As SpreadsheetGear.IWorkbook
        ' CompareDocName is form state set before this click; it selects which open workbook plays
        ' the comparison role.
        CompareWB = WorkbookView1.ActiveWorkbookSet.Workbooks(CompareDocName)

        'Create a new workbook to store the Status Information Information Document
        Dim IInfoWB As IWorkbook
        ' Adding the report to the same workbook set lets WorkbookView1 display it at the end
        ' without opening anything.
        IInfoWB = WorkbookView1.ActiveWorkbookSet.Workbooks.Add

        Dim ws_temp As IWorksheet

        ' Saving at once gives the workbook the name "Comparison Document.xlsx", which the ribbon
        ' button and CurrentDocName rely on. The file on disk holds the blank workbook as it was
        ' at this moment, because nothing later in this handler saves it again.
        IInfoWB.SaveAs(Path.GetTempPath & "\Comparison Document.xlsx", SpreadsheetGear.FileFormat.OpenXMLWorkbook)
        ' Each run creates a new drop-down entry, so running the comparison several times leaves
        ' one button per run, all showing the same saved name.
        Dim NewCompareButton As New xRibbonButton()
        NewCompareButton.Text = IInfoWB.Name
        ' xWorkbookName carries the report workbook's name alongside the display text, so the
        ' entry keeps its target even if Text is changed.
        NewCompareButton.xWorkbookName = IInfoWB.Name
        RibbonButton12.DropDownItems.Add(NewCompareButton)


        ' The item just added is the last one, at Count - 1.
        Dim cnt As Integer = RibbonButton12.DropDownItems.Count
        ' Only the new entry is wired here; earlier entries keep the handlers attached on earlier
        ' runs, so no entry receives ClickWorkbook twice.
        AddHandler RibbonButton12.DropDownItems.Item(cnt - 1).Click, AddressOf ClickWorkbook


        ' A new workbook starts with a sheet at index 0; renaming it makes it the report's Info
        ' page. The category sheets are added behind it further down.
        ws_temp = IInfoWB.Worksheets(0)
        ws_temp.Name = "Info"

        ' Both counts include each workbook's first sheet, so the name checks below also compare
        ' the Info sheets.
        Dim CurrentCount As Integer = CurrentWB.Worksheets.Count
        Dim CompareCount As Integer = CompareWB.Worksheets.Count
        ' Reused by both name checks and reset for each sheet examined.
        Dim matchFound1 As Boolean

        ' Each current sheet name is looked up by exact string equality among the comparison
        ' sheets. For a current workbook with 4 sheets and a comparison workbook with 3, this
        ' makes at most 12 name tests.
        For i = 0 To CurrentCount - 1
            matchFound1 = False
            Dim s1 As String = CurrentWB.Worksheets(i).Name
            ' The inner scan stops at the first equal name, so duplicate names in the comparison
            ' workbook make no difference.
            For y = 0 To CompareCount - 1
                Dim s2 As String = CompareWB.Worksheets(y).Name
                If s1 = s2 Then
                    matchFound1 = True
                    Exit For
                End If
            Next
            ' One message box appears per unmatched sheet. The messages are informational only:
            ' the run continues, and such a category is later reported row by row as absent from
            ' the comparison model.
            If matchFound1 = False Then
                MsgBox("This comparison test does not contain objects of type: " & s1 & " in the comparison model", MsgBoxStyle.Information, "ZALMETIX")

            End If
        Next

        ' The reverse check. A category that exists only in the comparison workbook gets this
        ' message and nothing else, because report sheets and category flags for processing come
        ' from the current model.
        For y = 0 To CompareCount - 1
            matchFound1 = False
            Dim s2 As String = CompareWB.Worksheets(y).Name
            For i = 0 To CurrentCount - 1
                Dim s1 As String = CurrentWB.Worksheets(i).Name
                If s1 = s2 Then
                    matchFound1 = True
                    Exit For
                End If
            Next

            If matchFound1 = False Then
                MsgBox("This comparison test does not contain objects of type: " & s2 & " in the current model", MsgBoxStyle.Information, "ZALMETIX")
            End If
        Next

        ' Each flag without the suffix 1 records that the current model has a sheet of that
        ' category. A category block only runs when that flag is set.
        Dim WallBool As Boolean = False
        Dim FloorsBool As Boolean = False
        Dim ColumnsBool As Boolean = False
        Dim BeamsBool As Boolean = False
        Dim FootingsBool As Boolean = False
        Dim WallFoundationsBool As Boolean = False

        ' The flags ending in 1 record the same for the comparison model. They decide between
        ' listing every current row as absent and the full row-by-row comparison.
        Dim WallBool1 As Boolean = False
        Dim FloorsBool1 As Boolean = False
        Dim ColumnsBool1 As Boolean = False
        Dim BeamsBool1 As Boolean = False
        Dim FootingsBool1 As Boolean = False
        Dim WallFoundationsBool1 As Boolean = False

        ' The loop starts at 1 to skip the current model's first sheet, which already has the
        ' report's Info sheet as its counterpart. One report sheet is added per remaining sheet
        ' and given the same name, so a sheet of an unhandled category is created but left empty.
        For r = 1 To CurrentWB.Worksheets.Count - 1
            IInfoWB.Worksheets.Add
            ' The sheet at index r is read back as the one just added. This keeps report sheet r
            ' aligned with current sheet r, and lets the category blocks later find their output
            ' sheet by name.
            IInfoWB.Worksheets(r).Name = CurrentWB.Worksheets(r).Name
            ' The six name tests are independent Ifs, so a sheet name sets at most one flag. A
            ' name that matches none of the six only produces an empty report sheet.
            If IInfoWB.Worksheets(r).Name = "Walls" Then
                WallBool = True
            End If
            If IInfoWB.Worksheets(r).Name = "Floors" Then
                FloorsBool = True
            End If
            If IInfoWB.Worksheets(r).Name = "Structural Columns" Then
                ColumnsBool = True
            End If
            If IInfoWB.Worksheets(r).Name = "Structural Beams" Then
                BeamsBool = True
            End If
            If IInfoWB.Worksheets(r).Name = "Structural Footings" Then
                FootingsBool = True
            End If
            If IInfoWB.Worksheets(r).Name = "Wall Foundations" Then
                WallFoundationsBool = True
            End If

        Next

        ' This pass only sets the comparison flags. No report sheets are created from the
        ' comparison workbook.
        For r = 1 To CompareWB.Worksheets.Count - 1
            If CompareWB.Worksheets(r).Name = "Walls" Then
                WallBool1 = True
            End If
            If CompareWB.Worksheets(r).Name = "Floors" Then
                FloorsBool1 = True
            End If
            If CompareWB.Worksheets(r).Name = "Structural Columns" Then
                ColumnsBool1 = True
            End If
            If CompareWB.Worksheets(r).Name = "Structural Beams" Then
                BeamsBool1 = True
            End If
            If CompareWB.Worksheets(r).Name = "Structural Footings" Then
                FootingsBool1 = True
            End If
            If CompareWB.Worksheets(r).Name = "Wall Foundations" Then
                WallFoundationsBool1 = True
            End If

        Next

        ' InfoCells addresses the report's Info page for the header block below.
        Dim InfoCells As SpreadsheetGear.IRange
        ' Naming: InfoSheet is the report sheet being written, InfoSheet1 the current-model grid
        ' being read, and CheckSheet1 the comparison grid. These first bindings to the Info sheets
        ' are placeholders that every category block rebinds before use.
        Dim InfoSheet As IRange = IInfoWB.Worksheets("Info").Cells
        ' Sheet and CheckSheet are used ranges that only supply RowCount, which bounds the row
        ' loops. Because the reads then go through full Cells grids by absolute index, the loops
        ' assume each used range begins at the first row of its sheet.
        Dim Sheet As IRange = CurrentWB.Worksheets("Info").UsedRange
        Dim CheckSheet As IRange = CompareWB.Worksheets("Info").UsedRange
        ' Reading through Cells instead of the used range keeps the column numbers used below
        ' absolute: column 20 is always the twenty-first column, wherever the used range starts.
        Dim InfoSheet1 As IRange = CurrentWB.Worksheets("Info").Cells
        Dim CheckSheet1 As IRange = CompareWB.Worksheets("Info").Cells

        InfoCells = IInfoWB.Worksheets("Info").Cells

        'Information sheet on Status Information Information Document
        InfoCells.Item(0, 0).Value = "Status Information Document"
        ' The label and value share row 1. The value is stored as a date, so its display follows
        ' the cell format.
        InfoCells.Item(1, 0).Value = "Date:"
        InfoCells.Item(1, 1).Value = Date.Now
        InfoCells.Item(2, 0).Value = "Extraction by:"
        ' The user name comes from the running Revit application held in Rvtapp, not from the
        ' workbooks being compared.
        InfoCells.Item(2, 1).Value = Rvtapp.Application.Username

        ' The columns are autofitted after the text is written so that the long title and the date
        ' both fit.
        InfoCells.Item(0, 0).EntireColumn.AutoFit()
        InfoCells.Item(0, 1).EntireColumn.AutoFit()

        'We are going to apply formatting to the Extract Information Document
        'Further in this procedure #1
        IInfoWB.Worksheets("Info").WindowInfo.DisplayGridlines = False
        ' Hiding gridlines and headings applies only to the report's Info page; the category
        ' sheets keep their grids.
        IInfoWB.Worksheets("Info").WindowInfo.DisplayHeadings = False

        ' These form-level values feed the window title set after the lock is released. The
        ' document name has to match the name chosen by SaveAs, since both describe the same
        ' workbook.
        CurrentDocType = "Status Information Document"
        CurrentDocName = "Comparison Document.xlsx"

        ' Every numeric field is snapped to the nearest multiple of this setting before comparing.
        ' With 0.5, a value of 1.3 becomes 2.6, rounds to 3 and gives 1.5. A zero setting turns
        ' every snapped value into NaN; since NaN <> NaN is True, every numeric field would then
        ' be reported as changed.
        Dim Tolerance As Double = My.Settings.ToleranceCheck

        ' Walls block. The flag guarantees that the current model and the report both have a
        ' "Walls" sheet, because the report sheet was created from the same name.
        If WallBool = True Then
            ' The category is missing from the comparison workbook, so no pairing is possible and
            ' every current wall is reported as absent.
            If WallBool1 = False Then
                InfoSheet = IInfoWB.Worksheets("Walls").Cells
                Sheet = CurrentWB.Worksheets("Walls").UsedRange
                InfoSheet1 = CurrentWB.Worksheets("Walls").Cells
                ' k is used only to place the header at k - 1, which is row 0. This branch never
                ' advances k, because data rows are written at their source index x.
                Dim k As Integer = 1
                ' The same eight headers open every category sheet. This handler fills only ID,
                ' Tracked Changes and Compare ID; the Modifier, Status and Approver columns are
                ' left blank.
                InfoSheet.Item(k - 1, 0).Value = "ID:"
                InfoSheet.Item(k - 1, 1).Value = "Tracked Changes:"
                InfoSheet.Item(k - 1, 2).Value = "Modifier:"
                InfoSheet.Item(k - 1, 3).Value = "Modifier Comments:"
                InfoSheet.Item(k - 1, 4).Value = "Status:"
                InfoSheet.Item(k - 1, 5).Value = "Approver:"
                InfoSheet.Item(k - 1, 6).Value = "Approver Comments:"
                InfoSheet.Item(k - 1, 7).Value = "Compare ID:"
                ' Row 0 is bolded as a whole row, so any later text in row 0 shares this style.
                InfoSheet.Item(0, 0).EntireRow.Font.Bold = True
                InfoSheet.Item(0, 0).EntireRow.Font.Size = 12
                InfoSheet.Item(0, 2).EntireColumn.AutoFit()
                InfoSheet.Item(0, 3).EntireColumn.AutoFit()
                InfoSheet.Item(0, 4).EntireColumn.AutoFit()
                InfoSheet.Item(0, 5).EntireColumn.AutoFit()
                InfoSheet.Item(0, 6).EntireColumn.AutoFit()
                InfoSheet.Item(0, 7).EntireColumn.AutoFit()
                Dim txt As String
                ' Row x of the report mirrors row x of the current sheet, so row numbers match
                ' between the two. For an element ID of 700, the Compare ID column receives
                ' "None(700)".
                For x = 1 To Sheet.RowCount - 1
                    ' ToString is called on the cell value with no guard. An empty ID cell throws
                    ' here and ends the whole run, with the lock released by Finally.
                    txt = InfoSheet1.Item(x, 0).Value.ToString()
                    InfoSheet.Item(x, 0).Value = txt
                    InfoSheet.Item(x, 1).Value = "Not present in comparison model"
                    InfoSheet.Item(x, 7).Value = ("None" & "(" & txt & ")")
                    ' Autofitting inside the loop resizes columns A and B after every row. The
                    ' widths left by the last row are the ones that remain.
                    InfoSheet.Item(0, 0).EntireColumn.AutoFit()
                    InfoSheet.Item(0, 1).EntireColumn.AutoFit()
                Next
            Else
                ' The comparison branch binds both sides to their "Walls" sheets. The wall columns
                ' read below are 1–9 and 11; column 10 takes no part in the wall comparison.
                InfoSheet = IInfoWB.Worksheets("Walls").Cells
                Sheet = CurrentWB.Worksheets("Walls").UsedRange
                CheckSheet = CompareWB.Worksheets("Walls").UsedRange
                InfoSheet1 = CurrentWB.Worksheets("Walls").Cells
                CheckSheet1 = CompareWB.Worksheets("Walls").Cells

                ' Here k is the next free report row. It starts just below the header and grows
                ' only when a row is written, so unchanged elements leave no gaps.
                Dim k As Integer = 1
                InfoSheet.Item(k - 1, 0).Value = "ID:"
                InfoSheet.Item(k - 1, 1).Value = "Tracked Changes:"
                InfoSheet.Item(k - 1, 2).Value = "Modifier:"
                InfoSheet.Item(k - 1, 3).Value = "Modifier Comments:"
                InfoSheet.Item(k - 1, 4).Value = "Status:"
                InfoSheet.Item(k - 1, 5).Value = "Approver:"
                InfoSheet.Item(k - 1, 6).Value = "Approver Comments:"
                InfoSheet.Item(k - 1, 7).Value = "Compare ID:"
                InfoSheet.Item(0, 0).EntireRow.Font.Bold = True
                InfoSheet.Item(0, 0).EntireRow.Font.Size = 12
                InfoSheet.Item(0, 2).EntireColumn.AutoFit()
                InfoSheet.Item(0, 3).EntireColumn.AutoFit()
                InfoSheet.Item(0, 4).EntireColumn.AutoFit()
                InfoSheet.Item(0, 5).EntireColumn.AutoFit()
                InfoSheet.Item(0, 6).EntireColumn.AutoFit()
                InfoSheet.Item(0, 7).EntireColumn.AutoFit()

                ' These are declared once per block and reset where needed. TrChanges is not reset
                ' per row, but it is only read when modified was set in the same row, which also
                ' assigns it.
                Dim Extemp As List(Of String)
                Dim modified As Boolean
                Dim s1 As String
                Dim s2 As String
                Dim array1() As String
                Dim array2() As String
                Dim c As Double
                Dim d As Double
                Dim TrID As String
                Dim TrChanges As String

                ' The outer loop walks current data rows from row 1; the inner loop searches the
                ' whole comparison sheet for each one. The cost is current rows times comparison
                ' rows, with the key in column 20 re-split on every test.
                For x = 1 To Sheet.RowCount - 1
                    ' A fresh change list and flag per current row keep one element's differences
                    ' from leaking into the next.
                    Extemp = New List(Of String)
                    modified = False
                    TrID = InfoSheet1.Item(x, 0).Value.ToString()
                    ' The tracking key is the second "|"-separated part of column 20: "A|B|C"
                    ' gives "B". An empty cell makes ToString throw, and the Catch substitutes
                    ' "None|None", giving the key "None". Rows on both sides that lack the cell
                    ' therefore all share the key "None" and pair with each other.
                    Try
                        s1 = InfoSheet1.Item(x, 20).Value.ToString()
                        array1 = (s1.Split("|"))
                    Catch ex As Exception
                        s1 = "None|None"
                        array1 = (s1.Split("|"))
                    End Try
                    ' The index is read outside the Try, so a column-20 value with no "|" has no
                    ' element 1 and throws from this line.
                    s1 = array1(1)

                    'If Trackig.xls does not contain the tracking ID from current sheet then skip the next
                    'section of iteration and move to the next row
                    For y = 1 To CheckSheet.RowCount - 1

                        ' The comparison key is taken from column 20 of each comparison row using
                        ' exactly the same rule as the current key, so both sides are split and
                        ' defaulted identically.
                        Try
                            s2 = CheckSheet1.Item(y, 20).Value.ToString()
                            array2 = (s2.Split("|"))
                        Catch ex As Exception
                            s2 = "None|None"
                            array2 = (s2.Split("|"))
                        End Try
                        s2 = array2(1)

                        ' Only the first comparison row with an equal key is used, because the
                        ' Exit For below ends the search. Later rows sharing that key are never
                        ' paired, though the final pass can still see them as matched.
                        If s1 = s2 Then
                            ' The Compare ID written for a paired element is the comparison row's
                            ' own column-0 ID. It can differ from the current ID even when the
                            ' tracking keys agree.
                            TrChanges = CheckSheet1.Item(y, 0).Value.ToString()
                            modified = True

                            ' Text fields are compared as exact strings, with no tolerance and no
                            ' trimming, so any difference in spacing or case counts as a change.
                            If InfoSheet1.Item(x, 1).Value.ToString() <> CheckSheet1.Item(y, 1).Value.ToString() Then
                                Extemp.Add("Name")
                            End If

                            If InfoSheet1.Item(x, 2).Value.ToString() <> CheckSheet1.Item(y, 2).Value.ToString() Then
                                ' Each label added here ends up in the Tracked Changes text, in
                                ' the order the checks run.
                                Extemp.Add("Bot Level")
                            End If
                            If InfoSheet1.Item(x, 3).Value.ToString() <> CheckSheet1.Item(y, 3).Value.ToString() Then
                                Extemp.Add("Top Level")
                            End If
                            ' Assigning cell text to a Double converts it under the current
                            ' culture. A non-numeric value throws and ends the run, since only the
                            ' material checks catch errors.
                            c = InfoSheet1.Item(x, 4).Value.ToString()
                            d = CheckSheet1.Item(y, 4).Value.ToString()
                            ' Snapping can split close values and join distant ones. With a
                            ' tolerance of 0.5, 1.2 and 1.3 become 1 and 1.5 and are reported as
                            ' changed, while 1.3 and 1.7 both become 1.5 and match. Math.Round
                            ' rounds exact halves to even: 1.25 gives 2.5, which rounds to 2, so
                            ' the snapped value is 1.
                            c = Math.Round(c / Tolerance) * Tolerance
                            d = Math.Round(d / Tolerance) * Tolerance
                            If c <> d Then
                                Extemp.Add("Height")
                            End If

                            ' The operand order is reversed here compared with the height check,
                            ' but the inequality test is symmetric, so the result is the same.
                            d = CheckSheet1.Item(y, 5).Value.ToString()
                            c = InfoSheet1.Item(x, 5).Value.ToString()
                            c = Math.Round(c / Tolerance) * Tolerance
                            d = Math.Round(d / Tolerance) * Tolerance
                            If c <> d Then
                                Extemp.Add("Width")
                            End If

                            ' The material check runs only when the setting is on. The empty Catch
                            ' means an unreadable material cell on either side counts as no change
                            ' rather than stopping the run.
                            If My.Settings.MaterialsCheck = True Then
                                Try
                                    If InfoSheet1.Item(x, 6).Value.ToString() <> CheckSheet1.Item(y, 6).Value.ToString() Then
                                        Extemp.Add("Material")
                                    End If
                                Catch ex As Exception

                                End Try
                            End If

                            ' The structural flag is compared as text, so it only matches when
                            ' both sides wrote the same string.
                            If InfoSheet1.Item(x, 7).Value.ToString() <> CheckSheet1.Item(y, 7).Value.ToString() Then
                                Extemp.Add("Is Structural")
                            End If

                            ' Face area is snapped with the same tolerance as the length values,
                            ' even though it is an area.
                            d = CheckSheet1.Item(y, 8).Value.ToString()
                            c = InfoSheet1.Item(x, 8).Value.ToString()
                            c = Math.Round(c / Tolerance) * Tolerance
                            d = Math.Round(d / Tolerance) * Tolerance
                            If c <> d Then
                                Extemp.Add("Face Area")
                            End If

                            ' Location is compared as plain text, so a coordinate string that
                            ' differs only beyond the tolerance still reports a change. Only
                            ' Extended Geometry applies rounding to coordinate lists.
                            If InfoSheet1.Item(x, 9).Value.ToString() <> CheckSheet1.Item(y, 9).Value.ToString() Then
                                Extemp.Add("Location")
                            End If

                            ' Column 11 holds a comma-separated list of numbers. Each entry is
                            ' snapped and the list is rebuilt, so the two sides are compared
                            ' element by element inside a single string comparison.
                            Dim V2Line1 = InfoSheet1.Item(x, 11).Value.ToString()
                            Dim array3 = V2Line1.Split(",")

                            Dim V2Line2 = CheckSheet1.Item(y, 11).Value.ToString()
                            Dim array4 = V2Line2.Split(",")

                            Dim item1 As String = ""
                            For Each s In array3
                                ' Empty entries and "Not Found" both count as 0. With a tolerance
                                ' of 0.5, "1.2,Not Found,3.1" becomes "1,0,3," and "1.1,,2.9"
                                ' becomes "1,0,3,", so the two lists match. CDbl still throws on
                                ' any other non-numeric entry.
                                If s.Length = 0 Or s = "Not Found" Then
                                    s = "0"
                                End If
                                c = Math.Round(CDbl(s) / Tolerance) * Tolerance
                                item1 = item1 & c & ","
                            Next

                            Dim item2 As String = ""

                            For Each s In array4
                                If s.Length = 0 Or s = "Not Found" Then
                                    s = "0"
                                End If
                                d = Math.Round(CDbl(s) / Tolerance) * Tolerance
                                ' Because whole strings are compared, lists of different lengths
                                ' always differ even if every shared entry agrees. With a zero
                                ' tolerance every entry becomes "NaN", so only a length difference
                                ' would be detected.
                                item2 = item2 & d & ","
                            Next

                            ' One "Extended Geometry" label covers any number of differing
                            ' entries; which coordinate changed is not recorded.
                            If item1 <> item2 Then
                                Extemp.Add("Extended Geometry")
                            End If

                            ' Ends the comparison search as soon as the pair has been evaluated.
                            Exit For

                        End If

                    Next

                    ' Three outcomes per current row: paired with changes (one row written),
                    ' paired without changes (nothing written), or not paired (reported as
                    ' absent).
                    If modified = True Then

                        ' A paired element with no differences is left out of the report entirely,
                        ' so the sheet lists only changed, missing and extra elements.
                        If Extemp.Count > 0 Then
                            'Copy full row after compare
                            InfoSheet.Item(k, 0).Value = TrID
                            InfoSheet.Item(k, 7).Value = TrChanges
                            ' Each label is prefixed with ", ". For the list Name and Height this
                            ' builds ", Name, Height", and Substring(2) then drops the leading
                            ' separator to give "Name, Height". The list is non-empty here, so the
                            ' string always has at least two characters.
                            Dim mystring1 As String = ""

                            For Each s As String In Extemp
                                mystring1 = mystring1 & ", " & s

                            Next

                            InfoSheet.Item(k, 1).Value = mystring1.Substring(2)
                            k += 1

                        Else

                        End If

                    Else
                        ' No comparison row shares this key. The row uses the same wording and
                        ' "None(ID)" form as the branch for a wholly missing category, but it is
                        ' appended at k rather than at x.
                        InfoSheet.Item(k, 0).Value = TrID
                        InfoSheet.Item(k, 1).Value = "Not present in comparison model"
                        InfoSheet.Item(k, 7).Value = ("None" & "(" & TrID & ")")
                        k += 1

                    End If
                Next

                'Code injection to track for FINAL section of status ID's not used in current model
                Dim match As Boolean
                ' The final pass looks for comparison rows whose key appears nowhere in the
                ' current sheet, meaning elements present only in the comparison model. Its rows
                ' are appended after all current-side rows, continuing from k.
                For y = 1 To CheckSheet.RowCount - 1
                    match = False
                    Try
                        s2 = CheckSheet1.Item(y, 20).Value.ToString()
                        array2 = (s2.Split("|"))
                    Catch ex As Exception
                        s2 = "None|None"
                        array2 = (s2.Split("|"))
                    End Try
                    ' The key is derived exactly as in the first pass, so a "None" key here
                    ' matches any current row that also lacks its column-20 value.
                    s2 = array2(1)

                    ' Only key equality matters here; no fields are compared, and duplicates on
                    ' either side never produce more than one row per comparison row.
                    For x = 1 To Sheet.RowCount - 1

                        'extracting Tracking ID from Current Model Excel for line s1
                        Try
                            s1 = InfoSheet1.Item(x, 20).Value.ToString()
                            array1 = (s1.Split("|"))
                        Catch ex As Exception
                            s1 = "None|None"
                            array1 = (s1.Split("|"))
                        End Try
                        s1 = array1(1)

                        If s1 = s2 Then
                            match = True
                            Exit For
                        End If
                    Next
                    ' For these rows the ID column holds "None" and the Compare ID column holds
                    ' the tracking key itself, not the comparison row's column-0 ID that paired
                    ' rows receive.
                    If match = False Then
                        InfoSheet.Item(k, 7).Value = s2
                        InfoSheet.Item(k, 0).Value = "None"
                        InfoSheet.Item(k, 1).Value = "Not present in this model"
                        k += 1
                    End If

                Next
                ' The first two columns are fitted once after all three passes, so they match the
                ' longest ID and change list written.
                InfoSheet.Item(0, 0).EntireColumn.AutoFit()
                InfoSheet.Item(0, 1).EntireColumn.AutoFit()

            End If
        End If

        ' Floors block, with the same pattern as Walls. The current-side floor columns read are
        ' 1–10, with the coordinate list in column 10.
        If FloorsBool = True Then

            ' The comparison workbook has no "Floors" sheet, so every current floor is listed as
            ' absent at its own row index.
            If FloorsBool1 = False Then
                'Extract Flooring data
                InfoSheet = IInfoWB.Worksheets("Floors").Cells
                Sheet = CurrentWB.Worksheets("Floors").UsedRange
                InfoSheet1 = CurrentWB.Worksheets("Floors").Cells

                Dim k As Integer = 1

                InfoSheet.Item(k - 1, 0).Value = "ID:"
                InfoSheet.Item(k - 1, 1).Value = "Tracked Changes:"
                InfoSheet.Item(k - 1, 2).Value = "Modifier:"
                InfoSheet.Item(k - 1, 3).Value = "Modifier Comments:"
                InfoSheet.Item(k - 1, 4).Value = "Status:"
                InfoSheet.Item(k - 1, 5).Value = "Approver:"
                InfoSheet.Item(k - 1, 6).Value = "Approver Comments:"
                InfoSheet.Item(k - 1, 7).Value = "Compare ID:"
                InfoSheet.Item(0, 0).EntireRow.Font.Bold = True
                InfoSheet.Item(0, 0).EntireRow.Font.Size = 12
                InfoSheet.Item(0, 2).EntireColumn.AutoFit()
                InfoSheet.Item(0, 3).EntireColumn.AutoFit()
                InfoSheet.Item(0, 4).EntireColumn.AutoFit()
                InfoSheet.Item(0, 5).EntireColumn.AutoFit()
                InfoSheet.Item(0, 6).EntireColumn.AutoFit()
                InfoSheet.Item(0, 7).EntireColumn.AutoFit()

                Dim txt As String
                ' The report rows mirror the source rows one for one. Here the ID and the
                ' "None(ID)" marker are the only data written besides the status text.
                For x = 1 To Sheet.RowCount - 1

                    txt = InfoSheet1.Item(x, 0).Value.ToString()
                    InfoSheet.Item(x, 0).Value = txt
                    InfoSheet.Item(x, 1).Value = "Not present in comparison model"
                    InfoSheet.Item(x, 7).Value = ("None" & "(" & txt & ")")
                    InfoSheet.Item(0, 0).EntireColumn.AutoFit()
                    InfoSheet.Item(0, 1).EntireColumn.AutoFit()


                Next
            Else
                'Extract Flooring data
                InfoSheet = IInfoWB.Worksheets("Floors").Cells
                ' Both sides are rebound to their "Floors" sheets, replacing the previous block's
                ' bindings, so nothing from the Walls block is reused.
                Sheet = CurrentWB.Worksheets("Floors").UsedRange
                CheckSheet = CompareWB.Worksheets("Floors").UsedRange
                InfoSheet1 = CurrentWB.Worksheets("Floors").Cells
                CheckSheet1 = CompareWB.Worksheets("Floors").Cells


                ' k again starts at 1 and counts appended rows independently for this sheet.
                Dim k As Integer = 1

                InfoSheet.Item(k - 1, 0).Value = "ID:"
                InfoSheet.Item(k - 1, 1).Value = "Tracked Changes:"
                InfoSheet.Item(k - 1, 2).Value = "Modifier:"
                InfoSheet.Item(k - 1, 3).Value = "Modifier Comments:"
                InfoSheet.Item(k - 1, 4).Value = "Status:"
                InfoSheet.Item(k - 1, 5).Value = "Approver:"
                InfoSheet.Item(k - 1, 6).Value = "Approver Comments:"
                InfoSheet.Item(k - 1, 7).Value = "Compare ID:"
                InfoSheet.Item(0, 0).EntireRow.Font.Bold = True
                InfoSheet.Item(0, 0).EntireRow.Font.Size = 12
                InfoSheet.Item(0, 2).EntireColumn.AutoFit()
                InfoSheet.Item(0, 3).EntireColumn.AutoFit()
                InfoSheet.Item(0, 4).EntireColumn.AutoFit()
                InfoSheet.Item(0, 5).EntireColumn.AutoFit()
                InfoSheet.Item(0, 6).EntireColumn.AutoFit()
                InfoSheet.Item(0, 7).EntireColumn.AutoFit()
                Dim Extemp As List(Of String)
                Dim modified As Boolean
                Dim s1 As String
                Dim s2 As String
                Dim array1() As String
                Dim array2() As String
                Dim c As Double
                Dim d As Double
                Dim TrID As String
                Dim TrChanges As String

                ' The same key-pairing loop as for walls, applied to floor rows. Each current row
                ' is scanned against every comparison row until the first key match.
                For x = 1 To Sheet.RowCount - 1
                    Extemp = New List(Of String)
                    modified = False
                    TrID = InfoSheet1.Item(x, 0).Value.ToString()

                    ' A missing column-20 value again falls back to the key "None".
                    Try
                        s1 = InfoSheet1.Item(x, 20).Value.ToString()
                        array1 = (s1.Split("|"))
                    Catch ex As Exception
                        s1 = "None|None"
                        array1 = (s1.Split("|"))
                    End Try
                    s1 = array1(1)

                    'If Trackig.xls does not contain the tracking ID from current sheet then skip the next
                    'section of iteration and move to the next row
                    For y = 1 To CheckSheet.RowCount - 1

                        Try
                            ' The comparison key uses the same split, with index 1 taken outside
                            ' the Try.
                            s2 = CheckSheet1.Item(y, 20).Value.ToString()
                            array2 = (s2.Split("|"))
                        Catch ex As Exception
                            s2 = "None|None"
                            array2 = (s2.Split("|"))
                        End Try
                        s2 = array2(1)

                        If s1 = s2 Then
                            ' The comparison row's column-0 ID again becomes the Compare ID for a
                            ' paired floor.
                            TrChanges = CheckSheet1.Item(y, 0).Value.ToString()
                            modified = True

                            If InfoSheet1.Item(x, 1).Value.ToString() <> CheckSheet1.Item(y, 1).Value.ToString() Then
                                Extemp.Add("Name")
                            End If

                            If InfoSheet1.Item(x, 2).Value.ToString() <> CheckSheet1.Item(y, 2).Value.ToString() Then
                                Extemp.Add("Level")
                            End If

                            ' Level offset is snapped to the tolerance grid, while the level names
                            ' beside it are compared as text.
                            c = InfoSheet1.Item(x, 3).Value.ToString()
                            d = CheckSheet1.Item(y, 3).Value.ToString()
                            c = Math.Round(c / Tolerance) * Tolerance
                            d = Math.Round(d / Tolerance) * Tolerance
                            If c <> d Then
                                Extemp.Add("Level Offset")
                            End If

                            If InfoSheet1.Item(x, 4).Value.ToString() <> CheckSheet1.Item(y, 4).Value.ToString() Then
                                Extemp.Add("Level at Top")
                            End If

                            If InfoSheet1.Item(x, 5).Value.ToString() <> CheckSheet1.Item(y, 5).Value.ToString() Then
                                Extemp.Add("Level at Bottom")
                            End If

                            ' Volume is compared as exact text, so a recomputed volume that
                            ' differs only in late digits is reported as a change, unlike the
                            ' rounded thickness below.
                            If InfoSheet1.Item(x, 6).Value.ToString() <> CheckSheet1.Item(y, 6).Value.ToString() Then
                                Extemp.Add("Volume")
                            End If

                            ' Thickness uses the same snap. With a tolerance of 0.5, thicknesses
                            ' of 0.74 and 0.76 become 1.48→1→0.5 and 1.52→2→1.0 and are reported
                            ' as changed despite a gap of 0.02.
                            c = InfoSheet1.Item(x, 7).Value.ToString()
                            d = CheckSheet1.Item(y, 7).Value.ToString()
                            c = Math.Round(c / Tolerance) * Tolerance
                            d = Math.Round(d / Tolerance) * Tolerance
                            If c <> d Then
                                Extemp.Add("Thickness")
                            End If

                            ' For floors the material is in column 8; an unreadable cell is
                            ' ignored as in the Walls block.
                            If My.Settings.MaterialsCheck = True Then
                                Try
                                    If InfoSheet1.Item(x, 8).Value.ToString() <> CheckSheet1.Item(y, 8).Value.ToString() Then
                                        Extemp.Add("Material")
                                    End If
                                Catch ex As Exception

                                End Try
                            End If
                            ' The face-area label added below ends with a colon, so it appears in
                            ' Tracked Changes as "Total Face Area:".
                            c = InfoSheet1.Item(x, 9).Value.ToString()
                            d = CheckSheet1.Item(y, 9).Value.ToString()
                            c = Math.Round(c / Tolerance) * Tolerance
                            d = Math.Round(d / Tolerance) * Tolerance

                            If c <> d Then
                                Extemp.Add("Total Face Area:")
                            End If

                            ' For floors the coordinate list is column 10, one column earlier than
                            ' for walls, and it is rebuilt and compared the same way.
                            Dim V2Line1 = InfoSheet1.Item(x, 10).Value.ToString()
                            Dim array3 = V2Line1.Split(",")

                            Dim V2Line2 = CheckSheet1.Item(y, 10).Value.ToString()
                            Dim array4 = V2Line2.Split(",")

                            Dim item1 As String = ""
                            For Each s In array3
                                If s.Length = 0 Or s = "Not Found" Then
                                    s = "0"
                                End If
                                c = Math.Round(CDbl(s) / Tolerance) * Tolerance
                                item1 = item1 & c & ","
                            Next

                            Dim item2 As String = ""

                            For Each s In array4
                                If s.Length = 0 Or s = "Not Found" Then
                                    s = "0"
                                End If
                                d = Math.Round(CDbl(s) / Tolerance) * Tolerance
                                item2 = item2 & d & ","
                            Next

                            If item1 <> item2 Then
                                Extemp.Add("Extended Geometry")
                            End If
                            ' Stops at the first paired comparison row, exactly as in the Walls
                            ' block.
                            Exit For
                        End If

                    Next


                    ' Rows with no pairing, rows with changes and unchanged rows are handled as
                    ' for walls; only changed and unpaired rows take a report line.
                    If modified = True Then

                        If Extemp.Count > 0 Then
                            'Copy full row after compare
                            InfoSheet.Item(k, 0).Value = TrID
                            InfoSheet.Item(k, 7).Value = TrChanges
                            Dim mystring1 As String = ""

                            For Each s As String In Extemp
                                mystring1 = mystring1 & ", " & s

                            Next

                            ' The joined labels form the Tracked Changes cell, for example "Level,
                            ' Thickness".
                            InfoSheet.Item(k, 1).Value = mystring1.Substring(2)
                            k += 1

                        Else

                        End If

                    Else
                        ' This branch writes the same three cells as the Walls version, in a
                        ' different order.
                        InfoSheet.Item(k, 0).Value = TrID
                        InfoSheet.Item(k, 7).Value = ("None" & "(" & TrID & ")")
                        InfoSheet.Item(k, 1).Value = "Not present in comparison model"
                        k += 1

                    End If
                Next

                'Code injection to track for FINAL section of status ID's not used in current model
                Dim match As Boolean
                ' Adds floors that exist only in the comparison model, after every current-side
                ' row.
                For y = 1 To CheckSheet.RowCount - 1
                    match = False
                    Try
                        s2 = CheckSheet1.Item(y, 20).Value.ToString()
                        array2 = (s2.Split("|"))
                    Catch ex As Exception
                        s2 = "None|None"
                        array2 = (s2.Split("|"))
                    End Try
                    ' Same key rule as the first pass, so current and comparison keys are
                    ' comparable.
                    s2 = array2(1)

                    For x = 1 To Sheet.RowCount - 1

                        'extracting Tracking ID from Current Model Excel for line s1
                        Try
                            s1 = InfoSheet1.Item(x, 20).Value.ToString()
                            array1 = (s1.Split("|"))
                        Catch ex As Exception
                            s1 = "None|None"
                            array1 = (s1.Split("|"))
                        End Try
                        s1 = array1(1)


                        If s1 = s2 Then
                            match = True
                            Exit For
                        End If
                    Next
                    ' Appends an extra floor with "None" as its ID and the raw tracking key as its
                    ' Compare ID.
                    If match = False Then
                        InfoSheet.Item(k, 0).Value = "None"
                        InfoSheet.Item(k, 7).Value = s2
                        InfoSheet.Item(k, 1).Value = "Not present in this model"
                        k += 1
                    End If

                Next
                ' The widths are set once after all floor rows are written.
                InfoSheet.Item(0, 0).EntireColumn.AutoFit()
                InfoSheet.Item(0, 1).EntireColumn.AutoFit()

            End If
        End If

        ' Structural Columns block. The current-side column map is 1–9, with the coordinate list
        ' in column 9.
        If ColumnsBool = True Then

            'Extract Structural Columns data
            If ColumnsBool1 = False Then
                InfoSheet = IInfoWB.Worksheets("Structural Columns").Cells
                Sheet = CurrentWB.Worksheets("Structural Columns").UsedRange
                InfoSheet1 = CurrentWB.Worksheets("Structural Columns").Cells

                Dim k As Integer = 1

                InfoSheet.Item(k - 1, 0).Value = "ID:"
                InfoSheet.Item(k - 1, 1).Value = "Tracked Changes:"
                InfoSheet.Item(k - 1, 2).Value = "Modifier:"
                InfoSheet.Item(k - 1, 3).Value = "Modifier Comments:"
                InfoSheet.Item(k - 1, 4).Value = "Status:"
                InfoSheet.Item(k - 1, 5).Value = "Approver:"
                InfoSheet.Item(k - 1, 6).Value = "Approver Comments:"
                InfoSheet.Item(k - 1, 7).Value = "Compare ID:"
                InfoSheet.Item(0, 0).EntireRow.Font.Bold = True
                InfoSheet.Item(0, 0).EntireRow.Font.Size = 12
                InfoSheet.Item(0, 2).EntireColumn.AutoFit()
                InfoSheet.Item(0, 3).EntireColumn.AutoFit()
                InfoSheet.Item(0, 4).EntireColumn.AutoFit()
                InfoSheet.Item(0, 5).EntireColumn.AutoFit()
                InfoSheet.Item(0, 6).EntireColumn.AutoFit()
                InfoSheet.Item(0, 7).EntireColumn.AutoFit()
                Dim txt As String
                ' As in the other absent-only branches, k stays at 1 and row x of the source maps
                ' to row x of the report.
                For x = 1 To Sheet.RowCount - 1

                    txt = InfoSheet1.Item(x, 0).Value.ToString()
                    InfoSheet.Item(x, 0).Value = txt
                    InfoSheet.Item(x, 1).Value = "Not present in comparison model"
                    InfoSheet.Item(x, 7).Value = ("None" & "(" & txt & ")")
                    InfoSheet.Item(0, 0).EntireColumn.AutoFit()
                    InfoSheet.Item(0, 1).EntireColumn.AutoFit()


                Next
            Else
                ' Both sides are bound to the "Structural Columns" sheets for the full comparison.
                InfoSheet = IInfoWB.Worksheets("Structural Columns").Cells
                Sheet = CurrentWB.Worksheets("Structural Columns").UsedRange
                CheckSheet = CompareWB.Worksheets("Structural Columns").UsedRange
                InfoSheet1 = CurrentWB.Worksheets("Structural Columns").Cells
                CheckSheet1 = CompareWB.Worksheets("Structural Columns").Cells

                ' A fresh row counter for this sheet.
                Dim k As Integer = 1

                InfoSheet.Item(k - 1, 0).Value = "ID:"
                InfoSheet.Item(k - 1, 1).Value = "Tracked Changes:"
                InfoSheet.Item(k - 1, 2).Value = "Modifier:"
                InfoSheet.Item(k - 1, 3).Value = "Modifier Comments:"
                InfoSheet.Item(k - 1, 4).Value = "Status:"
                InfoSheet.Item(k - 1, 5).Value = "Approver:"
                InfoSheet.Item(k - 1, 6).Value = "Approver Comments:"
                InfoSheet.Item(k - 1, 7).Value = "Compare ID:"
                InfoSheet.Item(0, 0).EntireRow.Font.Bold = True
                InfoSheet.Item(0, 0).EntireRow.Font.Size = 12
                InfoSheet.Item(0, 2).EntireColumn.AutoFit()
                InfoSheet.Item(0, 3).EntireColumn.AutoFit()
                InfoSheet.Item(0, 4).EntireColumn.AutoFit()
                InfoSheet.Item(0, 5).EntireColumn.AutoFit()
                InfoSheet.Item(0, 6).EntireColumn.AutoFit()
                InfoSheet.Item(0, 7).EntireColumn.AutoFit()
                Dim Extemp As List(Of String)
                Dim modified As Boolean
                Dim s1 As String
                Dim s2 As String
                Dim array1() As String
                Dim array2() As String
                Dim c As Double
                Dim d As Double
                Dim TrID As String
                Dim TrChanges As String


                ' The same pairing loop, applied to structural column rows.
                For x = 1 To Sheet.RowCount - 1
                    Extemp = New List(Of String)
                    modified = False
                    TrID = InfoSheet1.Item(x, 0).Value.ToString()
                    ' A missing column-20 value gives the key "None" here too.
                    Try
                        s1 = InfoSheet1.Item(x, 20).Value.ToString()
                        array1 = (s1.Split("|"))

                    Catch ex As Exception
                        s1 = "None|None"
                        array1 = (s1.Split("|"))

                    End Try

                    s1 = array1(1)

                    'If Trackig.xls does not contain the tracking ID from current sheet then skip the next
                    'section of iteration and move to the next row
                    For y = 1 To CheckSheet.RowCount - 1
                        Try
                            ' The comparison key follows the same parsing rule.
                            s2 = CheckSheet1.Item(y, 20).Value.ToString()
                            array2 = (s2.Split("|"))

                        Catch ex As Exception
                            s2 = "None|None"
                            array2 = (s2.Split("|"))

                        End Try

                        s2 = array2(1)


                        If s1 = s2 Then
                            ' The paired row's column-0 ID goes into the Compare ID column.
                            TrChanges = CheckSheet1.Item(y, 0).Value.ToString()
                            modified = True

                            If InfoSheet1.Item(x, 1).Value.ToString() <> CheckSheet1.Item(y, 1).Value.ToString() Then
                                Extemp.Add("Name")
                            End If

                            If InfoSheet1.Item(x, 2).Value.ToString() <> CheckSheet1.Item(y, 2).Value.ToString() Then
                                Extemp.Add("Base Level")
                            End If

                            ' Base and top offsets are snapped to the tolerance grid; the base and
                            ' top level names are compared as text.
                            c = InfoSheet1.Item(x, 3).Value.ToString()
                            d = CheckSheet1.Item(y, 3).Value.ToString()
                            c = Math.Round(c / Tolerance) * Tolerance
                            d = Math.Round(d / Tolerance) * Tolerance
                            If c <> d Then
                                Extemp.Add("Base Offset")
                            End If

                            If InfoSheet1.Item(x, 4).Value.ToString() <> CheckSheet1.Item(y, 4).Value.ToString() Then
                                Extemp.Add("Top Level")
                            End If
                            c = InfoSheet1.Item(x, 5).Value.ToString()
                            d = CheckSheet1.Item(y, 5).Value.ToString()
                            c = Math.Round(c / Tolerance) * Tolerance
                            d = Math.Round(d / Tolerance) * Tolerance

                            If c <> d Then
                                Extemp.Add("Top Offset")
                            End If

                            ' Location is plain text here as well, so it is not rounded even
                            ' though the geometry list in column 9 is.
                            If InfoSheet1.Item(x, 6).Value.ToString() <> CheckSheet1.Item(y, 6).Value.ToString() Then
                                Extemp.Add("Location")
                            End If

                            ' Volume is compared as exact text for structural columns, as it is
                            ' for floors.
                            If InfoSheet1.Item(x, 7).Value.ToString() <> CheckSheet1.Item(y, 7).Value.ToString() Then
                                Extemp.Add("Volume")
                            End If

                            ' Material is in column 8 for this category; read errors count as no
                            ' change.
                            If My.Settings.MaterialsCheck = True Then
                                Try
                                    If InfoSheet1.Item(x, 8).Value.ToString() <> CheckSheet1.Item(y, 8).Value.ToString() Then
                                        Extemp.Add("Material")
                                    End If
                                Catch ex As Exception

                                End Try
                            End If

                            ' The geometry list is in column 9 for structural columns and goes
                            ' through the same rounding and rebuild as for walls.
                            Dim V2Line1 = InfoSheet1.Item(x, 9).Value.ToString()
                            Dim array3 = V2Line1.Split(",")

                            Dim V2Line2 = CheckSheet1.Item(y, 9).Value.ToString()
                            Dim array4 = V2Line2.Split(",")

                            Dim item1 As String = ""
                            For Each s In array3
                                If s.Length = 0 Or s = "Not Found" Then
                                    s = "0"
                                End If
                                c = Math.Round(CDbl(s) / Tolerance) * Tolerance
                                item1 = item1 & c & ","
                            Next

                            Dim item2 As String = ""

                            For Each s In array4
                                If s.Length = 0 Or s = "Not Found" Then
                                    s = "0"
                                End If
                                d = Math.Round(CDbl(s) / Tolerance) * Tolerance
                                item2 = item2 & d & ","
                            Next

                            If item1 <> item2 Then
                                Extemp.Add("Extended Geometry")
                            End If
                            ' Only the first comparison row with a matching key is evaluated.
                            Exit For
                        End If

                    Next


                    ' Writes a report row only for changed or unpaired structural columns.
                    If modified = True Then

                        If Extemp.Count > 0 Then
                            'Copy full row after compare
                            InfoSheet.Item(k, 0).Value = TrID
                            InfoSheet.Item(k, 7).Value = TrChanges
                            Dim mystring1 As String = ""
                            For Each s As String In Extemp
                                mystring1 = mystring1 & ", " & s
                            Next

                            ' The leading ", " is removed before the change list is stored.
                            InfoSheet.Item(k, 1).Value = mystring1.Substring(2)
                            k += 1

                        Else

                        End If

                    Else
                        ' A structural column with no counterpart is marked absent, with
                        ' "None(ID)" as its Compare ID.
                        InfoSheet.Item(k, 0).Value = TrID
                        InfoSheet.Item(k, 7).Value = ("None" & "(" & TrID & ")")
                        InfoSheet.Item(k, 1).Value = "Not present in comparison model"
                        k += 1

                    End If
                Next


                'Code injection to track for FINAL section of status ID's not used in current model
                Dim match As Boolean
                ' Structural columns that appear only in the comparison model are appended here.
                For y = 1 To CheckSheet.RowCount - 1
                    match = False
                    Try
                        s2 = CheckSheet1.Item(y, 20).Value.ToString()
                        array2 = (s2.Split("|"))
                    Catch ex As Exception
                        s2 = "None|None"
                        array2 = (s2.Split("|"))
                    End Try
                    ' The same parsing rule, so a missing key on both sides counts as a match.
                    s2 = array2(1)

                    For x = 1 To Sheet.RowCount - 1

                        'extracting Tracking ID from Current Model Excel for line s1
                        Try
                            s1 = InfoSheet1.Item(x, 20).Value.ToString()
                            array1 = (s1.Split("|"))
                        Catch ex As Exception
                            s1 = "None|None"
                            array1 = (s1.Split("|"))
                        End Try
                        s1 = array1(1)

                        If s1 = s2 Then
                            match = True

                            Exit For
                        End If
                    Next
                    ' Writes "None" as the ID and the tracking key as the Compare ID, as in the
                    ' other blocks.
                    If match = False Then
                        InfoSheet.Item(k, 0).Value = "None"
                        InfoSheet.Item(k, 7).Value = s2
                        InfoSheet.Item(k, 1).Value = "Not present in this model"
                        k += 1
                    End If

                Next
                ' Columns A and B are fitted once for the finished sheet.
                InfoSheet.Item(0, 0).EntireColumn.AutoFit()
                InfoSheet.Item(0, 1).EntireColumn.AutoFit()
            End If
        End If

        'Beams
        If BeamsBool = True Then

            ' Structural Beams block. Beams use the most numeric checks of any category: two
            ' offsets, two elevations and a length are snapped, while rotation and volume stay as
            ' text.
            If BeamsBool1 = False Then
                InfoSheet = IInfoWB.Worksheets("Structural Beams").Cells
                Sheet = CurrentWB.Worksheets("Structural Beams").UsedRange
                InfoSheet1 = CurrentWB.Worksheets("Structural Beams").Cells

                Dim k As Integer = 1

                InfoSheet.Item(k - 1, 0).Value = "ID:"
                InfoSheet.Item(k - 1, 1).Value = "Tracked Changes:"
                InfoSheet.Item(k - 1, 2).Value = "Modifier:"
                InfoSheet.Item(k - 1, 3).Value = "Modifier Comments:"
                InfoSheet.Item(k - 1, 4).Value = "Status:"
                InfoSheet.Item(k - 1, 5).Value = "Approver:"
                InfoSheet.Item(k - 1, 6).Value = "Approver Comments:"
                InfoSheet.Item(k - 1, 7).Value = "Compare ID:"
                InfoSheet.Item(0, 0).EntireRow.Font.Bold = True
                InfoSheet.Item(0, 0).EntireRow.Font.Size = 12
                InfoSheet.Item(0, 2).EntireColumn.AutoFit()
                InfoSheet.Item(0, 3).EntireColumn.AutoFit()
                InfoSheet.Item(0, 4).EntireColumn.AutoFit()
                InfoSheet.Item(0, 5).EntireColumn.AutoFit()
                InfoSheet.Item(0, 6).EntireColumn.AutoFit()
                InfoSheet.Item(0, 7).EntireColumn.AutoFit()
                Dim txt As String
                ' Each current beam is listed as absent at its own row index.
                For x = 1 To Sheet.RowCount - 1

                    txt = InfoSheet1.Item(x, 0).Value.ToString()
                    InfoSheet.Item(x, 0).Value = txt
                    InfoSheet.Item(x, 1).Value = "Not present in comparison model"
                    InfoSheet.Item(x, 7).Value = ("None" & "(" & txt & ")")
                    InfoSheet.Item(0, 0).EntireColumn.AutoFit()
                    InfoSheet.Item(0, 1).EntireColumn.AutoFit()


                Next
            Else
                ' Both beam sheets are bound for the full comparison, which reads current-side
                ' columns 1–11.
                InfoSheet = IInfoWB.Worksheets("Structural Beams").Cells
                Sheet = CurrentWB.Worksheets("Structural Beams").UsedRange
                CheckSheet = CompareWB.Worksheets("Structural Beams").UsedRange
                InfoSheet1 = CurrentWB.Worksheets("Structural Beams").Cells
                CheckSheet1 = CompareWB.Worksheets("Structural Beams").Cells

                ' Starts the appended-row counter for beams.
                Dim k As Integer = 1

                InfoSheet.Item(k - 1, 0).Value = "ID:"
                InfoSheet.Item(k - 1, 1).Value = "Tracked Changes:"
                InfoSheet.Item(k - 1, 2).Value = "Modifier:"
                InfoSheet.Item(k - 1, 3).Value = "Modifier Comments:"
                InfoSheet.Item(k - 1, 4).Value = "Status:"
                InfoSheet.Item(k - 1, 5).Value = "Approver:"
                InfoSheet.Item(k - 1, 6).Value = "Approver Comments:"
                InfoSheet.Item(k - 1, 7).Value = "Compare ID:"
                InfoSheet.Item(0, 0).EntireRow.Font.Bold = True
                InfoSheet.Item(0, 0).EntireRow.Font.Size = 12
                InfoSheet.Item(0, 2).EntireColumn.AutoFit()
                InfoSheet.Item(0, 3).EntireColumn.AutoFit()
                InfoSheet.Item(0, 4).EntireColumn.AutoFit()
                InfoSheet.Item(0, 5).EntireColumn.AutoFit()
                InfoSheet.Item(0, 6).EntireColumn.AutoFit()
                InfoSheet.Item(0, 7).EntireColumn.AutoFit()
                Dim Extemp As List(Of String)
                Dim modified As Boolean
                Dim s1 As String
                Dim s2 As String
                Dim array1() As String
                Dim array2() As String
                Dim c As Double
                Dim d As Double
                Dim TrID As String
                Dim TrChanges As String


                ' The same pairing loop, applied to beam rows.
                For x = 1 To Sheet.RowCount - 1
                    Extemp = New List(Of String)
                    modified = False
                    TrID = InfoSheet1.Item(x, 0).Value.ToString()
                    ' Beam keys come from column 20 like every other category, with the same
                    ' "None" fallback.
                    Try
                        s1 = InfoSheet1.Item(x, 20).Value.ToString()
                        array1 = (s1.Split("|"))

                    Catch ex As Exception
                        s1 = "None|None"
                        array1 = (s1.Split("|"))

                    End Try

                    s1 = array1(1)

                    'If Trackig.xls does not contain the tracking ID from current sheet then skip the next
                    'section of iteration and move to the next row
                    For y = 1 To CheckSheet.RowCount - 1
                        Try
                            ' The comparison key uses the same rule.
                            s2 = CheckSheet1.Item(y, 20).Value.ToString()
                            array2 = (s2.Split("|"))

                        Catch ex As Exception
                            s2 = "None|None"
                            array2 = (s2.Split("|"))

                        End Try

                        s2 = array2(1)

                        If s1 = s2 Then
                            ' The paired comparison beam's ID goes into Compare ID.
                            TrChanges = CheckSheet1.Item(y, 0).Value.ToString()
                            modified = True

                            If InfoSheet1.Item(x, 1).Value.ToString() <> CheckSheet1.Item(y, 1).Value.ToString() Then
                                Extemp.Add("Name")
                            End If

                            ' Unlike the other categories' level checks, the reference level is
                            ' wrapped in an empty Catch, so an empty reference level on either
                            ' side is treated as unchanged instead of stopping the run.
                            Try
                                If InfoSheet1.Item(x, 2).Value.ToString() <> CheckSheet1.Item(y, 2).Value.ToString() Then
                                    Extemp.Add("Reference Level")
                                End If
                            Catch ex As Exception

                            End Try


                            ' Start and end offsets are snapped separately, so each can be
                            ' reported on its own.
                            c = InfoSheet1.Item(x, 3).Value.ToString()
                            d = CheckSheet1.Item(y, 3).Value.ToString()
                            c = Math.Round(c / Tolerance) * Tolerance
                            d = Math.Round(d / Tolerance) * Tolerance
                            If c <> d Then
                                Extemp.Add("Start Level Offset")
                            End If

                            c = InfoSheet1.Item(x, 4).Value.ToString()
                            d = CheckSheet1.Item(y, 4).Value.ToString()
                            c = Math.Round(c / Tolerance) * Tolerance
                            d = Math.Round(d / Tolerance) * Tolerance
                            If c <> d Then
                                Extemp.Add("End Level Offset")
                            End If

                            ' Beam elevations are snapped, whereas the footing and wall-foundation
                            ' elevations further down are compared as plain text.
                            c = InfoSheet1.Item(x, 5).Value.ToString()
                            d = CheckSheet1.Item(y, 5).Value.ToString()
                            c = Math.Round(c / Tolerance) * Tolerance
                            d = Math.Round(d / Tolerance) * Tolerance
                            If c <> d Then
                                Extemp.Add("Elevation at Top")
                            End If

                            c = InfoSheet1.Item(x, 6).Value.ToString()
                            d = CheckSheet1.Item(y, 6).Value.ToString()
                            c = Math.Round(c / Tolerance) * Tolerance
                            d = Math.Round(d / Tolerance) * Tolerance
                            If c <> d Then
                                Extemp.Add("Elevation at Bottom")
                            End If

                            ' Rotation is compared as exact text, so angle values that differ only
                            ' in formatting still count as a change.
                            If InfoSheet1.Item(x, 7).Value.ToString() <> CheckSheet1.Item(y, 7).Value.ToString() Then
                                Extemp.Add("Rotation")
                            End If

                            ' Length is snapped like the offsets. With a tolerance of 0.5, lengths
                            ' of 10.2 and 10.24 both give 20.4 or 20.48, round to 20, and match at
                            ' 10.
                            c = InfoSheet1.Item(x, 8).Value.ToString()
                            d = CheckSheet1.Item(y, 8).Value.ToString()
                            c = Math.Round(c / Tolerance) * Tolerance
                            d = Math.Round(d / Tolerance) * Tolerance
                            If c <> d Then
                                Extemp.Add("Length")
                            End If

                            If InfoSheet1.Item(x, 9).Value.ToString() <> CheckSheet1.Item(y, 9).Value.ToString() Then
                                Extemp.Add("Volume")
                            End If

                            ' Material is in column 10 for beams; read errors are ignored.
                            If My.Settings.MaterialsCheck = True Then
                                Try
                                    If InfoSheet1.Item(x, 10).Value.ToString() <> CheckSheet1.Item(y, 10).Value.ToString() Then
                                        Extemp.Add("Material")
                                    End If
                                Catch ex As Exception

                                End Try
                            End If

                            ' The beam coordinate list is in column 11, the same position as for
                            ' walls.
                            Dim V2Line1 = InfoSheet1.Item(x, 11).Value.ToString()
                            Dim array3 = V2Line1.Split(",")

                            Dim V2Line2 = CheckSheet1.Item(y, 11).Value.ToString()
                            Dim array4 = V2Line2.Split(",")

                            Dim item1 As String = ""
                            For Each s In array3
                                If s.Length = 0 Or s = "Not Found" Then
                                    s = "0"
                                End If
                                c = Math.Round(CDbl(s) / Tolerance) * Tolerance
                                item1 = item1 & c & ","
                            Next

                            Dim item2 As String = ""

                            For Each s In array4
                                If s.Length = 0 Or s = "Not Found" Then
                                    s = "0"
                                End If
                                d = Math.Round(CDbl(s) / Tolerance) * Tolerance
                                item2 = item2 & d & ","
                            Next

                            If item1 <> item2 Then
                                Extemp.Add("Extended Geometry")
                            End If
                            ' Ends the search after the first key match.
                            Exit For
                        End If

                    Next


                    ' Only changed or unpaired beams get a report row.
                    If modified = True Then

                        If Extemp.Count > 0 Then
                            'Copy full row after compare
                            InfoSheet.Item(k, 0).Value = TrID
                            InfoSheet.Item(k, 7).Value = TrChanges
                            Dim mystring1 As String = ""

                            For Each s As String In Extemp
                                mystring1 = mystring1 & ", " & s

                            Next

                            ' Stores the joined change labels without the leading separator.
                            InfoSheet.Item(k, 1).Value = mystring1.Substring(2)
                            k += 1

                        Else

                        End If

                    Else
                        ' A beam with no counterpart is reported as absent.
                        InfoSheet.Item(k, 0).Value = TrID
                        InfoSheet.Item(k, 7).Value = ("None" & "(" & TrID & ")")
                        InfoSheet.Item(k, 1).Value = "Not present in comparison model"
                        k += 1

                    End If
                Next


                'Code injection to track for FINAL section of status ID's not used in current model
                Dim match As Boolean
                ' Beams present only in the comparison model are appended after the current-side
                ' rows.
                For y = 1 To CheckSheet.RowCount - 1
                    match = False
                    Try
                        s2 = CheckSheet1.Item(y, 20).Value.ToString()
                        array2 = (s2.Split("|"))
                    Catch ex As Exception
                        s2 = "None|None"
                        array2 = (s2.Split("|"))
                    End Try
                    ' The same key parsing as the first pass.
                    s2 = array2(1)

                    For x = 1 To Sheet.RowCount - 1

                        'extracting Tracking ID from Current Model Excel for line s1
                        Try
                            s1 = InfoSheet1.Item(x, 20).Value.ToString()
                            array1 = (s1.Split("|"))
                        Catch ex As Exception
                            s1 = "None|None"
                            array1 = (s1.Split("|"))
                        End Try
                        s1 = array1(1)

                        If s1 = s2 Then
                            match = True

                            Exit For
                        End If
                    Next
                    ' Records an extra beam using the "None" ID and the raw key.
                    If match = False Then
                        InfoSheet.Item(k, 0).Value = "None"
                        InfoSheet.Item(k, 7).Value = s2
                        InfoSheet.Item(k, 1).Value = "Not present in this model"
                        k += 1
                    End If

                Next
                ' The final column widths for the beam sheet.
                InfoSheet.Item(0, 0).EntireColumn.AutoFit()
                InfoSheet.Item(0, 1).EntireColumn.AutoFit()
            End If
        End If
        'Footings
        If FootingsBool = True Then

            ' Structural Footings block. The current-side column map is 1–7, with the coordinate
            ' list in column 7.
            If FootingsBool1 = False Then
                InfoSheet = IInfoWB.Worksheets("Structural Footings").Cells
                Sheet = CurrentWB.Worksheets("Structural Footings").UsedRange
                InfoSheet1 = CurrentWB.Worksheets("Structural Footings").Cells

                Dim k As Integer = 1

                InfoSheet.Item(k - 1, 0).Value = "ID:"
                InfoSheet.Item(k - 1, 1).Value = "Tracked Changes:"
                InfoSheet.Item(k - 1, 2).Value = "Modifier:"
                InfoSheet.Item(k - 1, 3).Value = "Modifier Comments:"
                InfoSheet.Item(k - 1, 4).Value = "Status:"
                InfoSheet.Item(k - 1, 5).Value = "Approver:"
                InfoSheet.Item(k - 1, 6).Value = "Approver Comments:"
                InfoSheet.Item(k - 1, 7).Value = "Compare ID:"
                InfoSheet.Item(0, 0).EntireRow.Font.Bold = True
                InfoSheet.Item(0, 0).EntireRow.Font.Size = 12
                InfoSheet.Item(0, 2).EntireColumn.AutoFit()
                InfoSheet.Item(0, 3).EntireColumn.AutoFit()
                InfoSheet.Item(0, 4).EntireColumn.AutoFit()
                InfoSheet.Item(0, 5).EntireColumn.AutoFit()
                InfoSheet.Item(0, 6).EntireColumn.AutoFit()
                InfoSheet.Item(0, 7).EntireColumn.AutoFit()
                Dim txt As String
                ' Each current footing is listed as absent at its own index.
                For x = 1 To Sheet.RowCount - 1

                    txt = InfoSheet1.Item(x, 0).Value.ToString()
                    InfoSheet.Item(x, 0).Value = txt
                    InfoSheet.Item(x, 1).Value = "Not present in comparison model"
                    InfoSheet.Item(x, 7).Value = ("None" & "(" & txt & ")")
                    InfoSheet.Item(0, 0).EntireColumn.AutoFit()
                    InfoSheet.Item(0, 1).EntireColumn.AutoFit()


                Next
            Else
                ' Both footing sheets are bound for the full comparison.
                InfoSheet = IInfoWB.Worksheets("Structural Footings").Cells
                Sheet = CurrentWB.Worksheets("Structural Footings").UsedRange
                CheckSheet = CompareWB.Worksheets("Structural Footings").UsedRange
                InfoSheet1 = CurrentWB.Worksheets("Structural Footings").Cells
                CheckSheet1 = CompareWB.Worksheets("Structural Footings").Cells

                ' A fresh appended-row counter for footings.
                Dim k As Integer = 1

                InfoSheet.Item(k - 1, 0).Value = "ID:"
                InfoSheet.Item(k - 1, 1).Value = "Tracked Changes:"
                InfoSheet.Item(k - 1, 2).Value = "Modifier:"
                InfoSheet.Item(k - 1, 3).Value = "Modifier Comments:"
                InfoSheet.Item(k - 1, 4).Value = "Status:"
                InfoSheet.Item(k - 1, 5).Value = "Approver:"
                InfoSheet.Item(k - 1, 6).Value = "Approver Comments:"
                InfoSheet.Item(k - 1, 7).Value = "Compare ID:"
                InfoSheet.Item(0, 0).EntireRow.Font.Bold = True
                InfoSheet.Item(0, 0).EntireRow.Font.Size = 12
                InfoSheet.Item(0, 2).EntireColumn.AutoFit()
                InfoSheet.Item(0, 3).EntireColumn.AutoFit()
                InfoSheet.Item(0, 4).EntireColumn.AutoFit()
                InfoSheet.Item(0, 5).EntireColumn.AutoFit()
                InfoSheet.Item(0, 6).EntireColumn.AutoFit()
                InfoSheet.Item(0, 7).EntireColumn.AutoFit()
                Dim Extemp As List(Of String)
                Dim modified As Boolean
                Dim s1 As String
                Dim s2 As String
                Dim array1() As String
                Dim array2() As String
                Dim c As Double
                Dim d As Double
                Dim TrID As String
                Dim TrChanges As String


                ' The same pairing loop over footing rows.
                For x = 1 To Sheet.RowCount - 1
                    Extemp = New List(Of String)
                    modified = False
                    TrID = InfoSheet1.Item(x, 0).Value.ToString()
                    ' The usual column-20 key with the "None" fallback.
                    Try
                        s1 = InfoSheet1.Item(x, 20).Value.ToString()
                        array1 = (s1.Split("|"))

                    Catch ex As Exception
                        s1 = "None|None"
                        array1 = (s1.Split("|"))

                    End Try

                    s1 = array1(1)

                    'If Trackig.xls does not contain the tracking ID from current sheet then skip the next
                    'section of iteration and move to the next row
                    For y = 1 To CheckSheet.RowCount - 1
                        Try
                            ' The comparison key is parsed the same way.
                            s2 = CheckSheet1.Item(y, 20).Value.ToString()
                            array2 = (s2.Split("|"))

                        Catch ex As Exception
                            s2 = "None|None"
                            array2 = (s2.Split("|"))

                        End Try

                        s2 = array2(1)


                        If s1 = s2 Then
                            ' The paired footing's comparison ID becomes the Compare ID.
                            TrChanges = CheckSheet1.Item(y, 0).Value.ToString()
                            modified = True

                            If InfoSheet1.Item(x, 1).Value.ToString() <> CheckSheet1.Item(y, 1).Value.ToString() Then
                                Extemp.Add("Name")
                            End If
                            If InfoSheet1.Item(x, 2).Value.ToString() <> CheckSheet1.Item(y, 2).Value.ToString() Then
                                Extemp.Add("Level")
                            End If
                            ' Only the offset is snapped for footings.
                            c = InfoSheet1.Item(x, 3).Value.ToString()
                            d = CheckSheet1.Item(y, 3).Value.ToString()
                            c = Math.Round(c / Tolerance) * Tolerance
                            d = Math.Round(d / Tolerance) * Tolerance
                            If c <> d Then
                                Extemp.Add("Offset")
                            End If
                            ' Both footing elevations are compared as exact text, with no
                            ' tolerance.
                            If InfoSheet1.Item(x, 4).Value.ToString() <> CheckSheet1.Item(y, 4).Value.ToString() Then
                                Extemp.Add("Elevation at Bottom")
                            End If
                            If InfoSheet1.Item(x, 5).Value.ToString() <> CheckSheet1.Item(y, 5).Value.ToString() Then
                                Extemp.Add("Elevation at Top")
                            End If

                            ' Material is in column 6 for footings; read errors count as no
                            ' change.
                            If My.Settings.MaterialsCheck = True Then
                                Try
                                    If InfoSheet1.Item(x, 6).Value.ToString() <> CheckSheet1.Item(y, 6).Value.ToString() Then
                                        Extemp.Add("Material")
                                    End If
                                Catch ex As Exception
                                End Try
                            End If


                            ' The rounded coordinate list is in column 7 here. A difference is
                            ' reported under the label "Location" rather than "Extended Geometry".
                            Dim V2Line1 = InfoSheet1.Item(x, 7).Value.ToString()
                            Dim array3 = V2Line1.Split(",")

                            Dim V2Line2 = CheckSheet1.Item(y, 7).Value.ToString()
                            Dim array4 = V2Line2.Split(",")

                            Dim item1 As String = ""
                            For Each s In array3
                                If s.Length = 0 Or s = "Not Found" Then
                                    s = "0"
                                End If
                                c = Math.Round(CDbl(s) / Tolerance) * Tolerance
                                item1 = item1 & c & ","
                            Next

                            Dim item2 As String = ""

                            For Each s In array4
                                If s.Length = 0 Or s = "Not Found" Then
                                    s = "0"
                                End If
                                d = Math.Round(CDbl(s) / Tolerance) * Tolerance
                                item2 = item2 & d & ","
                            Next

                            If item1 <> item2 Then
                                Extemp.Add("Location")
                            End If
                            ' Ends the search after the first matching key.
                            Exit For

                        End If

                    Next


                    ' Writes rows only for changed or unpaired footings.
                    If modified = True Then

                        If Extemp.Count > 0 Then
                            'Copy full row after compare
                            InfoSheet.Item(k, 0).Value = TrID
                            InfoSheet.Item(k, 7).Value = TrChanges
                            Dim mystring1 As String = ""

                            For Each s As String In Extemp
                                mystring1 = mystring1 & ", " & s

                            Next

                            ' Stores the change list, for example "Offset, Location".
                            InfoSheet.Item(k, 1).Value = mystring1.Substring(2)
                            k += 1

                        Else

                        End If

                    Else
                        ' A footing with no counterpart is reported as absent.
                        InfoSheet.Item(k, 0).Value = TrID
                        InfoSheet.Item(k, 7).Value = ("None" & "(" & TrID & ")")
                        InfoSheet.Item(k, 1).Value = "Not present in comparison model"
                        k += 1

                    End If
                Next


                'Code injection to track for FINAL section of status ID's not used in current model
                Dim match As Boolean
                ' Footings present only in the comparison model are appended last.
                For y = 1 To CheckSheet.RowCount - 1
                    match = False
                    Try
                        s2 = CheckSheet1.Item(y, 20).Value.ToString()
                        array2 = (s2.Split("|"))
                    Catch ex As Exception
                        s2 = "None|None"
                        array2 = (s2.Split("|"))
                    End Try
                    ' The same key rule, so keys from both sheets can be compared.
                    s2 = array2(1)

                    For x = 1 To Sheet.RowCount - 1

                        'extracting Tracking ID from Current Model Excel for line s1
                        Try
                            s1 = InfoSheet1.Item(x, 20).Value.ToString()
                            array1 = (s1.Split("|"))
                        Catch ex As Exception
                            s1 = "None|None"
                            array1 = (s1.Split("|"))
                        End Try
                        s1 = array1(1)


                        If s1 = s2 Then
                            match = True

                            Exit For
                        End If
                    Next
                    ' Adds the extra footing with "None" as its ID.
                    If match = False Then
                        InfoSheet.Item(k, 0).Value = "None"
                        InfoSheet.Item(k, 7).Value = s2
                        InfoSheet.Item(k, 1).Value = "Not present in this model"
                        k += 1
                    End If

                Next
                ' Fits columns A and B once all footing rows exist.
                InfoSheet.Item(0, 0).EntireColumn.AutoFit()
                InfoSheet.Item(0, 1).EntireColumn.AutoFit()
            End If
        End If

        ' Wall Foundations block. It is the only category here with no rounded coordinate list:
        ' solids and edges are compared as plain text in columns 7 and 8.
        If WallFoundationsBool = True Then

            If WallFoundationsBool1 = False Then
                InfoSheet = IInfoWB.Worksheets("Wall Foundations").Cells
                Sheet = CurrentWB.Worksheets("Wall Foundations").UsedRange
                InfoSheet1 = CurrentWB.Worksheets("Wall Foundations").Cells

                Dim k As Integer = 1

                InfoSheet.Item(k - 1, 0).Value = "ID:"
                InfoSheet.Item(k - 1, 1).Value = "Tracked Changes:"
                InfoSheet.Item(k - 1, 2).Value = "Modifier:"
                InfoSheet.Item(k - 1, 3).Value = "Modifier Comments:"
                InfoSheet.Item(k - 1, 4).Value = "Status:"
                InfoSheet.Item(k - 1, 5).Value = "Approver:"
                InfoSheet.Item(k - 1, 6).Value = "Approver Comments:"
                InfoSheet.Item(k - 1, 7).Value = "Compare ID:"

                InfoSheet.Item(0, 0).EntireRow.Font.Bold = True
                InfoSheet.Item(0, 0).EntireRow.Font.Size = 12
                InfoSheet.Item(0, 2).EntireColumn.AutoFit()
                InfoSheet.Item(0, 3).EntireColumn.AutoFit()
                InfoSheet.Item(0, 4).EntireColumn.AutoFit()
                InfoSheet.Item(0, 5).EntireColumn.AutoFit()
                InfoSheet.Item(0, 6).EntireColumn.AutoFit()
                InfoSheet.Item(0, 7).EntireColumn.AutoFit()

                Dim txt As String
                ' Each current wall foundation is listed as absent at its own index.
                For x = 1 To Sheet.RowCount - 1

                    txt = InfoSheet1.Item(x, 0).Value.ToString()
                    InfoSheet.Item(x, 0).Value = txt
                    InfoSheet.Item(x, 1).Value = "Not present in comparison model"
                    InfoSheet.Item(x, 7).Value = ("None" & "(" & txt & ")")
                    InfoSheet.Item(0, 0).EntireColumn.AutoFit()
                    InfoSheet.Item(0, 1).EntireColumn.AutoFit()


                Next
            Else
                ' Both wall-foundation sheets are bound for the full comparison.
                InfoSheet = IInfoWB.Worksheets("Wall Foundations").Cells
                Sheet = CurrentWB.Worksheets("Wall Foundations").UsedRange
                CheckSheet = CompareWB.Worksheets("Wall Foundations").UsedRange
                InfoSheet1 = CurrentWB.Worksheets("Wall Foundations").Cells
                CheckSheet1 = CompareWB.Worksheets("Wall Foundations").Cells

                ' A fresh appended-row counter for wall foundations.
                Dim k As Integer = 1

                InfoSheet.Item(k - 1, 0).Value = "ID:"
                InfoSheet.Item(k - 1, 1).Value = "Tracked Changes:"
                InfoSheet.Item(k - 1, 2).Value = "Modifier:"
                InfoSheet.Item(k - 1, 3).Value = "Modifier Comments:"
                InfoSheet.Item(k - 1, 4).Value = "Status:"
                InfoSheet.Item(k - 1, 5).Value = "Approver:"
                InfoSheet.Item(k - 1, 6).Value = "Approver Comments:"
                InfoSheet.Item(k - 1, 7).Value = "Compare ID:"
                InfoSheet.Item(0, 0).EntireRow.Font.Bold = True
                InfoSheet.Item(0, 0).EntireRow.Font.Size = 12
                InfoSheet.Item(0, 2).EntireColumn.AutoFit()
                InfoSheet.Item(0, 3).EntireColumn.AutoFit()
                InfoSheet.Item(0, 4).EntireColumn.AutoFit()
                InfoSheet.Item(0, 5).EntireColumn.AutoFit()
                InfoSheet.Item(0, 6).EntireColumn.AutoFit()
                InfoSheet.Item(0, 7).EntireColumn.AutoFit()

                Dim Extemp As List(Of String)
                Dim modified As Boolean
                Dim s1 As String
                Dim s2 As String
                Dim array1() As String
                Dim array2() As String
                Dim c As Double
                Dim d As Double
                Dim TrID As String
                Dim TrChanges As String


                ' The same pairing loop over wall-foundation rows.
                For x = 1 To Sheet.RowCount - 1
                    Extemp = New List(Of String)
                    modified = False
                    TrID = InfoSheet1.Item(x, 0).Value.ToString()
                    ' The column-20 key with the "None" fallback, as elsewhere.
                    Try
                        s1 = InfoSheet1.Item(x, 20).Value.ToString()
                        array1 = (s1.Split("|"))

                    Catch ex As Exception
                        s1 = "None|None"
                        array1 = (s1.Split("|"))

                    End Try

                    s1 = array1(1)

                    'If Trackig.xls does not contain the tracking ID from current sheet then skip the next
                    'section of iteration and move to the next row
                    For y = 1 To CheckSheet.RowCount - 1
                        Try
                            ' The comparison key is parsed identically.
                            s2 = CheckSheet1.Item(y, 20).Value.ToString()
                            array2 = (s2.Split("|"))

                        Catch ex As Exception
                            s2 = "None|None"
                            array2 = (s2.Split("|"))

                        End Try

                        s2 = array2(1)


                        If s1 = s2 Then
                            ' The paired row's comparison ID becomes the Compare ID.
                            TrChanges = CheckSheet1.Item(y, 0).Value.ToString()
                            modified = True

                            If InfoSheet1.Item(x, 1).Value.ToString() <> CheckSheet1.Item(y, 1).Value.ToString() Then
                                Extemp.Add("Name")
                            End If

                            ' Both elevations are exact-text checks for this category.
                            If InfoSheet1.Item(x, 2).Value.ToString() <> CheckSheet1.Item(y, 2).Value.ToString() Then
                                Extemp.Add("Elevation at Top")
                            End If

                            If InfoSheet1.Item(x, 3).Value.ToString() <> CheckSheet1.Item(y, 3).Value.ToString() Then
                                Extemp.Add("Elevation at Bottom")
                            End If
                            ' Width and length are the only snapped fields for wall foundations.
                            c = InfoSheet1.Item(x, 4).Value.ToString()
                            d = CheckSheet1.Item(y, 4).Value.ToString()
                            c = Math.Round(c / Tolerance) * Tolerance
                            d = Math.Round(d / Tolerance) * Tolerance
                            If c <> d Then
                                Extemp.Add("Width")
                            End If
                            c = InfoSheet1.Item(x, 5).Value.ToString()
                            d = CheckSheet1.Item(y, 5).Value.ToString()
                            c = Math.Round(c / Tolerance) * Tolerance
                            d = Math.Round(d / Tolerance) * Tolerance
                            If c <> d Then
                                Extemp.Add("Length")
                            End If

                            ' Material is in column 6 here; read errors are ignored.
                            If My.Settings.MaterialsCheck = True Then
                                Try
                                    If InfoSheet1.Item(x, 6).Value.ToString() <> CheckSheet1.Item(y, 6).Value.ToString() Then
                                        Extemp.Add("Material")
                                    End If
                                Catch ex As Exception
                                End Try
                            End If

                            ' Solids and edges are compared as whole strings with no tolerance, so
                            ' any change in a stored number, however small, reports the geometry
                            ' as changed.
                            If InfoSheet1.Item(x, 7).Value.ToString() <> CheckSheet1.Item(y, 7).Value.ToString() Then
                                Extemp.Add("Extended Geometry (Solids)")
                            End If

                            If InfoSheet1.Item(x, 8).Value.ToString() <> CheckSheet1.Item(y, 8).Value.ToString() Then
                                Extemp.Add("Extended Geometry (Edges)")
                            End If
                            ' Ends the search at the first key match.
                            Exit For

                        End If

                    Next

                    ' Only changed or unpaired wall foundations get a row.
                    If modified = True Then

                        If Extemp.Count > 0 Then
                            'Copy full row after compare
                            InfoSheet.Item(k, 0).Value = TrID
                            InfoSheet.Item(k, 7).Value = TrChanges
                            Dim mystring1 As String = ""

                            For Each s As String In Extemp
                                mystring1 = mystring1 & ", " & s

                            Next

                            ' Stores the joined labels without the leading ", ".
                            InfoSheet.Item(k, 1).Value = mystring1.Substring(2)
                            k += 1

                        Else

                        End If

                    Else
                        ' A wall foundation with no counterpart is reported as absent.
                        InfoSheet.Item(k, 0).Value = TrID
                        InfoSheet.Item(k, 7).Value = ("None" & "(" & TrID & ")")
                        InfoSheet.Item(k, 1).Value = "Not present in comparison model"
                        k += 1

                    End If
                Next

                'Code injection to track for FINAL section of status ID's not used in current model
                Dim match As Boolean
                ' Wall foundations present only in the comparison model are appended last.
                For y = 1 To CheckSheet.RowCount - 1
                    match = False
                    Try
                        s2 = CheckSheet1.Item(y, 20).Value.ToString()
                        array2 = (s2.Split("|"))
                    Catch ex As Exception
                        s2 = "None|None"
                        array2 = (s2.Split("|"))
                    End Try
                    ' The same key parsing as in the first pass.
                    s2 = array2(1)

                    For x = 1 To Sheet.RowCount - 1

                        'extracting Tracking ID from Current Model Excel for line s1
                        Try
                            s1 = InfoSheet1.Item(x, 20).Value.ToString()
                            array1 = (s1.Split("|"))
                        Catch ex As Exception
                            s1 = "None|None"
                            array1 = (s1.Split("|"))
                        End Try
                        s1 = array1(1)

                        If s1 = s2 Then
                            match = True
                            Exit For
                        End If
                    Next
                    ' Records the extra element with the "None" ID and its tracking key.
                    If match = False Then
                        InfoSheet.Item(k, 0).Value = "None"
                        InfoSheet.Item(k, 7).Value = s2
                        InfoSheet.Item(k, 1).Value = "Not present in this model"
                        k += 1
                    End If

                Next
                ' The final widths for the wall-foundation sheet.
                InfoSheet.Item(0, 0).EntireColumn.AutoFit()
                InfoSheet.Item(0, 1).EntireColumn.AutoFit()
            End If
        End If

        ' Shows the report's first category sheet, at index 1 behind Info. That index exists only
        ' when the current model workbook had at least one sheet besides its first.
        WorkbookView1.ActiveWorksheet = IInfoWB.Worksheets(1)
        Finally
        'Release lock
        WorkbookView1.ReleaseLock()
        End Try

        ' Runs only when the comparison finished without an exception, because an exception leaves
        ' the handler straight after Finally.
        RibbonPanel4.Enabled = True
        ' The title combines the form-level document type and name set inside the lock, giving
        ' "ZALMETIX | Coordination | Status Information Document | Comparison Document.xlsx".
        Me.Text = "ZALMETIX | Coordination | " & CurrentDocType & " | " & CurrentDocName

    End Sub
End Class
