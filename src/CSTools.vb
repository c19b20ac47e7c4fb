''' <summary>
''' The names of the shared parameters that hold each element's managed coordination ID and its
''' coordination status.
''' </summary>
Public Module CSTools
    Public strIDs As String
    Public strStatus As String

    Public Function ReturnIDstring() As String
        Return "Managed Coordination ID"
    End Function

    Public Function ReturnStatusstring() As String
        Return "Coordination Status"
    End Function

End Module
