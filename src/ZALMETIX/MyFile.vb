' Pairs a name and a path string with a WPF image. Each property reads and writes its public field
' directly, so the field and the property always hold the same value.
Imports System.Windows.Media

Namespace ZALMETIX
Public Class MyFile
    Public sname As String
    Public spath As String
    Public bimage As ImageSource

    ''' <summary>
    ''' The setter only stores the value: it does no checking and raises no change notice, and it
    ''' accepts null.
    ''' </summary>
    Public Property name As String
        Get
            Return sname
        End Get
        Set(value As String)
            sname = value
        End Set
    End Property

    Public Property path As String
        Get
            Return spath
        End Get
        Set(value As String)
            spath = value
        End Set
    End Property

    Public Property image As ImageSource
        Get
            Return bimage
        End Get
        Set(value As ImageSource)
            bimage = value
        End Set
    End Property
End Class
End Namespace
