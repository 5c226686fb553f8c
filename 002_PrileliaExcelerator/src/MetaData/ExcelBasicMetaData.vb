' Describes how properties of data-transfer objects map to spreadsheet ranges, with
' ExcelBasicMetaData as the root container for field, array, key-range and
' mutually-exclusive-range definitions. Most collections are created on first read, so callers
' fill them in place and never see Nothing. Keys are the strings Utils.GetFullPropertyName makes
' from a lambda, and PropertyName splits such a string at its last dot into a type part and a
' name. ExcelArrayMetaDataList needs its parent set before Add, because Add copies default
' settings from the parent's MetaDataFields; the ExcelArrayMetaDataList property on the root sets
' the parent when it creates the list. ExcelBasicMetaDataField holds the per-property settings and
' can be cloned with CopyFrom.
Imports System.Xml.Serialization
Imports System.Reflection
Imports System.Linq.Expressions
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Diagnostics.CodeAnalysis

Namespace Prilelia.Excelerator.MetaData
Public Class ExcelBasicMetaData


    'Note that the range names are to be handled in two stages.
    'Firstly we get the info from the back end which we lookup in a map to get the front end name/type
    'i.e. TypeNameMap maps from the back end type name to the front end one

    Private _typeNameMap As Dictionary(Of String, String)
    ''' <summary>
    ''' Like the other read-only collection properties here, this creates its backing field on the
    ''' first read and returns that same instance afterwards, so entries added through the property
    ''' stay on this object.
    ''' </summary>
    Public ReadOnly Property TypeNameMap As Dictionary(Of String, String)
        Get
            If _typeNameMap Is Nothing Then
                _typeNameMap = New Dictionary(Of String, String)
            End If
            Return _typeNameMap
        End Get
    End Property

    Private _rangeNameMap As Dictionary(Of String, String)
    Public ReadOnly Property RangeNameMap As Dictionary(Of String, String)

        Get
            If _rangeNameMap Is Nothing Then
                _rangeNameMap = New Dictionary(Of String, String)
            End If
            Return _rangeNameMap
        End Get
    End Property

    Private _metaDataFields As ExcelBasicMetaDataList
    ''' <summary>
    ''' The Default* settings of this list are copied into each array's own field list when
    ''' ExcelArrayMetaDataList.Add runs, so set them before adding arrays; a later change does not
    ''' reach arrays already added.
    ''' </summary>
    Public ReadOnly Property MetaDataFields As ExcelBasicMetaDataList
        Get
            If _metaDataFields Is Nothing Then
                _metaDataFields = New ExcelBasicMetaDataList
            End If
            Return _metaDataFields
        End Get
    End Property

    Private _groupHeadingsList As ExcelDisplayGroupList
    Public ReadOnly Property GroupHeadingsList As ExcelDisplayGroupList
        Get
            If _groupHeadingsList Is Nothing Then
                _groupHeadingsList = New ExcelDisplayGroupList
            End If
            Return _groupHeadingsList
        End Get
    End Property

    Private _KeyRange As String

    ''' <summary>
    ''' Not lazily created: stays Nothing until assigned.
    ''' </summary>
    Public Property KeyRange As String
        Get
            Return _KeyRange
        End Get
        Set(ByVal Value As String)
            _KeyRange = Value
        End Set
    End Property

    Private _extraKeyRanges As KeyRangeList
    Public ReadOnly Property ExtraKeyRanges As KeyRangeList
        Get
            If _extraKeyRanges Is Nothing Then
                _extraKeyRanges = New KeyRangeList
            End If
            Return _extraKeyRanges
        End Get
    End Property

    Private _newExtraKeyRanges As Dictionary(Of String, List(Of String))
    ''' <summary>
    ''' Only the dictionary is created here; each key's list must be created and added by the
    ''' caller.
    ''' </summary>
    Public ReadOnly Property NewExtraKeyRanges As Dictionary(Of String, List(Of String))
        Get
            If _newExtraKeyRanges Is Nothing Then
                _newExtraKeyRanges = New Dictionary(Of String, List(Of String))
            End If
            Return _newExtraKeyRanges
        End Get
    End Property

    ''' <summary>
    ''' Starts as True, unlike an uninitialised Boolean.
    ''' </summary>
    Private _HasDownloadOnlyRanges As Boolean = True
    Public Property HasDownloadOnlyRanges As Boolean
        Get
            Return _HasDownloadOnlyRanges
        End Get

        Set(ByVal Value As Boolean)
            _HasDownloadOnlyRanges = Value
        End Set
    End Property

    Private _PreviousRangeNamePrefix As String
    Public Property PreviousRangeNamePrefix As String
        Get
            Return _PreviousRangeNamePrefix
        End Get
        Set(ByVal Value As String)
            _PreviousRangeNamePrefix = Value
        End Set
    End Property

    ''' <summary>
    ''' Friend so code elsewhere in the assembly can reach the field; assigning it directly skips
    ''' the SetParent call that the getter below makes.
    ''' </summary>
    Friend _excelArrayMetaDataList As ExcelArrayMetaDataList
    Private _mutuallyExclusiveRanges As MutuallyExclusiveRangeList
    Public ReadOnly Property MutuallyExclusiveRanges As MutuallyExclusiveRangeList
        Get
            If _mutuallyExclusiveRanges Is Nothing Then
                _mutuallyExclusiveRanges = New MutuallyExclusiveRangeList
            End If
            Return _mutuallyExclusiveRanges
        End Get
    End Property
    ''' <summary>
    ''' SetParent on creation lets ExcelArrayMetaDataList.Add read the parent's default field
    ''' settings.
    ''' </summary>
    Public ReadOnly Property ExcelArrayMetaDataList As ExcelArrayMetaDataList
        Get
            If _excelArrayMetaDataList Is Nothing Then
                _excelArrayMetaDataList = New ExcelArrayMetaDataList
                _excelArrayMetaDataList.SetParent(Me)
            End If
            Return _excelArrayMetaDataList
        End Get
    End Property


