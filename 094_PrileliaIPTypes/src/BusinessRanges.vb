''' <summary>
''' Serializable for the runtime formatters, which store private fields by name, so renaming a
''' backing field changes the stored form. Unlike the Prilelia types, no setter here trims, and
''' Nothing is stored as given.
''' </summary>
<Serializable()> _
Public Class BusinessRanges

   ''' <summary>
   ''' The parameterless constructor leaves each string property at String.Empty, each Boolean at
   ''' False and DecimalPlace, DataLength and Offset at 0. A new instance therefore reads as an
   ''' empty, optional, hidden range until a caller fills it in.
   ''' </summary>
   Public Sub New()
   End Sub

   ''' <summary>
   ''' Only RangeName is taken from the argument; every other member keeps the defaults above, so
   ''' callers set the type, heading and flags afterwards through the properties.
   ''' </summary>
   Public Sub New(ByVal rngName As String)
      _RangeName = rngName
   End Sub

#Region " Ranges Properties "

   Private _RangeName As String = String.Empty
   Public Property RangeName() As String
      Get
         Return _RangeName

      End Get
      Set(ByVal Value As String)
         _RangeName = Value

      End Set
   End Property

   ''' <summary>
   ''' RangeType is free text with no link to the RngType enum below. The class never converts
   ''' between the two, so any value is kept, including one that matches no enum name.
   ''' </summary>
   Private _RangeType As String = String.Empty
   Public Property RangeType() As String
      Get
         Return _RangeType

      End Get
      Set(ByVal Value As String)
         _RangeType = Value

      End Set
   End Property

   Private _IsMandatory As Boolean
   Public Property IsMandatory() As Boolean
      Get
         Return _IsMandatory

      End Get
      Set(ByVal Value As Boolean)
         _IsMandatory = Value

      End Set
   End Property


   ''' <summary>
   ''' RangeExists and IsValueFound start False and nothing in the class sets them, so they become
   ''' True only when a caller assigns them.
   ''' </summary>
   Private _RangeExists As Boolean

   Public Property RangeExists() As Boolean
      Get
         Return _RangeExists
      End Get
      Set(ByVal value As Boolean)
         _RangeExists = value
      End Set
   End Property

   Private _Heading As String = String.Empty
   Public Property Heading() As String
      Get
         Return _Heading

      End Get
      Set(ByVal Value As String)
         _Heading = Value

      End Set
   End Property


   ''' <summary>
   ''' There is no range check here, so a negative or very large DecimalPlace is stored unchanged.
   ''' </summary>
   Private _DecimalPlace As Integer

   Public Property DecimalPlace() As Integer
      Get
         Return _DecimalPlace
      End Get
      Set(ByVal value As Integer)
         _DecimalPlace = value
      End Set
   End Property


   Private _IsBrowsable As Boolean
   Public Property IsBrowsable() As Boolean
      Get
         Return _IsBrowsable

      End Get
      Set(ByVal Value As Boolean)
         _IsBrowsable = Value
      End Set
   End Property

   Private _DataType As String = String.Empty
   Public Property [DataType]() As String
      Get
         Return _DataType

      End Get
      Set(ByVal Value As String)
         _DataType = Value
      End Set
   End Property

   ''' <summary>
   ''' Int16 and Short are the same type, so the value passes straight through get and set. Its
   ''' range is -32768 to 32767, and narrowing a larger Integer into it throws OverflowException
   ''' when overflow checking is on.
   ''' </summary>
   Private _DataLength As Int16
   Public Property [DataLength]() As Short

      Get
         Return _DataLength

      End Get
      Set(ByVal Value As Short)
         _DataLength = Value

      End Set
   End Property

   Private _Description As String = String.Empty
   Public Property Description() As String
      Get
         Return _Description
      End Get
      Set(value As String)
         _Description = value
      End Set
   End Property

   ''' <summary>
   ''' The enum members take the values 0 to 3 in declaration order, so Header is 0 and None is 3. A
   ''' stored number keeps its meaning only while this order stays the same; the brackets just
   ''' escape the names.
   ''' </summary>
   <Serializable()> Enum RngType
      [Header]
      [Detail]
      [Header_Detail]
      [None]
   End Enum

   Private _BrowseColumn As String = String.Empty
   Public Property BrowseColumn() As String
      Get
         Return _BrowseColumn
      End Get
      Set(value As String)
         _BrowseColumn = value
      End Set
   End Property

   ''' <summary>
   ''' Like DecimalPlace, Offset is stored without validation, so zero and negative values pass
   ''' through.
   ''' </summary>
   Private _Offset As Integer
   Public Property Offset() As Integer
      Get
         Return _Offset

      End Get
      Set(ByVal Value As Integer)
         _Offset = Value

      End Set
   End Property

   Private _Group As String = String.Empty
   Public Property [Group]() As String
      Get
         Return _Group
      End Get
      Set(value As String)
         _Group = value
      End Set
   End Property

   Private _IsDownload As Boolean
   Public Property IsDownload() As Boolean

      Get
         Return _IsDownload
      End Get
      Set(value As Boolean)
         _IsDownload = value
      End Set
   End Property

   Private _IsSageCompany As Boolean
   Public Property IsSageCompany() As Boolean
      Get
         Return _IsSageCompany
      End Get
      Set(value As Boolean)
         _IsSageCompany = value
      End Set
   End Property


   Private _IsValueFound As Boolean
   Public Property IsValueFound() As Boolean
      Get
         Return _IsValueFound
      End Get
      Set(value As Boolean)
         _IsValueFound = value
      End Set
   End Property


   ''' <summary>
   ''' GroupRange and Group are separate strings, and setting one neither changes nor checks the
   ''' other.
   ''' </summary>
   Private _GroupRange As String = String.Empty
   Public Property [GroupRange]() As String
      Get
         Return _GroupRange
      End Get
      Set(value As String)
         _GroupRange = value
      End Set
   End Property

   ''' <summary>
   ''' IsReadonly and IsVisible both default to False, so a new range is editable but not visible
   ''' until a caller sets them.
   ''' </summary>
   Private _IsReadonly As Boolean
   Public Property IsReadonly() As Boolean
      Get
         Return _IsReadonly
      End Get
      Set(value As Boolean)
         _IsReadonly = value
      End Set
   End Property

   Private _IsVisible As Boolean
   Public Property IsVisible() As Boolean
      Get
         Return _IsVisible
      End Get
      Set(value As Boolean)
         _IsVisible = value
      End Set
   End Property

#End Region

End Class
