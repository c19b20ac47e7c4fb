' The host example: plays Revit's part for the add-in and no more.
' RevitHost <model file> <command text> [--select all|id,id,...] [--set id "Parameter=value"]...
' It reads every .addin manifest beside it, starts each application, opens the model, applies each
' --set in a "Modify" transaction of its own, sets the selection, runs the command whose Text
' matches, pumps the window messages until the last form closes, shuts the applications down,
' prints every element with its parameters and saves the model back to its file.
Imports System.Reflection

Module RevitHost

    <STAThread>
    Function Main(args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: RevitHost <model file> <command text> [--select all|id,id,...] [--set id ""Parameter=value""]...")
            Return 2
        End If
        Dim app As New ApplicationServices.Application
        Dim controlled As New UIControlledApplication(app)
        Dim applications As New List(Of IExternalApplication)
        Dim commands As New Dictionary(Of String, Type)
        For Each manifest In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.addin")
            For Each addin In XDocument.Load(manifest).Root.Elements("AddIn")
                Dim asm = Assembly.LoadFrom(Path.Combine(Path.GetDirectoryName(manifest), addin.Element("Assembly").Value))
                Dim addinType = asm.GetType(addin.Element("FullClassName").Value, True)
                If addin.@Type = "Application" Then
                    applications.Add(Activator.CreateInstance(addinType))
                Else
                    commands(addin.Element("Text").Value) = addinType
                End If
            Next
        Next
        For Each a In applications
            a.OnStartup(controlled)
        Next

        Dim uiapp As New UIApplication(app)
        Dim uidoc = uiapp.OpenAndActivateDocument(Path.GetFullPath(args(0)))
        Dim doc = uidoc.Document
        For i = 2 To args.Length - 2
            If args(i) = "--set" Then
                Dim pair = args(i + 2).Split("="c), value = args(i + 2).Substring(pair(0).Length + 1)
                Dim edit As New Transaction(doc, "Modify")
                edit.Start()
                Dim p = doc.GetElement(New ElementId(CInt(args(i + 1)))).LookupParameter(pair(0))
                If Not p.SetValueString(value) Then p.Set(value)
                edit.Commit()
            End If
        Next
        For i = 2 To args.Length - 2
            If args(i) = "--select" Then
                Dim ids = New FilteredElementCollector(doc).
                    Where(Function(e) Not (TypeOf e Is Level OrElse TypeOf e Is Material OrElse TypeOf e Is Family)).
                    Select(Function(e) e.Id).ToList
                If args(i + 1) <> "all" Then ids = args(i + 1).Split(","c).Select(Function(s) New ElementId(CInt(s))).ToList
                uidoc.Selection.SetElementIds(ids)
            End If
        Next

        If Not commands.ContainsKey(args(1)) Then
            Console.Error.WriteLine("No command with the text " & args(1) & "; the manifests list: " & String.Join(", ", commands.Keys))
        Else
            Dim message As String = ""
            Dim command As IExternalCommand = Activator.CreateInstance(commands(args(1)))
            If command.Execute(New ExternalCommandData(uiapp), message, New ElementSet) <> Result.Succeeded Then
                Console.Error.WriteLine("The command failed: " & message)
            End If
            Do While System.Windows.Forms.Application.OpenForms.Count > 0
                System.Windows.Forms.Application.DoEvents()
                Threading.Thread.Sleep(10)
            Loop
        End If

        For Each a In applications
            a.OnShutdown(controlled)
        Next
        For Each el In New FilteredElementCollector(doc)
            Console.WriteLine(el.Id.ToString & " " & el.Name & ": " & String.Join("; ", el.Parameters.Select(Function(p) p.Definition.Name & "=" & p.AsValueString)))
        Next
        doc.Save()
        Return 0
    End Function

End Module
