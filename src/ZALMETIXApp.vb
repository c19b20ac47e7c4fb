Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.UI

''' <summary>
''' The add-in's application: while Revit runs it records in RecordsOffice every element that a user
''' modifies and that carries the status parameter, once, with its latest status and managed ID.
''' </summary>
Public Class ZALMETIXApp
    Implements IExternalApplication

    Public Function OnStartup(application As UIControlledApplication) As Result Implements IExternalApplication.OnStartup
        AddHandler application.ControlledApplication.DocumentChanged, AddressOf RecordChanges
        Return Result.Succeeded
    End Function

    Public Function OnShutdown(application As UIControlledApplication) As Result Implements IExternalApplication.OnShutdown
        RemoveHandler application.ControlledApplication.DocumentChanged, AddressOf RecordChanges
        Return Result.Succeeded
    End Function

    ''' <summary>
    ''' Changes made by the coordination tools' own transactions are not recorded.
    ''' </summary>
    Public Shared Sub RecordChanges(sender As Object, e As DocumentChangedEventArgs)
        If e.GetTransactionNames.Contains("Coordination Tool") OrElse e.GetTransactionNames.Contains("Coordination Update") Then Exit Sub

        Dim doc As Document = e.GetDocument
        For Each id As ElementId In e.GetModifiedElementIds
            Dim el As Element = doc.GetElement(id)
            Dim pStatus As Parameter = el.LookupParameter(ReturnStatusstring())
            If pStatus Is Nothing Then Continue For

            Dim pID As Parameter = el.LookupParameter(ReturnIDstring())
            Dim i As Integer = RecordsOffice.strIDs.IndexOf(id.IntegerValue.ToString)
            If i < 0 Then
                RecordsOffice.strIDs.Add(id.IntegerValue.ToString)
                RecordsOffice.strStats.Add(pStatus.AsString)
                RecordsOffice.strManagedIDs.Add(If(pID Is Nothing, Nothing, pID.AsString))
            Else
                RecordsOffice.strStats(i) = pStatus.AsString
                RecordsOffice.strManagedIDs(i) = If(pID Is Nothing, Nothing, pID.AsString)
            End If
        Next
    End Sub

End Class
