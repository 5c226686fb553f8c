''' <summary>
''' Serializable description of one range field within a module, using much the same names as
''' BusinessRanges but fewer members. Only ModuleName and RangeName trim their values, and RangeName
''' is stored in m_sField. Heading and the auto-properties keep what is given. The runtime
''' formatters store the compiler's backing fields, such as _RangeType, by name, so renaming an
''' auto-property changes the stored form. HasError and ErrorMessage must both be set by a caller
''' reporting a failure.
''' </summary>
<Serializable()> _
Public Class PrileliaRangeInterface

   Private m_sModuleName As String = String.Empty
   Private m_sField As String = String.Empty
   Private m_bHasError As Boolean = False
   Private m_sErrorMessage As String = String.Empty

   Public Property ModuleName() As String
      Get
         Return m_sModuleName
      End Get
      Set(value As String)
         m_sModuleName = value.Trim()
      End Set
   End Property

   Public Property RangeName() As String
      Get
         Return m_sField
      End Get
      Set(value As String)
         m_sField = value.Trim()
      End Set
   End Property
   Public Property RangeType() As String = String.Empty

   Public Property Description() As String = String.Empty

   Public Property IsMandatory() As Boolean

   Private _RangeHeading As String = String.Empty
   Public Property Heading() As String
      Get
         Return _RangeHeading
      End Get
      Set(ByVal value As String)
         _RangeHeading = value
      End Set
   End Property

   Public Property IsBrowsable() As Boolean

   Public Property [DataType]() As String = String.Empty

   Public Property [DataLength]() As Short

   Public Property BrowseColumn() As String = String.Empty


   Public Property [Group]() As String = String.Empty

   Public Property GroupRange() As String = String.Empty


   Public Property IsReadonly() As Boolean

   Public Property HasError() As Boolean
      Get
         Return m_bHasError
      End Get
      Set(value As Boolean)
         m_bHasError = value
      End Set
   End Property

   Public Property ErrorMessage() As String
      Get
         Return m_sErrorMessage
      End Get
      Set(value As String)
         m_sErrorMessage = value.Trim.ToString
      End Set
   End Property

End Class
