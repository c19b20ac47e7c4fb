' Writes identifier values into Revit element parameters and manages the SpreadsheetGear workbooks
' shown in WorkbookView1. The ID tools write to the parameter named by IDString on the elements
' currently selected in Revit, each inside a "Coordination Tool" transaction, and all value writes
' go through SetParameterValue. RibbonButton7 and RibbonButton8 share strIDSwop, so "Get ID" has
' to run before the ID can be copied onto other elements. OpenWorkbook fills in CurrentDocType,
' CurrentDocName and CompareDocName, and adds a dropdown entry whose click handler, ClickWorkbook,
' looks up that workbook by name later. Every workbook access is wrapped in GetLock and
' ReleaseLock on the view.
Imports System.Drawing.Printing

Imports RDB = Autodesk.Revit.DB
Imports RUI = Autodesk.Revit.UI
Imports SG = SpreadsheetGear
Imports SGWF = SpreadsheetGear.Windows.Forms
Imports System.Runtime.InteropServices

Partial Public Class frmCoordination
    Inherits System.Windows.Forms.Form


    Public Shared Sub SetParameterValue(p As RDB.Parameter, value As Object)

        Try
            ' Get the value type of the value provided
            If (value.GetType.Equals(GetType(String))) Then
                ' If a string, first try setting the value as a string
                Dim bstatus As Boolean
                ' SetValueString returns a Boolean instead of throwing when it rejects the text,
                ' so a False result just falls through to the typed parsing below.
                bstatus = p.SetValueString(TryCast(value, String))
                If (bstatus = True) Then
                    Exit Sub
                End If
            End If

            ' Only set based on the type of the value if SetValueString fails or the value type is not a string
            Select Case (p.StorageType)
                Case RDB.StorageType.[Double]
                    If (value.GetType.Equals(GetType(String))) Then
                        ' Double.Parse uses the current culture, so the decimal separator the user
                        ' types has to match it.
                        p.[Set](Double.Parse(TryCast(value, String)))
                    Else
                        p.[Set](Convert.ToDouble(value))
                    End If
                    Exit Sub
                Case RDB.StorageType.[Integer]
                    If (value.GetType.Equals(GetType(String))) Then
                        p.[Set](Int32.Parse(TryCast(value, String)))
                    Else
                        p.[Set](Convert.ToInt32(value))
                    End If
                    Exit Sub
                Case RDB.StorageType.ElementId
                    If (value.GetType.Equals(GetType(RDB.ElementId))) Then
                        p.[Set](TryCast(value, RDB.ElementId))
                    ElseIf (value.GetType.Equals(GetType(String))) Then
                        p.[Set](New RDB.ElementId(Int32.Parse(TryCast(value, String))))
                    Else
                        p.[Set](New RDB.ElementId(Convert.ToInt32(value)))
                    End If
                    Exit Sub
                Case RDB.StorageType.String
                    ' Reached for String parameters only when SetValueString refused the text or
                    ' the value was not a string, so any object is stored through its ToString.
                    p.[Set](value.ToString())
                    Exit Sub
            End Select
        Catch
            ' Every failure inside the Try becomes this one message and the original exception is
            ' dropped. That includes a parse error, a Nothing parameter, or a Nothing value
            ' reaching GetType.
            Throw New Exception("Invalid Value Input!")
        End Try
    End Sub

    ''' <summary>
    ''' Hides this form while frmIDS is shown modally, then reads RunIDS to pick the mode: "Cancel",
    ''' "All", "All + Approve" or "Pending". Any other value writes nothing and closes the form.
    ''' </summary>
    Private Sub RibbonButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RibbonButton2.Click

        ' The form stays hidden while frmIDS is open. Every path that returns early sets Visible
        ' back to True before it exits.
        Me.Visible = False
        Dim fIDS As New frmIDS
        fIDS.ShowDialog()

        If RunIDS = "Cancel" Then
            Me.Visible = True
            Exit Sub
        End If

        Dim Transaction1 As RDB.Transaction = Nothing
        Dim doc As RUI.UIDocument = Rvtapp.ActiveUIDocument
        ' The transaction is created here but only started inside the branch that matches. The
        ' Cancel and "No" exits leave it unstarted.
        Transaction1 = New RDB.Transaction(doc.Document, "Coordination Tool")

        If RunIDS = "All" Then
            Dim x As New MsgBoxResult
            x = MsgBox("Are you sure that you want to perform this operation? This will cause the generation of possible new IDs.", vbYesNo)
            If x = vbNo Then
                Me.Visible = True
                Exit Sub
            End If
            Transaction1.Start()
            Try

                Dim curDoc As RDB.Document = doc.Document
                ' Get the set of all elements selected in the GUI by their element ids
                Dim selectedElementIds As ICollection(Of RDB.ElementId) = doc.Application.ActiveUIDocument.Selection.GetElementIds()
                ' The selection is read when the transaction starts, so elements selected while
                ' frmIDS was open are the ones that get processed.
                Dim intNoElements As Integer = selectedElementIds.Count()
                For i As Integer = 0 To intNoElements - 1
                    ' Get a single element from the current document
                    Dim curElement As RDB.Element = curDoc.GetElement(selectedElementIds(i))
                    Dim param As RDB.ParameterSet = curElement.Parameters
                    ' Every parameter is scanned and the code acts only on those whose name equals
                    ' IDString. An element with no such parameter is skipped without any message.
                    For Each p As RDB.Parameter In param
                        If p.Definition.Name = IDString Then
                            Dim curId As Int32 = curElement.Id.IntegerValue
                            Dim strId As String = curId.ToString()
                            Try
                                Dim pID As RDB.Parameter = curElement.LookupParameter(IDString)
                                ' The timestamp parts are not zero-padded and DateTime.Now is read
                                ' once for each part. Minute 5, second 4 and millisecond 12 come
                                ' out as "...:5:4 - (12)". Reads taken across a second boundary
                                ' can mix two instants.
                                Dim datetime As String = System.DateTime.Now.Year & "/" & System.DateTime.Now.Month & "/" & System.DateTime.Now.Day & " - " & System.DateTime.Now.Hour & ":" & System.DateTime.Now.Minute & ":" & System.DateTime.Now.Second & " - (" & System.DateTime.Now.Millisecond & ")"
                                ' Stores "timestamp|elementId", for example "<timestamp>|1234" for
                                ' element 1234, so each element gets its own time reading.
                                SetParameterValue(pID, datetime & "|" & strId)
                            Catch ex As Exception
                                ' A failure on one element shows this message and the loop goes on
                                ' to the next element. Values written to earlier elements stay in
                                ' place.
                                MsgBox("Could not add parameter values for element with id: " & strId)
                            End Try
                        End If
                    Next
                Next

            Catch ex As Exception

            End Try
            ' The commit runs even when the outer Catch has caught an exception, so every write
            ' made before that exception is kept.
            Transaction1.Commit()

        End If

        ' These are separate If blocks, not ElseIf. Only one can run, because each tests a
        ' different RunIDS value.
        If RunIDS = "All + Approve" Then
            Dim x As New MsgBoxResult
            x = MsgBox("Are you sure that you want to perform this operation? This will cause the generation of possible new IDs.", vbYesNo)
            If x = vbNo Then
                Me.Visible = True
                Exit Sub
            End If
            Transaction1.Start()
            Try

                Dim curDoc As RDB.Document = doc.Document
                ' Get the set of all elements selected in the GUI by their element ids
                Dim selectedElementIds As ICollection(Of RDB.ElementId) = doc.Application.ActiveUIDocument.Selection.GetElementIds()
                Dim intNoElements As Integer = selectedElementIds.Count()
                For i As Integer = 0 To intNoElements - 1
                    ' Get a single element from the current document
                    Dim curElement As RDB.Element = curDoc.GetElement(selectedElementIds(i))
                    Dim param As RDB.ParameterSet = curElement.Parameters
                    For Each p As RDB.Parameter In param
                        If p.Definition.Name = IDString Then
                            Dim curId As Int32 = curElement.Id.IntegerValue
                            Dim strId As String = curId.ToString()
                            Try
                                Dim pID As RDB.Parameter = curElement.LookupParameter(IDString)
                                Dim datetime As String = System.DateTime.Now.Year & "/" & System.DateTime.Now.Month & "/" & System.DateTime.Now.Day & " - " & System.DateTime.Now.Hour & ":" & System.DateTime.Now.Minute & ":" & System.DateTime.Now.Second & " - (" & System.DateTime.Now.Millisecond & ")"
                                SetParameterValue(pID, datetime & "|" & strId)
                                ' If the element has no parameter named StatusString,
                                ' LookupParameter yields Nothing and SetParameterValue throws. The
                                ' message then appears, but the ID written just above stays.
                                Dim pStatus As RDB.Parameter = curElement.LookupParameter(StatusString)
                                ' The status text goes through SetParameterValue, so on a String
                                ' parameter SetValueString is tried first.
                                SetParameterValue(pStatus, "Approved")

                            Catch ex As Exception
                                MsgBox("Could not add parameter values for element with id: " & strId)
                            End Try
                        End If
                    Next
                Next

            Catch ex As Exception

            End Try
            Transaction1.Commit()

        End If

        If RunIDS = "Pending" Then
            Dim x As New MsgBoxResult
            x = MsgBox("Are you sure that you want to perform this operation? This will cause the generation of possible new IDs.", vbYesNo)
            If x = vbNo Then
                Me.Visible = True
                Exit Sub
            End If
            Transaction1.Start()
            Try

                Dim curDoc As RDB.Document = doc.Document
                ' Get the set of all elements selected in the GUI by their element ids
                Dim selectedElementIds As ICollection(Of RDB.ElementId) = doc.Application.ActiveUIDocument.Selection.GetElementIds()
                Dim intNoElements As Integer = selectedElementIds.Count()
                For i As Integer = 0 To intNoElements - 1
                    ' Get a single element from the current document
                    Dim curElement As RDB.Element = curDoc.GetElement(selectedElementIds(i))
                    Dim param As RDB.ParameterSet = curElement.Parameters
                    For Each p As RDB.Parameter In param
                        If p.Definition.Name = IDString Then
                            Dim curId As Int32 = curElement.Id.IntegerValue
                            Dim strId As String = curId.ToString()
                            Try
                                Dim pID As RDB.Parameter = curElement.LookupParameter(IDString)
                                Dim datetime As String = System.DateTime.Now.Year & "/" & System.DateTime.Now.Month & "/" & System.DateTime.Now.Day & " - " & System.DateTime.Now.Hour & ":" & System.DateTime.Now.Minute & ":" & System.DateTime.Now.Second & " - (" & System.DateTime.Now.Millisecond & ")"
                                SetParameterValue(pID, datetime & "|" & strId)
                                Dim pStatus As RDB.Parameter = curElement.LookupParameter(StatusString)
                                ' Identical to the "All + Approve" branch except for the status
                                ' text written.
                                SetParameterValue(pStatus, "Pending")

                            Catch ex As Exception
                                MsgBox("Could not add parameter values for element with id: " & strId)
                            End Try
                        End If
                    Next
                Next

            Catch ex As Exception

            End Try
            Transaction1.Commit()

        End If


        ' This point is reached after any mode, including a RunIDS value that none of the blocks
        ' recognise. The form is shown again and then closed at once, and the message box appears
        ' after the close.
        Me.Visible = True
        Me.Close()

        MsgBox("Click on 'Modify' To update elements", vbInformation, "ZALMETIX")


    End Sub

    ''' <summary>
    ''' Reads the ID parameter of exactly one selected element into strIDSwop and shows it in the
    ''' RibbonPanel3 caption, where RibbonButton8 picks it up.
    ''' </summary>
    Private Sub RibbonButton7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RibbonButton7.Click

        Dim Transaction1 As RDB.Transaction = Nothing
        Dim doc As RUI.UIDocument = Rvtapp.ActiveUIDocument
        Transaction1 = New RDB.Transaction(doc.Document, "Coordination Tool")
        ' The transaction only wraps reads here. It is committed on every exit, including both
        ' early returns below.
        Transaction1.Start()

        Try

            Dim curDoc As RDB.Document = doc.Document
            ' Get the set of all elements selected in the GUI by their element ids
            Dim selectedElementIds As ICollection(Of RDB.ElementId) = doc.Application.ActiveUIDocument.Selection.GetElementIds()

            ' Two or more selected elements are refused before any value is read, so strIDSwop
            ' keeps its previous value.
            If selectedElementIds.Count > 1 Then
                MsgBox("Only one selected object allowed for this tool", vbInformation, "ZALMETIX")
                Transaction1.Commit()
                Exit Sub
            End If
            If selectedElementIds.Count = 0 Then
                MsgBox("Select an element first.", vbInformation, "ZALMETIX")
                Transaction1.Commit()
                Exit Sub
            End If

            Dim curElement As RDB.Element = curDoc.GetElement(selectedElementIds(0))
            Dim param As RDB.ParameterSet = curElement.Parameters
            For Each p As RDB.Parameter In param
                If p.Definition.Name = IDString Then
                    Dim curId As Int32 = curElement.Id.IntegerValue
                    Dim strId As String = curId.ToString()
                    Try
                        ' If the element has no parameter named IDString, LookupParameter returns
                        ' Nothing and the AsString call throws, which leads to the message in the
                        ' Catch.
                        Dim swopID As String = curElement.LookupParameter(IDString).AsString
                        strIDSwop = swopID
                        ' The panel caption shows the ID that was captured, for example "Model
                        ' Tools (<id>)", so the user can see what will be copied.
                        Me.RibbonPanel3.Text = "Model Tools (" & strIDSwop & ")"

                    Catch
                        MsgBox("Could not get parameter values for element with id: " & strId)
                    End Try
                End If
            Next

        Catch ex As Exception

        End Try
        Transaction1.Commit()

    End Sub

    ''' <summary>
    ''' Copies the captured strIDSwop into the ID parameter of every selected element, so they all
    ''' end up with the same ID.
    ''' </summary>
    Private Sub RibbonButton8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RibbonButton8.Click

        ' In VB, comparing a Nothing string with "" using = gives True, so the first test already
        ' covers Nothing.
        If strIDSwop = "" OrElse strIDSwop Is Nothing OrElse strIDSwop.Length < 1 Then
            MsgBox("No ID set. Use 'Get ID' first.", vbInformation, "ZALMETIX")
            Exit Sub
        End If

        Dim Transaction1 As RDB.Transaction = Nothing
        Dim doc As RUI.UIDocument = Rvtapp.ActiveUIDocument
        Transaction1 = New RDB.Transaction(doc.Document, "Coordination Tool")
        Transaction1.Start()

        Try

            Dim curDoc As RDB.Document = doc.Document
            ' Get the set of all elements selected in the GUI by their element ids
            Dim selectedElementIds As ICollection(Of RDB.ElementId) = doc.Application.ActiveUIDocument.Selection.GetElementIds()
            Dim intNoElements As Integer = selectedElementIds.Count()
            For i As Integer = 0 To intNoElements - 1
                ' Get a single element from the current document
                Dim curElement As RDB.Element = curDoc.GetElement(selectedElementIds(i))
                Dim param As RDB.ParameterSet = curElement.Parameters
                For Each p As RDB.Parameter In param
                    If p.Definition.Name = IDString Then
                        Dim curId As Int32 = curElement.Id.IntegerValue
                        Dim strId As String = curId.ToString()
                        Try
                            Dim pM As RDB.Parameter = curElement.LookupParameter(IDString)
                            ' The value is written exactly as captured, with no new timestamp and
                            ' no element id appended.
                            SetParameterValue(pM, strIDSwop)

                        Catch ex As Exception
                            MsgBox("Could not add parameter values for element with id: " & strId)
                        End Try
                    End If
                Next
            Next

        Catch ex As Exception

        End Try
        Transaction1.Commit()

    End Sub

    Private Sub RibbonButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RibbonButton3.Click

        ' Only .xlsx is offered because SaveActiveWorkbook always writes the OpenXML format.
        SaveFileDialog1.Filter = "Excel|*.xlsx"
        Dim rDialogResult As System.Windows.Forms.DialogResult = SaveFileDialog1.ShowDialog
        ' Any dialog result other than Cancel goes on to save.
        If rDialogResult <> System.Windows.Forms.DialogResult.Cancel Then
            ' The lock is taken here and again inside SaveActiveWorkbook. Each GetLock is matched
            ' by a ReleaseLock in a Finally block.
            WorkbookView1.GetLock()
            Try
                SaveActiveWorkbook(WorkbookView1, SaveFileDialog1.FileName)
            Finally
                WorkbookView1.ReleaseLock()
            End Try
        End If
    End Sub

    Public Sub SaveActiveWorkbook(ByRef WorkbookView As SGWF.WorkbookView, ByVal wbName As String)
        WorkbookView.GetLock()
        Try
            ' The format is fixed as OpenXMLWorkbook whatever extension the chosen file name has.
            WorkbookView.ActiveWorkbook.SaveAs(wbName, SG.FileFormat.OpenXMLWorkbook)
            MsgBox("Saved as " & wbName)
        Finally
            WorkbookView.ReleaseLock()
            ' The caption is rebuilt from CurrentDocType and CurrentDocName in Finally, so it is
            ' refreshed even when SaveAs throws. The exception still propagates afterwards.
            Me.Text = "ZALMETIX | Coordination | " & CurrentDocType & " | " & CurrentDocName
        End Try
    End Sub

    Private Sub RibbonButton4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RibbonButton4.Click

        WorkbookView1.GetLock()
        Try
            ' The filter allows .csv and any file, and Workbooks.Open reads each one into the same
            ' workbook set.
            OpenFileDialog1.Filter = "Excel|*.xlsx*|Comma Delimited|*.csv|All Files|*.*"
            Dim rDialogResult As System.Windows.Forms.DialogResult = OpenFileDialog1.ShowDialog
            If rDialogResult <> System.Windows.Forms.DialogResult.Cancel Then
                OpenWorkbook(WorkbookView1, OpenFileDialog1.FileName)
            End If
        Finally
            WorkbookView1.ReleaseLock()
        End Try
    End Sub

    ''' <summary>
    ''' Dropdown handler: xWorkbookName holds the workbook name, which is used as the key into
    ''' Workbooks. Cell A1 of the first sheet sets CurrentDocType; an empty A1 makes ToString throw,
    ''' and the lock is still released. CurrentDocName and the caption are not updated here.
    ''' </summary>
    Public Sub ClickWorkbook(ByVal sender As Object, ByVal e As EventArgs)

        ' The sender is the xRibbonButton created in OpenWorkbook. Its xWorkbookName is copied
        ' from the workbook's Name, which is why the lookup by name below finds it.
        Dim Btn As xRibbonButton = TryCast(sender, xRibbonButton)
        WorkbookView1.GetLock()
        Try
            WorkbookView1.ActiveWorkbook = WorkbookView1.ActiveWorkbookSet.Workbooks(Btn.xWorkbookName)
            Dim myCells As SG.IRange = WorkbookView1.ActiveWorkbook.Worksheets(0).Cells
            ' Cells(0, 0) is zero-based, so this reads cell A1.
            CurrentDocType = myCells(0, 0).Value.ToString
        Finally
            WorkbookView1.ReleaseLock()
        End Try
    End Sub

    Public Sub OpenWorkbook(ByRef WorkbookView As SGWF.WorkbookView, ByVal wbName As String)
        WorkbookView.GetLock()
        Try
            '--- Open the workbook and set it active ---
            Dim myWorkbook As SG.IWorkbook = WorkbookView.ActiveWorkbookSet.Workbooks.Open(wbName)
            WorkbookView.ActiveWorkbook = myWorkbook

            'Check for Model Information Document
            Try
                ' Cell A1 of the first sheet names the document type. If A1 is empty, ToString
                ' throws, the inner Catch ignores it, and CurrentDocType and CurrentDocName keep
                ' their earlier values.
                Dim myCells As SG.IRange = myWorkbook.Worksheets(0).Cells
                CurrentDocType = myCells(0, 0).Value.ToString
                CurrentDocName = myWorkbook.Name
                ' A workbook whose A1 reads exactly "Model Information Document" also has its name
                ' stored in CompareDocName, which keeps the most recently opened one.
                If CurrentDocType = "Model Information Document" Then
                    CompareDocName = myWorkbook.Name
                End If
            Catch ex As Exception

            End Try

            ' A dropdown entry is added each time a workbook is opened, even when A1 could not be
            ' read.
            Dim ListItem = New xRibbonButton()
            ListItem.Text = myWorkbook.Name
            ListItem.xWorkbookName = myWorkbook.Name
            Me.RibbonButton12.DropDownItems.Add(ListItem)

            Dim cnt = RibbonButton12.DropDownItems.Count
            ' The item just added is the last one, so Count - 1 attaches ClickWorkbook to it alone
            ' and leaves the handlers on earlier items unchanged.
            AddHandler RibbonButton12.DropDownItems(cnt - 1).Click, AddressOf ClickWorkbook

            ' Buttons 5 and 6 stay disabled until at least one workbook has opened. RibbonButton5
            ' turns them off again.
            RibbonButton5.Enabled = True
            RibbonButton6.Enabled = True

        Finally
            WorkbookView.ReleaseLock()
            ' The caption uses whatever CurrentDocType and CurrentDocName hold, so after a failed
            ' A1 read it still names the previous document.
            Me.Text = "ZALMETIX | Coordination | " & CurrentDocType & " | " & CurrentDocName
        End Try
    End Sub


    ''' <summary>
    ''' Activates the workbook at index i in the view's set and sets the caption from it. Index 0
    ''' gets a fixed caption, and any other index uses the workbook name, for example "Clash.xlsx
    ''' coordination sheet".
    ''' </summary>
    Public Sub SetActiveWorkbook(ByRef WorkbookView As SGWF.WorkbookView, ByVal i As Integer)
        WorkbookView.GetLock()
        ' The same index is used again just below to read the name, so both refer to the same
        ' workbook.
        WorkbookView.ActiveWorkbook = WorkbookView.ActiveWorkbookSet.Workbooks(i)

        If i = 0 Then
            Me.Text = "Active model coordination sheet"
        Else
            Me.Text = WorkbookView.ActiveWorkbookSet.Workbooks(i).Name & " coordination sheet"
        End If


        WorkbookView.ReleaseLock()
    End Sub

    Private Sub RibbonButton5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RibbonButton5.Click
        WorkbookView1.GetLock()
        ' Index 1 is the second workbook in the set and index 0 stays open. If fewer than two
        ' workbooks are loaded, this line throws before the lock is released.
        WorkbookView1.ActiveWorkbookSet.Workbooks(1).Close()
        Me.Text = "Active model coordination sheet"
        ' Both buttons are disabled together because they become usable only after OpenWorkbook
        ' runs again.
        RibbonButton5.Enabled = False
        RibbonButton6.Enabled = False
        WorkbookView1.ReleaseLock()
    End Sub
End Class
