' Stand-in for the Revit API (Autodesk.Revit.ApplicationServices, .UI, .UI.Selection and .Attributes):
' the application, its user interface and the interfaces an add-in implements.
Imports Autodesk.Revit.DB

Namespace Autodesk.Revit.ApplicationServices

    Public Class ControlledApplication
        Public Event DocumentChanged As EventHandler(Of DB.Events.DocumentChangedEventArgs)

        Friend Sub RaiseDocumentChanged(e As DB.Events.DocumentChangedEventArgs)
            RaiseEvent DocumentChanged(Me, e)
        End Sub
    End Class

    Public Class Application
        Inherits ControlledApplication

        Public ReadOnly Property Username As String
            Get
                ' Returns the Windows login name, unlike Revit, where Username is the name set in
                ' Revit's own options and can differ from the login.
                Return Environment.UserName
            End Get
        End Property

        Public Function OpenDocumentFile(modelPath As String) As Document
            Return New Document(Me, modelPath)
        End Function
    End Class

End Namespace

Namespace Autodesk.Revit.UI

    Public Enum Result
        Succeeded = 0
    End Enum

    Public Interface IExternalCommand
        Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result
    End Interface

    Public Interface IExternalApplication
        Function OnStartup(application As UIControlledApplication) As Result
        Function OnShutdown(application As UIControlledApplication) As Result
    End Interface

    Public Class UIControlledApplication
        Public ReadOnly Property ControlledApplication As ApplicationServices.ControlledApplication

        Public Sub New(application As ApplicationServices.Application)
            ControlledApplication = application
        End Sub
    End Class

    Public Class ExternalCommandData
        Public ReadOnly Property Application As UIApplication

        Public Sub New(application As UIApplication)
            Me.Application = application
        End Sub
    End Class

    Public Class UIApplication
        Public ReadOnly Property Application As ApplicationServices.Application
        Public ReadOnly Property ActiveUIDocument As UIDocument

        Public Sub New(application As ApplicationServices.Application)
            Me.Application = application
        End Sub

        Public Function OpenAndActivateDocument(modelPath As String) As UIDocument
            _ActiveUIDocument = New UIDocument(Me, Application.OpenDocumentFile(modelPath))
            Return _ActiveUIDocument
        End Function
    End Class

    Public Class UIDocument
        Public ReadOnly Property Application As UIApplication
        Public ReadOnly Property Document As Document
        Public ReadOnly Property Selection As New Selection.Selection

        Friend Sub New(application As UIApplication, document As Document)
            Me.Application = application
            Me.Document = document
        End Sub

        ''' <summary>
        ''' Prints the element that the view would zoom to; an id the document lacks throws.
        ''' </summary>
        Public Sub ShowElements(elementId As ElementId)
            If Document.GetElement(elementId) Is Nothing Then Throw New ArgumentException("No such element in the document.")
            Console.WriteLine("showing " & elementId.ToString)
        End Sub
    End Class

End Namespace

Namespace Autodesk.Revit.UI.Selection

    Public Class Selection
        Private ids As New List(Of ElementId)

        Public Function GetElementIds() As ICollection(Of ElementId)
            Return ids.ToList
        End Function

        ''' <summary>
        ''' Replaces the selection and prints it.
        ''' </summary>
        Public Sub SetElementIds(elementIds As ICollection(Of ElementId))
            Dim text = "selected " & String.Join(", ", elementIds.Select(Function(i) i.IntegerValue))
            ids = elementIds.ToList
            Console.WriteLine(text)
        End Sub
    End Class

End Namespace

Namespace Autodesk.Revit.Attributes

    Public Enum TransactionMode
        Manual
    End Enum

    Public Enum RegenerationOption
        Manual
    End Enum

    <AttributeUsage(AttributeTargets.Class)>
    Public Class TransactionAttribute
        Inherits Attribute

        ''' <summary>
        ''' The mode argument is discarded, unlike Revit, which reads this attribute from each
        ''' external command class to decide how its transactions are handled.
        ''' </summary>
        Public Sub New(mode As TransactionMode)
        End Sub
    End Class

    <AttributeUsage(AttributeTargets.Class)>
    Public Class RegenerationAttribute
        Inherits Attribute

        Public Sub New([option] As RegenerationOption)
        End Sub
    End Class

End Namespace
