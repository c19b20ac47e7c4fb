' Drives the add-in as Revit and a user do: a model file, the commands, the ribbon's own buttons,
' the grid, and the dialogs answered through their own buttons.
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public MustInherit Class Harness
    Implements IDisposable

    Protected UIApp As UIApplication
    Protected Doc As Document
    ''' <summary>
    ''' The text of every dialog that opened, in order.
    ''' </summary>
    Protected ReadOnly Shown As New List(Of String)
    Private ReadOnly answers As New Queue(Of Tuple(Of String, Action(Of Form)))
    Private WithEvents DialogTimer As New Timer With {.Interval = 50}

    ''' <summary>
    ''' Every element of the sample model with a managed ID "t|&lt;its id&gt;".
    ''' </summary>
    Protected Shared ReadOnly WithIDs As String() = {100, 101, 200, 300, 400, 500, 600}.Select(Function(i) i & " Managed Coordination ID=t|" & i).ToArray

    ''' <summary>
    ''' Opens a copy of the sample model, each edit "id key=value" setting or adding that field of the
    ''' element, as the host does: the add-in's application starts first.
    ''' </summary>
    Protected Sub OpenModel(ParamArray edits As String())
        Dim lines = File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample.model")).ToList
        For Each edit In edits
            Dim id = edit.Split(" "c)(0), field = edit.Substring(id.Length + 1)
            Dim i = lines.FindIndex(Function(l) l.Split(ControlChars.Tab)(1) = id)
            Dim fields = lines(i).Split(ControlChars.Tab).ToList
            Dim k = fields.FindIndex(3, Function(f) f.StartsWith(field.Split("="c)(0) & "="))
            If k < 0 Then fields.Add(field) Else fields(k) = field
            lines(i) = String.Join(ControlChars.Tab, fields)
        Next
        Dim model = Path.GetTempFileName
        File.WriteAllLines(model, lines)
        Dim app As New Autodesk.Revit.ApplicationServices.Application
        RecordsOffice.strIDs.Clear()
        RecordsOffice.strStats.Clear()
        RecordsOffice.strManagedIDs.Clear()
        Call New ZALMETIXApp().OnStartup(New UIControlledApplication(app))
        UIApp = New UIApplication(app)
        Doc = UIApp.OpenAndActivateDocument(model).Document
    End Sub

    Protected Sub SelectElements(ParamArray ids As Integer())
        UIApp.ActiveUIDocument.Selection.SetElementIds(ids.Select(Function(i) New ElementId(i)).ToList)
    End Sub

    Protected Function Selected() As Integer()
        Return UIApp.ActiveUIDocument.Selection.GetElementIds.Select(Function(i) i.IntegerValue).ToArray
    End Function

    Protected Function Param(id As Integer, name As String) As String
        Return Doc.GetElement(New ElementId(id)).LookupParameter(name).AsValueString
    End Function

    ''' <summary>
    ''' A user's edit in Revit: one parameter in a "Modify" transaction.
    ''' </summary>
    Protected Sub Modify(id As Integer, name As String, value As String)
        Dim t As New Transaction(Doc, "Modify")
        t.Start()
        Doc.GetElement(New ElementId(id)).LookupParameter(name).Set(value)
        t.Commit()
    End Sub

    ''' <summary>
    ''' Runs the command as Revit does and returns the window it opened.
    ''' </summary>
    Protected Function Run(command As IExternalCommand) As Form
        Assert.Equal(Result.Succeeded, command.Execute(New ExternalCommandData(UIApp), "", New ElementSet))
        Return Application.OpenForms.Cast(Of Form).Last
    End Function

    ''' <summary>
    ''' The coordination window on the selected elements, the export filter answered with a button.
    ''' </summary>
    Protected Function Coordination(Optional filter As String = "All Elements") As Form
        Answer(filter)
        Return Run(New ZALMETIXSelectStuff)
    End Function

    ''' <summary>
    ''' The next dialog that opens is answered with this button, after the action has filled it in.
    ''' A dialog with no answer waiting is closed.
    ''' </summary>
    Protected Sub Answer(button As String, Optional fill As Action(Of Form) = Nothing)
        answers.Enqueue(Tuple.Create(button, fill))
        DialogTimer.Start()
    End Sub

    Private Sub DialogTimer_Tick(sender As Object, e As EventArgs) Handles DialogTimer.Tick
        Dim dialog = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
        If dialog Is Nothing Then Return
        Dim message = dialog.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Shown.Add(If(message Is Nothing, dialog.Text, CStr(message.GetValue(dialog))))
        If answers.Count = 0 Then
            dialog.Close()
            Return
        End If
        Dim answer = answers.Dequeue
        answer.Item2?.Invoke(dialog)
        Dim button = Controls(dialog).OfType(Of Button).FirstOrDefault(Function(b) b.Text.Replace("&", "") = answer.Item1)
        ' Clicked after this tick, so a dialog that the click opens (a file dialog's overwrite
        ' question) is answered by the next one.
        If button Is Nothing Then dialog.Close() Else dialog.BeginInvoke(New MethodInvoker(AddressOf button.PerformClick))
    End Sub

    Protected Shared Function Controls(parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(Controls(c)))
    End Function

    Protected Shared Function Ribbon(form As Form, text As String) As RibbonButton
        Return form.Controls.OfType(Of Ribbon).Single.Tabs.SelectMany(Function(t) t.Panels).
            SelectMany(Function(p) p.Items).OfType(Of RibbonButton).First(Function(b) b.Text = text)
    End Function

    Protected Shared Sub Click(form As Form, text As String)
        Ribbon(form, text).PerformClick()
    End Sub

    Protected Shared Function View(form As Form) As WorkbookView
        Return form.Controls.OfType(Of WorkbookView).Single
    End Function

    Protected Shared Function Cells(form As Form, sheet As String) As IRange
        Return View(form).ActiveWorkbook.Worksheets(sheet).Cells
    End Function

    ''' <summary>
    ''' Chooses the sheet's tab and selects the rows in one column, as a user does in the grid.
    ''' </summary>
    Protected Shared Sub SelectRows(form As Form, sheet As String, first As Integer, last As Integer)
        Dim tabs = View(form).Controls.OfType(Of TabControl).Single
        Dim index = tabs.TabPages.Cast(Of TabPage).ToList.FindIndex(Function(t) t.Text = sheet)
        If tabs.SelectedIndex = index AndAlso tabs.TabCount > 1 Then tabs.SelectedIndex = If(index = 0, 1, 0)
        tabs.SelectedIndex = index
        Dim grid = View(form).Controls.OfType(Of DataGridView).Single
        grid.ClearSelection()
        For r = first To last
            grid(1, r).Selected = True
        Next
    End Sub

    ''' <summary>
    ''' Opens a file through the window's Open button and its file dialog.
    ''' </summary>
    Protected Sub OpenFile(form As Form, file As String)
        Answer("Open", Sub(d) Controls(d).OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file)
        Click(form, "Open")
    End Sub

    ''' <summary>
    ''' Saves the active workbook through the window's Save button and its file dialog.
    ''' </summary>
    Protected Function SaveAs(form As Form, name As String) As String
        Dim file = Path.Combine(Path.GetTempPath, name)
        IO.File.Delete(file)
        Answer("Save", Sub(d) Controls(d).OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file)
        Answer("OK")
        Click(form, "Save")
        Return file
    End Function

    ''' <summary>
    ''' Fills in the Settings dialog.
    ''' </summary>
    Protected Shared Sub Settings(dialog As Form, materials As Boolean, tolerance As Decimal)
        Controls(dialog).OfType(Of CheckBox).Single.Checked = materials
        Controls(dialog).OfType(Of NumericUpDown).Single.Value = tolerance
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DialogTimer.Dispose()
        For Each f In Application.OpenForms.Cast(Of Form).ToList
            f.Dispose()
        Next
    End Sub

End Class
