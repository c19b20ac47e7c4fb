''' <summary>
''' The elements modified since the add-in started: the same position in each list holds one
''' element's id, status and managed ID. Filled by ZALMETIXApp, read and cleared by frmChanges.
''' </summary>
Public Class RecordsOffice
    Public Shared strIDs As New List(Of String)
    Public Shared strStats As New List(Of String)
    Public Shared strManagedIDs As New List(Of String)

End Class
