' Part of the Inventor stand-in (see Application.vb): documents, their properties and units.
Imports System.Globalization

Namespace Inventor

    Public Enum DocumentTypeEnum
        kPartDocumentObject
    End Enum

    Public Enum ValueTypeEnum
        kStringType
    End Enum

    Public Class DocumentSubType
        Public Property DocumentSubTypeID As String
    End Class

    Public Class _Document
        Public Property DocumentType As DocumentTypeEnum
        Public ReadOnly Property DocumentSubType As New DocumentSubType
        Public Property DisplayName As String
        Public ReadOnly Property PropertySets As New ItemsCollection(Of PropertySet)(Function(s) s.Name)
        Public ReadOnly Property AttributeSets As New AttributeSets
        Public ReadOnly Property UnitsOfMeasure As New UnitsOfMeasure
    End Class

    Public Class Document
        Inherits _Document

        Public ReadOnly Property InventorDocument As Document
            Get
                Return Me
            End Get
        End Property
    End Class

    Public Class PartDocument
        Inherits Document

        Public Const SheetMetalSubType As String = "{9C464203-9BAE-11D3-8BAD-0060B0CE6BB4}"

        ''' <summary>A part with Inventor's four property sets, in Inventor's order.</summary>
        Public Sub New(displayName As String, subTypeId As String)
            Me.DisplayName = displayName
            DocumentType = DocumentTypeEnum.kPartDocumentObject
            DocumentSubType.DocumentSubTypeID = subTypeId
            For Each name As String In {"Inventor Summary Information", "Inventor Document Summary Information",
                                        "Design Tracking Properties", "Inventor User Defined Properties"}
                PropertySets.Add(New PropertySet(name))
            Next
        End Sub

        Public Property SketchActive As Boolean
        Public ReadOnly Property Materials As New ItemsCollection(Of Material)(Function(m) m.Name)
        Public ReadOnly Property ComponentDefinition As New SheetMetalComponentDefinition
    End Class

    Public Class PropertySet
        Inherits ItemsCollection(Of [Property])

        Public Sub New(name As String)
            MyBase.New(Function(p) p.Name)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String

        ''' <summary>
        ''' The stub adds a property even when one of that name already exists in the set. Inventor
        ''' raises an error for a duplicate name.
        ''' </summary>
        Public Overloads Function Add(PropValue As Object, Name As String) As [Property]
            Return Add(New [Property] With {.Name = Name, .Value = PropValue})
        End Function
    End Class

    Public Class [Property]
        Public Property Name As String
        Public Property Value As Object
    End Class

    Public Class AttributeSets
        Inherits ItemsCollection(Of AttributeSet)

        Public Sub New()
            MyBase.New(Function(s) s.Name)
        End Sub

        Public Function NameIsUsed(AttributeSetName As String) As Boolean
            Return Items.Any(Function(s) s.Name = AttributeSetName)
        End Function

        ''' <summary>
        ''' The stub ignores CopyWithOwner and calls the plain Add, so a name already in use gets a
        ''' second set beside the first. Inventor refuses a duplicate name, which is why callers
        ''' check NameIsUsed first.
        ''' </summary>
        Public Overloads Function Add(AttributeSetName As String, Optional CopyWithOwner As Boolean = False) As AttributeSet
            Return Add(New AttributeSet(AttributeSetName))
        End Function
    End Class

    Public Class AttributeSet
        Inherits ItemsCollection(Of Attribute)

        Public Sub New(name As String)
            MyBase.New(Function(a) a.Name)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String

        ''' <summary>
        ''' The stub ignores ValueType and stores Value as it is given, with no check on its type or
        ''' on a duplicate name.
        ''' </summary>
        Public Overloads Function Add(AttributeName As String, ValueType As ValueTypeEnum, Value As Object) As Attribute
            Return Add(New Attribute With {.Name = AttributeName, .Value = Value})
        End Function
    End Class

    Public Class Attribute
        Public Property Name As String
        Public Property Value As Object
    End Class

    Public Class Material
        Public Property Name As String
    End Class

    Public Class SheetMetalStyle
        Public Property Name As String

        ''' <summary>Makes the rule the part's active one; the stand-in keeps no active rule.</summary>
        Public Sub Activate()
        End Sub
    End Class

    Public Class SheetMetalComponentDefinition
        Public Property Material As Material
        Public ReadOnly Property SheetMetalStyles As New ItemsCollection(Of SheetMetalStyle)(Function(s) s.Name)
        ''' <summary>Nothing until the part is unfolded.</summary>
        Public Property FlatPattern As FlatPattern

        Public ReadOnly Property HasFlatPattern As Boolean
            Get
                Return FlatPattern IsNot Nothing
            End Get
        End Property
    End Class

    ''' <summary>Sizes in cm, Inventor's database length unit.</summary>
    Public Class FlatPattern
        Public Property Width As Double
        Public Property Length As Double
    End Class

    Public Enum UnitsTypeEnum
        kMillimeterLengthUnits
        kCentimeterLengthUnits
        kMeterLengthUnits
        kMicronLengthUnits
        kInchLengthUnits
        kFootLengthUnits
        kYardLengthUnits
    End Enum

    ''' <summary>
    ''' Converts lengths between the document's units and cm, the database unit. Numbers are read
    ''' and written in the current culture.
    ''' </summary>
    Public Class UnitsOfMeasure
        Private Shared ReadOnly Names As New Dictionary(Of UnitsTypeEnum, String) From {
            {UnitsTypeEnum.kMillimeterLengthUnits, "mm"}, {UnitsTypeEnum.kCentimeterLengthUnits, "cm"},
            {UnitsTypeEnum.kMeterLengthUnits, "m"}, {UnitsTypeEnum.kMicronLengthUnits, "micron"},
            {UnitsTypeEnum.kInchLengthUnits, "in"}, {UnitsTypeEnum.kFootLengthUnits, "ft"},
            {UnitsTypeEnum.kYardLengthUnits, "yd"}}
        Private Shared ReadOnly Centimeters As New Dictionary(Of UnitsTypeEnum, Double) From {
            {UnitsTypeEnum.kMillimeterLengthUnits, 0.1}, {UnitsTypeEnum.kCentimeterLengthUnits, 1},
            {UnitsTypeEnum.kMeterLengthUnits, 100}, {UnitsTypeEnum.kMicronLengthUnits, 0.0001},
            {UnitsTypeEnum.kInchLengthUnits, 2.54}, {UnitsTypeEnum.kFootLengthUnits, 30.48},
            {UnitsTypeEnum.kYardLengthUnits, 91.44}}

        ''' <summary>
        ''' The stub starts every document in millimetres, whereas Inventor takes a document's
        ''' length units from its own settings.
        ''' </summary>
        Public Property LengthUnits As UnitsTypeEnum = UnitsTypeEnum.kMillimeterLengthUnits
        Public Property LengthDisplayPrecision As Integer = 2

        Public Function GetStringFromType(UnitsType As UnitsTypeEnum) As String
            Return Names(UnitsType)
        End Function

        ''' <summary>Throws for a name that is no length unit.</summary>
        Public Function GetTypeFromString(UnitsString As String) As UnitsTypeEnum
            Return Names.First(Function(n) n.Value = UnitsString).Key
        End Function

        ''' <summary>A value in cm as text in the given units, e.g. 120 and mm give "1200 mm".</summary>
        Public Function GetStringFromValue(Value As Double, UnitsSpecifier As Object) As String
            Dim units As UnitsTypeEnum = Unit(UnitsSpecifier)
            Return $"{Math.Round(Value / Centimeters(units), LengthDisplayPrecision).ToString(CultureInfo.CurrentCulture)} {Names(units)}"
        End Function

        ''' <summary>
        ''' A number, or a number and a unit such as "1200 mm", in cm. A number alone is in
        ''' UnitsSpecifier's units. Throws for any other expression.
        ''' </summary>
        Public Function GetValueFromExpression(Expression As String, UnitsSpecifier As Object) As Double
            Dim parts As String() = Expression.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim units As UnitsTypeEnum = Unit(If(parts.Length = 2, parts(1), UnitsSpecifier))
            If parts.Length > 2 Then Throw New ArgumentException($"Can't read {Expression}.")
            Return Double.Parse(parts(0), CultureInfo.CurrentCulture) * Centimeters(units)
        End Function

        Private Function Unit(specifier As Object) As UnitsTypeEnum
            If TypeOf specifier Is String Then Return GetTypeFromString(CStr(specifier))
            Return CType(specifier, UnitsTypeEnum)
        End Function
    End Class

End Namespace