End Class

''' <summary>
''' One array-valued property, identified by Key; it carries its own field list and row dictionary,
''' both created on first read.
''' </summary>
Public Class ExcelArrayMetaData


    Private _Key As String
    Property Key As String
        Get
            Return _Key
        End Get
        Set(ByVal Value As String)
            _Key = Value
        End Set
    End Property

    Private _ArrayLength As Integer
    Property ArrayLength As Integer
        Get
            Return _ArrayLength
        End Get
        Set(ByVal Value As Integer)
            _ArrayLength = Value
        End Set
    End Property

    Private _SubGroup As String
    Property SubGroup As String
        Get
            Return _SubGroup
        End Get
        Set(ByVal Value As String)
            _SubGroup = Value
        End Set
    End Property

    Private _ExtraKeyRanges As List(Of String)
    Property ExtraKeyRanges As List(Of String)
        Get
            Return _ExtraKeyRanges
        End Get
        Set(ByVal Value As List(Of String))
            _ExtraKeyRanges = Value
        End Set
    End Property
    ''' <summary>
    ''' ExtraKeyRanges starts as an empty list, though the setter can still replace it, including
    ''' with Nothing.
    ''' </summary>
    Public Sub New()
        ExtraKeyRanges = New List(Of String)
    End Sub
    Friend _excelBasicMetaDataList As ExcelBasicMetaDataList
    ''' <summary>
    ''' ExcelArrayMetaDataList.Add writes the parent's defaults into this list right after the item
    ''' is inserted.
    ''' </summary>
    Public ReadOnly Property ExcelBasicMetaDataList As ExcelBasicMetaDataList
        Get
            If _excelBasicMetaDataList Is Nothing Then
                _excelBasicMetaDataList = New ExcelBasicMetaDataList
            End If
            Return _excelBasicMetaDataList
        End Get
    End Property


    Friend _excelRowMetaDataList As Dictionary(Of Integer, ExcelBasicMetaDataField)
    ''' <summary>
    ''' Dictionary rules apply: adding a second field under an integer already present throws
    ''' ArgumentException.
    ''' </summary>
    Public ReadOnly Property ExcelRowMetaDataList As Dictionary(Of Integer, ExcelBasicMetaDataField)
        Get
            If _excelRowMetaDataList Is Nothing Then
                _excelRowMetaDataList = New Dictionary(Of Integer, ExcelBasicMetaDataField)
            End If
            Return _excelRowMetaDataList
        End Get
    End Property
