' Holds a folder path and an integer index. Each is exposed both as a public field and as a
' property wrapping that field.
Imports System.IO
Imports System.Xml.Serialization

Namespace ZALMETIX
Public Class MyFolder
    Public spath As String
    ''' <summary>
    ''' The Int32 field reads 0 until index is set.
    ''' </summary>
    Public iindex As Int32

    Public Property path As String
        Get
            Return spath
        End Get
        Set(value As String)
            spath = value
        End Set
    End Property

    Public Property index As Int32
        Get
            Return iindex
        End Get
        Set(value As Int32)
            iindex = value
        End Set
    End Property

End Class
End Namespace
