' Stand-in for the Revit API (Autodesk.Revit.DB): an in-memory document read from a tab-separated
' model file, one element a line: kind, id, name, then key=value fields. The keys level, type,
' usage, width, orientation, point, curve, box and materials are kept for the element itself;
' every other key is a parameter, Double when its value is a number, else String.
Namespace Autodesk.Revit.DB

    Public Enum BuiltInCategory
        OST_Levels
        OST_Materials
        OST_Walls
        OST_Floors
        OST_StructuralFraming
        OST_StructuralColumns
        OST_StructuralFoundation
        OST_GenericModel
        OST_Families
    End Enum

    Public Enum StorageType
        [Integer]
        [Double]
        [String]
        ElementId
    End Enum

    Public Enum DisplayUnitType
        DUT_DECIMAL_FEET
        DUT_MILLIMETERS
    End Enum

    Public Class ElementId
        Public ReadOnly Property IntegerValue As Integer

        Public Sub New(id As Integer)
            IntegerValue = id
        End Sub

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other = TryCast(obj, ElementId)
            Return other IsNot Nothing AndAlso other.IntegerValue = IntegerValue
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return IntegerValue
        End Function

        Public Overrides Function ToString() As String
            Return IntegerValue.ToString
        End Function
    End Class

    Public Class Category
        Public ReadOnly Property Name As String
        Friend ReadOnly Builtin As BuiltInCategory

        Friend Sub New(name As String, builtin As BuiltInCategory)
            Me.Name = name
            Me.Builtin = builtin
        End Sub
    End Class

    Public Class Definition
        Public ReadOnly Property Name As String

        Friend Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    Public Class Parameter
        Public ReadOnly Property Definition As Definition
        Public ReadOnly Property StorageType As StorageType
        Private ReadOnly owner As Element
        Private value As Object

        Friend Sub New(owner As Element, name As String, text As String)
            Me.owner = owner
            Definition = New Definition(name)
            Dim number As Double
            If Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then
                StorageType = StorageType.Double
                value = number
            Else
                StorageType = StorageType.String
                If text <> "" Then value = text
            End If
        End Sub

        Public Function AsString() As String
            If StorageType = StorageType.String Then Return CStr(value)
            Return Nothing
        End Function

        ''' <summary>
        ''' The value as text; numbers are written with the invariant culture.
        ''' </summary>
        Public Function AsValueString() As String
            ' Numbers come back as the raw stored value written with the invariant culture, unlike
            ' Revit, which formats a value string in the document's display units.
            If value Is Nothing Then Return Nothing
            Return Convert.ToString(value, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Parses the text for a number parameter; a String parameter takes no value string.
        ''' </summary>
        Public Function SetValueString(text As String) As Boolean
            ' The text is read as a plain invariant number in the stored units, unlike Revit,
            ' which reads a value string in the document's display units.
            Dim number As Double
            If StorageType = StorageType.String OrElse
                Not Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then Return False
            If StorageType = StorageType.Integer Then Return [Set](CInt(number))
            Return [Set](number)
        End Function

        Public Function [Set](value As Double) As Boolean
            Return Store(value)
        End Function

        Public Function [Set](value As Integer) As Boolean
            Return Store(value)
        End Function

        Public Function [Set](value As String) As Boolean
            Return Store(value)
        End Function

        Public Function [Set](value As ElementId) As Boolean
            Return Store(value)
        End Function

        Private Function Store(newValue As Object) As Boolean
            owner.Document.Modifying()
            value = newValue
            owner.Document.Changed.Add(owner.Id)
            Return True
        End Function
    End Class

    Public Class ParameterSet
        Inherits List(Of Parameter)
    End Class

    Public Class XYZ
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Friend Shared Function Parse(text As String) As XYZ
            Dim v = text.Split(","c).Select(Function(s) Double.Parse(s, CultureInfo.InvariantCulture)).ToArray
            Return New XYZ(v(0), v(1), v(2))
        End Function
    End Class

    Public Class Location
    End Class

    Public Class LocationPoint
        Inherits Location
        Public Property Point As XYZ
    End Class

    Public Class Curve
        Private ReadOnly ends As XYZ()

        Friend Sub New(ends As XYZ())
            Me.ends = ends
        End Sub

        Public Function GetEndPoint(index As Integer) As XYZ
            Return ends(index)
        End Function
    End Class

    Public Class LocationCurve
        Inherits Location
        Public Property Curve As Curve
    End Class

    Public Class Options
    End Class

    Public Class GeometryObject
    End Class

    Public Class Face
        Public Property Area As Double
    End Class

    Public Class Edge
        Public Property ApproximateLength As Double
    End Class

    ''' <summary>
    ''' A box between two corners: six faces and twelve edges.
    ''' </summary>
    Public Class Solid
        Inherits GeometryObject
        Public ReadOnly Property Faces As New List(Of Face)
        Public ReadOnly Property Edges As New List(Of Edge)

        Friend Sub New(a As XYZ, b As XYZ)
            Dim dx = Math.Abs(b.X - a.X), dy = Math.Abs(b.Y - a.Y), dz = Math.Abs(b.Z - a.Z)
            For Each area In {dx * dy, dy * dz, dx * dz}
                Faces.Add(New Face With {.Area = area})
                Faces.Add(New Face With {.Area = area})
            Next
            For Each length In {dx, dy, dz}
                For i = 1 To 4
                    Edges.Add(New Edge With {.ApproximateLength = length})
                Next
            Next
        End Sub
    End Class

    Public Class Element
        Public Property Id As ElementId
        Public Property Name As String
        Public Property Category As Category
        Public Property Document As Document
        Public Property LevelId As ElementId
        Public Property Location As Location
        Public ReadOnly Property Parameters As New ParameterSet
        Friend Kind As String
        Friend Fields As New Dictionary(Of String, String)

        Public Function LookupParameter(name As String) As Parameter
            Return Parameters.FirstOrDefault(Function(p) p.Definition.Name = name)
        End Function

        Public ReadOnly Property Geometry(options As Options) As IEnumerable(Of GeometryObject)
            Get
                If Not Fields.ContainsKey("box") Then Return New GeometryObject() {}
                Dim corners = Fields("box").Split(";"c)
                Return {New Solid(XYZ.Parse(corners(0)), XYZ.Parse(corners(1)))}
            End Get
        End Property

        ''' <summary>
        ''' The returnPaintMaterials flag is ignored and the same list comes back either way, unlike
        ''' Revit, where true gives only the painted materials and false the others.
        ''' </summary>
        Public Function GetMaterialIds(returnPaintMaterials As Boolean) As ICollection(Of ElementId)
            If Not Fields.ContainsKey("materials") Then Return New List(Of ElementId)
            Return Fields("materials").Split(","c).Select(Function(s) New ElementId(CInt(s))).ToList
        End Function
    End Class

    Public Class Level
        Inherits Element
    End Class

    Public Class Material
        Inherits Element
    End Class

    Public Class Family
        Inherits Element
    End Class

    Public Class Wall
        Inherits Element

        Public ReadOnly Property Width As Double
            Get
                Return Double.Parse(Fields("width"), CultureInfo.InvariantCulture)
            End Get
        End Property

        Public ReadOnly Property Orientation As XYZ
            Get
                Return XYZ.Parse(Fields("orientation"))
            End Get
        End Property

        Public ReadOnly Property StructuralUsage As [Structure].StructuralWallUsage
            Get
                Return [Enum].Parse(GetType([Structure].StructuralWallUsage), Fields("usage"))
            End Get
        End Property
    End Class

    Public Class Floor
        Inherits Element
    End Class

    Public Class WallFoundation
        Inherits Element
    End Class

    Public Class FamilyInstance
        Inherits Element

        Public ReadOnly Property StructuralType As [Structure].StructuralType
            Get
                Return [Enum].Parse(GetType([Structure].StructuralType), Fields("type"))
            End Get
        End Property
    End Class

    Public Class FilteredElementCollector
        Implements IEnumerable(Of Element)
        Private elements As IEnumerable(Of Element)

        Public Sub New(document As Document)
            elements = document.Elements
        End Sub

        Public Function OfCategory(category As BuiltInCategory) As FilteredElementCollector
            elements = elements.Where(Function(e) e.Category.Builtin = category).ToList
            Return Me
        End Function

        ''' <summary>
        ''' An unfiltered collector enumerates every element here, unlike Revit, which throws when a
        ''' collector with no filter applied is iterated.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of Element) Implements IEnumerable(Of Element).GetEnumerator
            Return elements.GetEnumerator
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class Transaction
        Private ReadOnly document As Document
        Private ReadOnly name As String

        Public Sub New(document As Document, name As String)
            Me.document = document
            Me.name = name
        End Sub

        ''' <summary>
        ''' As in Revit, a document has one open transaction at a time.
        ''' </summary>
        Public Sub Start()
            If document.OpenTransaction IsNot Nothing Then Throw New InvalidOperationException("Another transaction is open in the document.")
            document.OpenTransaction = Me
        End Sub

        ''' <summary>
        ''' Ends the started transaction and reports the elements changed while it was open.
        ''' </summary>
        Public Sub Commit()
            If document.OpenTransaction IsNot Me Then Throw New InvalidOperationException("The transaction has not been started.")
            document.OpenTransaction = Nothing
            Dim ids = document.Changed.Distinct.ToList
            document.Changed.Clear()
            document.Application.RaiseDocumentChanged(New Events.DocumentChangedEventArgs(document, ids, name))
        End Sub
    End Class

    Public NotInheritable Class UnitUtils
        Public Shared Function Convert(value As Double, fromUnit As DisplayUnitType, toUnit As DisplayUnitType) As Double
            Dim metres = {0.3048, 0.001}
            Return value * metres(fromUnit) / metres(toUnit)
        End Function
    End Class

    Public Class ElementSet
    End Class

    Public Class Document
        Public ReadOnly Property PathName As String
        Public ReadOnly Property Application As ApplicationServices.Application
        Friend ReadOnly Elements As New List(Of Element)
        Friend ReadOnly Changed As New List(Of ElementId)
        Friend OpenTransaction As Transaction

        Friend Sub New(application As ApplicationServices.Application, path As String)
            Me.Application = application
            PathName = path
            For Each line In File.ReadAllLines(path).Where(Function(l) l.Trim <> "")
                Dim f = line.Split(ControlChars.Tab)
                Add(f(0), CInt(f(1)), f(2), f.Skip(3))
            Next
        End Sub

        Private Function Add(kind As String, id As Integer, name As String, fields As IEnumerable(Of String)) As Element
            Dim el As Element
            Select Case kind
                Case "Level" : el = New Level With {.Category = New Category("Levels", BuiltInCategory.OST_Levels)}
                Case "Material" : el = New Material With {.Category = New Category("Materials", BuiltInCategory.OST_Materials)}
                Case "Family" : el = New Family With {.Category = New Category("Families", BuiltInCategory.OST_Families)}
                Case "Wall" : el = New Wall With {.Category = New Category("Walls", BuiltInCategory.OST_Walls)}
                Case "Floor" : el = New Floor With {.Category = New Category("Floors", BuiltInCategory.OST_Floors)}
                Case "WallFoundation" : el = New WallFoundation With {.Category = New Category("Structural Foundations", BuiltInCategory.OST_StructuralFoundation)}
                Case "FamilyInstance" : el = New FamilyInstance
                Case Else : Throw New InvalidDataException("Unknown element kind " & kind & " in " & PathName)
            End Select
            el.Kind = kind
            el.Id = New ElementId(id)
            el.Name = name
            el.Document = Me
            For Each field In fields
                Dim key = field.Split("="c)(0), value = field.Substring(key.Length + 1)
                Select Case key
                    Case "level" : el.LevelId = New ElementId(CInt(value))
                    Case "point" : el.Location = New LocationPoint With {.Point = XYZ.Parse(value)}
                    Case "curve" : el.Location = New LocationCurve With {.Curve = New Curve(value.Split(";"c).Select(AddressOf XYZ.Parse).ToArray)}
                    Case "type", "usage", "width", "orientation", "box", "materials"
                    Case Else
                        el.Parameters.Add(New Parameter(el, key, value))
                        Continue For
                End Select
                el.Fields(key) = value
            Next
            If kind = "FamilyInstance" Then
                Select Case CType(el, FamilyInstance).StructuralType
                    Case [Structure].StructuralType.Column : el.Category = New Category("Structural Columns", BuiltInCategory.OST_StructuralColumns)
                    Case [Structure].StructuralType.Footing : el.Category = New Category("Structural Foundations", BuiltInCategory.OST_StructuralFoundation)
                    Case [Structure].StructuralType.NonStructural : el.Category = New Category("Generic Models", BuiltInCategory.OST_GenericModel)
                    Case Else : el.Category = New Category("Structural Framing", BuiltInCategory.OST_StructuralFraming)
                End Select
            End If
            Elements.Add(el)
            Return el
        End Function

        ''' <summary>
        ''' As in Revit, the model changes only inside a started transaction.
        ''' </summary>
        Friend Sub Modifying()
            ' This throws System.InvalidOperationException, unlike Revit, which throws its own
            ' Autodesk.Revit.Exceptions.ModificationOutsideTransactionException for a change
            ' outside a transaction.
            If OpenTransaction Is Nothing Then Throw New InvalidOperationException("Attempt to modify the model outside of transaction.")
        End Sub

        Public Function GetElement(id As ElementId) As Element
            Return Elements.FirstOrDefault(Function(e) e.Id.Equals(id))
        End Function

        ''' <summary>
        ''' Adds a Family element named after the file.
        ''' </summary>
        Public Function LoadFamily(filename As String) As Boolean
            If Not File.Exists(filename) Then Return False
            Modifying()
            ' Loading the same file twice adds a second Family with a new id here, unlike Revit,
            ' whose LoadFamily returns false when that family is already in the document.
            Dim el = Add("Family", Elements.Max(Function(e) e.Id.IntegerValue) + 1, Path.GetFileNameWithoutExtension(filename), {"path=" & filename})
            Changed.Add(el.Id)
            Return True
        End Function

        ''' <summary>
        ''' Writes the model back to its file in the format it was read in.
        ''' </summary>
        Public Sub Save()
            File.WriteAllLines(PathName, Elements.Select(Function(e) String.Join(ControlChars.Tab,
                {e.Kind, e.Id.ToString, e.Name}.Concat(e.Fields.Select(Function(f) f.Key & "=" & f.Value)) _
                .Concat(e.Parameters.Select(Function(p) p.Definition.Name & "=" & p.AsValueString)))))
        End Sub
    End Class

End Namespace

Namespace Autodesk.Revit.DB.Structure

    Public Enum StructuralType
        NonStructural
        Beam
        Brace
        Column
        Footing
        UnknownFraming
    End Enum

    Public Enum StructuralWallUsage
        NonBearing
        Bearing
    End Enum

End Namespace

Namespace Autodesk.Revit.DB.Events

    Public Class DocumentChangedEventArgs
        Inherits EventArgs
        Private ReadOnly document As Document
        Private ReadOnly modified As ICollection(Of ElementId)
        Private ReadOnly transactionName As String

        Friend Sub New(document As Document, modified As ICollection(Of ElementId), transactionName As String)
            Me.document = document
            Me.modified = modified
            Me.transactionName = transactionName
        End Sub

        Public Function GetDocument() As Document
            Return document
        End Function

        Public Function GetModifiedElementIds() As ICollection(Of ElementId)
            Return modified
        End Function

        Public Function GetTransactionNames() As IList(Of String)
            Return {transactionName}
        End Function
    End Class

End Namespace