End Class

''' <summary>
''' Keyed by ExcelArrayMetaData.Key, so a second item with the same key makes Add throw
''' ArgumentException.
''' </summary>
Public Class ExcelArrayMetaDataList
    Inherits KeyedCollection(Of String, ExcelArrayMetaData)

    Private _ParentMetaData As ExcelBasicMetaData
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' The key is read once at insertion; changing an item's Key afterwards does not re-index it.
    ''' </summary>
    Protected Overrides Function GetKeyForItem(ByVal item As ExcelArrayMetaData) As String
        Return item.Key
    End Function

    ''' <summary>
    ''' Checks Contains first so a missing key raises KeyNotFoundException with the key in the
    ''' message.
    ''' </summary>
    <XmlIgnore()>
    Public Overloads ReadOnly Property Item(ByVal key As String) As ExcelArrayMetaData
        Get

            If Not Contains(key) Then
                Throw New KeyNotFoundException(String.Format("Arraypropertykey id {0} not found on list", key))
            End If
            Return MyBase.Item(key)

        End Get
    End Property

    ''' <summary>
    ''' Derives the key exactly as Add(Of TDTO) does, so the same lambda used to register an array
    ''' finds it again, e.g. Add(Of T)(Function(x) x.Lines) then GetItem(Of T)(Function(x) x.Lines).
    ''' </summary>
    Public Function GetItem(Of TDTO)(ByVal expression As Expression(Of Func(Of TDTO, Object))) As ExcelArrayMetaData


        Dim Key As String = Utils.GetFullPropertyName(expression)

        If Not Contains(Key) Then
            Throw New KeyNotFoundException(String.Format("Arraypropertykey id {0} not found on list", Key))
        End If
        Return MyBase.Item(Key)

    End Function

    ''' <summary>
    ''' Inserts a new item keyed from the lambda, then copies four defaults from the parent's
    ''' MetaDataFields; ParentMetaData must already be set, and a duplicate key throws from
    ''' MyBase.Add before any default is copied.
    ''' </summary>
    Public Overloads Function Add(Of TDTO)(ByVal expression As Expression(Of Func(Of TDTO, Object))) As ExcelArrayMetaData
        Dim Key As String = Utils.GetFullPropertyName(expression)
        MyBase.Add(New ExcelArrayMetaData With {.Key = Key})

        ' Fetches back the instance just inserted; assigning to the function name makes it the
        ' return value.
        Add = MyBase.Item(Key)
        Add.ExcelBasicMetaDataList.DefaultBlankRangeExists = ParentMetaData.MetaDataFields.DefaultBlankRangeExists
        Add.ExcelBasicMetaDataList.DefaultAddDownloadOnly = ParentMetaData.MetaDataFields.DefaultAddDownloadOnly
        Add.ExcelBasicMetaDataList.DefaultCanBeHeader = ParentMetaData.MetaDataFields.DefaultCanBeHeader
        Add.ExcelBasicMetaDataList.DefaultSpecialProperties = ParentMetaData.MetaDataFields.DefaultSpecialProperties
    End Function
    ''' <summary>
    ''' Protected, so outside code sets the parent only through SetParent.
    ''' </summary>
    Protected Property ParentMetaData() As ExcelBasicMetaData
        Get
            Return _ParentMetaData
        End Get
        Set(ByVal Value As ExcelBasicMetaData)
            _ParentMetaData = Value
        End Set
    End Property

    Public Sub SetParent(ByVal parObject As ExcelBasicMetaData)
        ParentMetaData = parObject
    End Sub
End Class

''' <summary>
''' Pairs one range key with one other; the pair is stored only from the first key to the second, so
''' a lookup by the second key does not find it, and reusing a first key throws ArgumentException.
''' </summary>
Public Class MutuallyExclusiveRangeList
    Inherits Dictionary(Of String, String)

    Public Overloads Sub Add(Of TDTO)(ByVal expression1 As Expression(Of Func(Of TDTO, Object)), ByVal expression2 As Expression(Of Func(Of TDTO, Object)))
        Dim key1 As String = Utils.GetFullPropertyName(expression1)
        Dim key2 As String = Utils.GetFullPropertyName(expression2)

        MyBase.Add(key1, key2)

    End Sub

    ''' <summary>
    ''' Same as the single-type overload but lets the two properties come from different DTO types.
    ''' </summary>
    Public Overloads Sub Add(Of TDTO1, TDTO2)(ByVal expression1 As Expression(Of Func(Of TDTO1, Object)), ByVal expression2 As Expression(Of Func(Of TDTO2, Object)))
        Dim key1 As String = Utils.GetFullPropertyName(expression1)
        Dim key2 As String = Utils.GetFullPropertyName(expression2)

        MyBase.Add(key1, key2)

    End Sub

