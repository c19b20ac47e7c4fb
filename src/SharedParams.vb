''' <summary>
''' Holds one process-wide Boolean flag that stays False until some code sets it.
''' </summary>
Public Class SharedParams
    Public Shared RVTUpdate As Boolean

End Class
