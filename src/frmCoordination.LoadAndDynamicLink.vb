' Tracks spreadsheet selection changes and, when RibbonButton1 is checked, gathers an integer ID
' from each selected row and hands the IDs to SelectGoed. Which column holds the ID depends on
' IDMode and CurrentDocType. Loading the form sets those shared values before StartupRun runs.
Option Strict Off
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Partial Public Class frmCoordination
    Inherits System.Windows.Forms.Form

    Public Sub WorkbookView1_RangeSelectionChanged(ByVal sender As System.Object, ByVal e As SpreadsheetGear.Windows.Forms.RangeSelectionChangedEventArgs) Handles WorkbookView1.RangeSelectionChanged


        CurrRow = e.RangeSelection.Row
        CurrCol = e.RangeSelection.Column
        currRange = e.RangeSelection
        ' A selection that starts at row 0 is ignored entirely, even if it extends into lower
        ' rows.
        If CurrRow = 0 Then Exit Sub

        If Me.RibbonButton1.Checked Then

            Dim IDList As New List(Of Integer)
            Dim r As Integer
            For r = 0 To currRange.RowCount - 1
                Dim currentRow As Integer
                currentRow = r + CurrRow
                ' The lock is taken once per row and released on every path: a skipped row, an
                ' early exit, the normal end of the row, or an exception.
                WorkbookView1.GetLock()
                Dim wb As IWorkbook
                Dim cs As IRange
                wb = WorkbookView1.ActiveWorkbook
                cs = wb.ActiveWorksheet.Cells
                Try
                    Dim SelectionType As String
                    ' An empty cell has no value, so ToString throws; the outer Catch then
                    ' releases the lock and skips that row.
                    SelectionType = cs.Item(currentRow, 1).Value.ToString
                    Dim WorkingID As Integer

                    If SelectionType = "Not present in this model" Then
                        WorkbookView1.ReleaseLock()
                        Continue For
                    End If

                    If IDMode = 0 Then 'als dit correspondeert met de gewone ID modus filter dan ook de ID eruit , het formaat van dit bestand kun je vinden in de shared module bestand
                        Try
                            ' If column 0 does not parse as an integer, a message is shown and the
                            ' row adds no ID.
                            WorkingID = Convert.ToInt32(cs.Item(currentRow, 0).Value.ToString)
                            IDList.Add(WorkingID)
                        Catch ex As Exception
                            MsgBox("Could not locate the element id", MsgBoxStyle.Information, "ZALMETIX")
                        End Try

                    ElseIf CurrentDocType = "Status Information Document" Then
                        'in dit geval moet de ID van het word ParentDocument id halen
                        Dim tmp As String = cs.Item(currentRow, 7).Value.ToString
                        ' Column 7 text such as "None(123)" becomes "123" and then 123.
                        tmp = tmp.Replace("None(", "")
                        tmp = tmp.Replace(")", "")
                        WorkingID = CInt(tmp)
                        IDList.Add(WorkingID)
                    Else

                        ' Column 20 text such as "abc|42" gives 42. Text without "|" throws and
                        ' the row is skipped.
                        Dim tmp As String = cs.Item(currentRow, 20).Value.ToString 'in dit geval heean wij het over de GUID omdat wij met de Geometry modus zitten
                        Dim tempstring = tmp.Split("|"c)
                        WorkingID = CInt(tempstring(1))

                        IDList.Add(WorkingID)
                    End If
                    ' This tests the selection's first row, not currentRow. If that row lies past
                    ' the used range, the handler returns without calling SelectGoed.
                    If CurrRow > WorkbookView1.ActiveWorksheet.UsedRange.RowCount - 1 Then
                        WorkbookView1.ReleaseLock()

                        Exit Sub
                    End If
                    WorkbookView1.ReleaseLock()
                Catch ex As Exception
                    WorkbookView1.ReleaseLock()
                End Try
            Next
            If IDList.Count = 0 Then Exit Sub
            ' Several IDs are copied into an array for the array form of SelectGoed. A single ID
            ' uses the integer form.
            If IDList.Count > 1 Then
                Dim intArray As Integer()
                Dim count As Integer = 0
                For Each item As Integer In IDList
                    ReDim Preserve intArray(count)
                    intArray(count) = item
                    count += 1
                Next
                SelectGoed(intArray)
            Else
                SelectGoed(IDList(0))
            End If

        End If



    End Sub


    Private Sub frmCoordination_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        IDString = ReturnIDstring()
        StatusString = ReturnStatusstring()
        ' IDMode must be set before StartupRun, and before any selection event reads it.
        IDMode = 0 'Default the selection to ID mode
        StartupRun()
        Me.Ribbon1.OrbStyle = RibbonOrbStyle.Office_2010
        Me.Text = "ZALMETIX | Coordination | " & CurrentDocType & " | " & CurrentDocName

    End Sub

End Class