End Class
''' <summary>
''' A plain list, so order is kept and the same key may be added more than once.
''' </summary>
Public Class KeyRangeList
    Inherits List(Of String)
    Public Overloads Sub Add(Of TDTO)(ByVal expression As Expression(Of Func(Of TDTO, Object)))
        Dim key As String = Utils.GetFullPropertyName(expression)
        MyBase.Add(key)
    End Sub
End Class

Public Class PropertyName
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Splits at the last dot: "Orders.Customer.Name" gives DTOType "Orders.Customer" and Name
    ''' "Name". A string with no dot makes LastIndexOf return -1 and Substring(0, -1) throw
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Public Sub New(ByVal fullName As String)
        Dim loc As Integer = fullName.LastIndexOf(".")
        _DTOType = fullName.Substring(0, loc)
        _Name = fullName.Substring(loc + 1)
    End Sub
    Public Sub New(ByVal dtoType As String, ByVal name As String)
        _DTOType = dtoType
        _Name = name
    End Sub

    Private _DTOType As String
    Public Property DTOType() As String
        Get
            Return _DTOType
        End Get
        Set(ByVal Value As String)
            _DTOType = Value
        End Set
    End Property

    Private _Name As String
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the dotted form, so for a name split by the string constructor FullName returns the
    ''' original string.
    ''' </summary>
    Public Function FullName() As String
        Return DTOType & "." & Name

    End Function

End Class

