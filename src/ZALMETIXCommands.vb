Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

''' <summary>
''' Opens the coordination window on the elements selected in the active document. The window
''' stays open beside Revit.
''' </summary>
<Transaction(TransactionMode.Manual), Regeneration(RegenerationOption.Manual)>
Public Class ZALMETIXSelectStuff
    Implements IExternalCommand

    ''' <summary>
    ''' The Revit application, for the window the command opens.
    ''' </summary>
    Public Class gvlf
        Public Shared globalapp As UIApplication
    End Class

    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute
        gvlf.globalapp = commandData.Application
        Dim frm As New frmCoordination
        frm.Show()
        Return Result.Succeeded
    End Function

End Class

''' <summary>
''' Opens the Status Update window on the elements recorded since the add-in started.
''' </summary>
<Transaction(TransactionMode.Manual), Regeneration(RegenerationOption.Manual)>
Public Class ZALMETIXStatUpdate
    Implements IExternalCommand

    Public Class gvlf
        Public Shared globalapp As UIApplication
    End Class

    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute
        gvlf.globalapp = commandData.Application
        Dim frm As New frmChanges
        frm.Show()
        Return Result.Succeeded
    End Function

End Class

''' <summary>
''' Shows the family browser, then loads the families chosen there into the active document.
''' </summary>
<Transaction(TransactionMode.Manual), Regeneration(RegenerationOption.Manual)>
Public Class ZALMETIXSearchFamily
    Implements IExternalCommand

    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim dlg As New ZALMETIX.SearchFamily(commandData.Application)
        dlg.ShowDialog()

        Dim doc As Document = commandData.Application.ActiveUIDocument.Document
        Dim trans As New Transaction(doc, "Load Family")
        trans.Start()
        For Each file As String In dlg.LoadFiles
            doc.LoadFamily(file)
        Next
        trans.Commit()
        Return Result.Succeeded
    End Function

End Class