''' <summary>
''' Per-property range settings; constructors differ in which defaults they fill, as noted on each.
''' </summary>
Public Class ExcelBasicMetaDataField

    ''' <summary>
    ''' Builds a field from a lambda, with the range heading derived from the property name by the
    ''' single-string constructor.
    ''' </summary>
    Public Shared Function Factory(Of T)(ByVal expression As Expression(Of Func(Of T, Object))) As ExcelBasicMetaDataField
        Return New ExcelBasicMetaDataField(Utils.GetFullPropertyName(expression))
    End Function

    ''' <summary>
    ''' Uses the property name as both the override range name and the previous-version range name,
    ''' then sets the browse column.
    ''' </summary>
    Public Sub New(ByVal propertyName As String, ByVal headerDetailInd As HeadDetailInd, ByVal rangeHeading As String, ByVal displayGroup As String, ByVal browseColumn As String)
        Me.New(propertyName, propertyName, headerDetailInd, rangeHeading, displayGroup, propertyName)
        _BrowseColumn = browseColumn
    End Sub

    ''' <summary>
    ''' Passes String.Empty as the browse column.
    ''' </summary>
    Public Sub New(ByVal propertyName As String, ByVal headerDetailInd As HeadDetailInd, ByVal rangeHeading As String, ByVal displayGroup As String)
        Me.New(propertyName, headerDetailInd, rangeHeading, displayGroup, String.Empty)
    End Sub

    ''' <summary>
    ''' The regex inserts a space after a lowercase letter followed by an uppercase letter or digit,
    ''' and after an uppercase letter followed by an uppercase-then-lowercase pair: "CustomerID"
    ''' becomes "Customer ID", "VATRate" becomes "VAT Rate". This constructor leaves
    ''' OverrideRangeName, PreviousVersionRangeName and DisplayGroup at their field defaults.
    ''' </summary>
    Public Sub New(ByVal propertyName As String)
        _PropertyName = New PropertyName(propertyName)
        _RangeHeading = System.Text.RegularExpressions.Regex.Replace(Me.PropertyName.Name, "([a-z](?=[A-Z0-9])|[A-Z](?=[A-Z][a-z]))", "$1 ")
        _DecimalPlaces = 2
        _ShowInDesigner = True
    End Sub

    ''' <summary>
    ''' Takes the heading as given instead of deriving it; BrowseColumn keeps its "" initializer.
    ''' </summary>
    Public Sub New(ByVal propertyName As String, ByVal overrideRangeName As String, ByVal headerDetailInd As HeadDetailInd, ByVal overrideRangeHeading As String, ByVal displayGroup As String, ByVal previousVersionRangeName As String)
        _PropertyName = New PropertyName(propertyName)
        _RangeHeading = overrideRangeHeading
        _OverrideRangeName = overrideRangeName
        _PreviousVersionRangeName = previousVersionRangeName
        _HeaderDetailIndicator = headerDetailInd
        _DisplayGroup = displayGroup
        _DecimalPlaces = 2
        _ShowInDesigner = True
    End Sub

    ''' <summary>
    ''' Adds special properties on top of the four-argument constructor, so BrowseColumn ends up
    ''' empty and both range names equal the property name.
    ''' </summary>
    Public Sub New(ByVal propertyName As String, ByVal headerDetailInd As HeadDetailInd, ByVal rangeHeading As String, ByVal displayGroup As String, ByVal specialProperties As ExcelSpecialProperties)
        Me.New(propertyName, headerDetailInd, rangeHeading, displayGroup)
        _SpecialProperties = specialProperties
    End Sub


    Private _PropertyName As PropertyName
    Public Property PropertyName() As PropertyName
        Get
            Return _PropertyName
        End Get
        Set(ByVal Value As PropertyName)
            _PropertyName = Value
        End Set
    End Property

    Private _BrowseMethod As Browse
    Public Property BrowseMethod() As Browse
        Get
            Return _BrowseMethod
        End Get
        Set(ByVal Value As Browse)
            _BrowseMethod = Value
        End Set
    End Property

    Public Delegate Sub Browse(ByVal excelRangeDetail As ExcelMetaDataField)

    ''' <summary>
    ''' Starts as True; ExcelArrayMetaDataList.Add overwrites the list-level default, not this
    ''' field.
    ''' </summary>
    Private _AddDownloadOnly As Boolean = True
    Public Property AddDownloadOnly() As Boolean
        Get
            Return _AddDownloadOnly
        End Get
        Set(ByVal value As Boolean)
            _AddDownloadOnly = value
        End Set
    End Property

    Private _mappedProperties As Dictionary(Of String, List(Of PropertyInfo))
    ''' <summary>
    ''' Nothing until AddMappedProperty or the setter assigns it.
    ''' </summary>
    Public Property MappedProperties As Dictionary(Of String, List(Of PropertyInfo))
        Get
            Return _mappedProperties
        End Get
        Set(ByVal value As Dictionary(Of String, List(Of PropertyInfo)))
            _mappedProperties = value
        End Set
    End Property

    Private _OverrideRangeName As String
    Public Property OverrideRangeName() As String
        Get
            Return _OverrideRangeName
        End Get
        Set(ByVal Value As String)
            _OverrideRangeName = Value
        End Set
    End Property

    Private _PreviousVersionRangeName As String
    Public Property PreviousVersionRangeName() As String
        Get
            Return _PreviousVersionRangeName
        End Get
        Set(ByVal Value As String)
            _PreviousVersionRangeName = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty string rather than Nothing.
    ''' </summary>
    Private _BrowseColumn As String = ""
    Public Property BrowseColumn() As String
        Get
            Return _BrowseColumn
        End Get
        Set(ByVal Value As String)
            _BrowseColumn = Value
        End Set
    End Property

    Private _HeaderDetailIndicator As HeadDetailInd
    Public Property HeaderDetailIndicator() As HeadDetailInd
        Get
            Return _HeaderDetailIndicator
        End Get
        Set(ByVal Value As HeadDetailInd)
            _HeaderDetailIndicator = Value
        End Set
    End Property

    Private _CanBeHeader As Boolean
    Public Property CanBeHeader() As Boolean
        Get
            Return _CanBeHeader
        End Get
        Set(ByVal Value As Boolean)
            _CanBeHeader = Value
        End Set
    End Property

    Private _DisplayGroup As String = ""
    Public Property DisplayGroup() As String
        Get
            Return _DisplayGroup
        End Get
        Set(ByVal Value As String)
            _DisplayGroup = Value
        End Set
    End Property

    Private _RangeHeading As String
    Public Property RangeHeading() As String
        Get
            Return _RangeHeading
        End Get
        Set(ByVal Value As String)
            _RangeHeading = Value
        End Set
    End Property

    Private _BlankRangeExists As Boolean
    Public Property BlankRangeExists() As Boolean
        Get
            Return _BlankRangeExists
        End Get
        Set(ByVal Value As Boolean)
            _BlankRangeExists = Value
        End Set
    End Property

    Private _ShowInDesigner As Boolean
    Public Property ShowInDesigner() As Boolean
        Get
            Return _ShowInDesigner
        End Get
        Set(ByVal Value As Boolean)
            _ShowInDesigner = Value
        End Set
    End Property


    Private _SpecialProperties As ExcelSpecialProperties
    Public Property SpecialProperties() As ExcelSpecialProperties
        Get
            Return _SpecialProperties
        End Get
        Set(ByVal Value As ExcelSpecialProperties)
            _SpecialProperties = Value
        End Set
    End Property

    Private _ValueConverter As System.Windows.Data.IValueConverter = Nothing
    Public Property ValueConverter() As System.Windows.Data.IValueConverter
        Get
            Return _ValueConverter
        End Get
        Set(ByVal Value As System.Windows.Data.IValueConverter)
            _ValueConverter = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets ShowInDesigner but leaves DecimalPlaces at 0, whereas the property-name constructors
    ''' set it to 2.
    ''' </summary>
    Public Sub New()
        ShowInDesigner = True
    End Sub

    Private _DecimalPlaces As Integer
    Public Property DecimalPlaces() As Integer
        Get
            Return _DecimalPlaces
        End Get
        Set(ByVal value As Integer)
            _DecimalPlaces = value
        End Set
    End Property

    Private _IsMandatory As Boolean
    Public Property IsMandatory() As Boolean
        Get
            Return _IsMandatory
        End Get
        Set(ByVal value As Boolean)
            _IsMandatory = value
        End Set
    End Property

    Private _Description As String
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property

    Private _Length As Integer
    Public Property Length() As Integer
        Get
            Return _Length
        End Get
        Set(ByVal value As Integer)
            _Length = value
        End Set
    End Property

    Private _BrowseObject As Browses.IBrowse
    Public Property BrowseObject() As Browses.IBrowse
        Get
            Return _BrowseObject
        End Get
        Set(ByVal value As Browses.IBrowse)
            _BrowseObject = value
        End Set
    End Property

    Private _BrowseObjectFunc As Func(Of Browses.IBrowse)
    Public Property BrowseObjectFunc() As Func(Of Browses.IBrowse)
        Get
            Return _BrowseObjectFunc
        End Get
        Set(ByVal value As Func(Of Browses.IBrowse))
            _BrowseObjectFunc = value
        End Set
    End Property

    Private _IsPercentageProperty As Boolean
    Public Property IsPercentageProperty() As Boolean
        Get
            Return _IsPercentageProperty
        End Get
        Set(ByVal Value As Boolean)
            _IsPercentageProperty = Value
        End Set
    End Property

    Private _AllowNewLineCharacters As Boolean = False
    Public Property AllowNewLineCharacters() As Boolean
        Get
            Return _AllowNewLineCharacters
        End Get
        Set(ByVal value As Boolean)
            _AllowNewLineCharacters = value
        End Set
    End Property

    Private _Tooltip As String
    Public Property Tooltip() As String
        Get
            Return _Tooltip
        End Get
        Set(ByVal Value As String)
            _Tooltip = Value
        End Set
    End Property

    Private _CarryForwardBlanks As Boolean
    Public Property CarryForwardBlanks() As Boolean
        Get
            Return _CarryForwardBlanks
        End Get
        Set(ByVal Value As Boolean)
            _CarryForwardBlanks = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies settings onto this instance. PropertyName is rebuilt from its two parts so later
    ''' edits to one field's name leave the other alone, while SpecialProperties, BrowseObject and
    ''' the delegates end up shared by reference. ValueConverter and MappedProperties are not copied
    ''' and keep this instance's values.
    ''' </summary>
    Public Sub CopyFrom(ByVal source As ExcelBasicMetaDataField)
        With source
            _IsPercentageProperty = .IsPercentageProperty
            _DecimalPlaces = .DecimalPlaces
            _BrowseColumn = .BrowseColumn
            _CanBeHeader = .CanBeHeader
            _DisplayGroup = .DisplayGroup
            _HeaderDetailIndicator = .HeaderDetailIndicator
            _PropertyName = New PropertyName(.PropertyName.DTOType, .PropertyName.Name)
            _OverrideRangeName = .OverrideRangeName
            _PreviousVersionRangeName = .PreviousVersionRangeName
            _SpecialProperties = .SpecialProperties
            _RangeHeading = .RangeHeading
            _BrowseMethod = .BrowseMethod
            _Description = .Description
            _BlankRangeExists = .BlankRangeExists
            _IsMandatory = .IsMandatory
            _Length = .Length
            Me.BrowseObject = .BrowseObject
            Me.BrowseObjectFunc = .BrowseObjectFunc
            _AddDownloadOnly = .AddDownloadOnly
            _AllowNewLineCharacters = .AllowNewLineCharacters
            _Tooltip = .Tooltip
            _ShowInDesigner = .ShowInDesigner
            CarryForwardBlanks = .CarryForwardBlanks
        End With
    End Sub

    ''' <summary>
    ''' Looks up a public property of T by name through reflection; if none exists, nothing changes
    ''' and Nothing is returned. Entries are grouped by T's simple type name, so calling twice with
    ''' the same name appends the same PropertyInfo twice, and two types with the same simple name
    ''' in different namespaces share one list.
    ''' </summary>
    Public Function AddMappedProperty(Of T)(ByVal propName As String) As PropertyInfo
        Dim prop As PropertyInfo = GetType(T).GetProperty(propName)
        If prop IsNot Nothing Then
            If MappedProperties Is Nothing Then
                _mappedProperties = New Dictionary(Of String, List(Of PropertyInfo))
            End If

            If MappedProperties.ContainsKey(GetType(T).Name) Then
                MappedProperties(GetType(T).Name).Add(prop)
            Else
                MappedProperties.Add(GetType(T).Name, New List(Of PropertyInfo) From {prop})
            End If
        End If
        AddMappedProperty = prop

    End Function


    ''' <summary>
    ''' Empty in this class; Overridable so subclasses can supply text.
    ''' </summary>
    Public Overridable ReadOnly Property DebugString As String
        Get
            DebugString = ""
        End Get
    End Property
End Class

End Namespace
