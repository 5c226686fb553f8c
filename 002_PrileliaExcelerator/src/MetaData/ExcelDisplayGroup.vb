' Plain holder for a display group: an ID, a description, and optionally a tooltip and the ID of a
' parent group, held as a string rather than an object reference.
Namespace Prilelia.Excelerator.MetaData
  Public Class ExcelDisplayGroup
    Private _parentGroup As String
    Public Property ParentGroup As String
      Get
        Return _parentGroup
      End Get
      Set
        _parentGroup = Value
      End Set
    End Property


    Private _ID As String
    Public Property ID As String
      Get
        Return _ID
      End Get
      Set
        _ID = Value
      End Set
    End Property

    Private _Description As String
    Public Property Description As String
      Get
        Return _Description
      End Get
      Set
        _Description = Value
      End Set
    End Property

    Private _Tooltip As String
    Public Property Tooltip As String
      Get
        Return _Tooltip
      End Get
      Set
        _Tooltip = Value
      End Set
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ID As String, Description As String)
      Me._ID = ID
      Me._Description = Description
    End Sub

    ''' <summary>
    ''' Chains to the two-argument constructor, then adds the parent group.
    ''' </summary>
    Public Sub New(ID As String, Description As String, ParentGroup As String)
      Me.New(ID, Description)
      Me._parentGroup = ParentGroup
    End Sub

    ''' <summary>
    ''' Sets ID, Description and Tooltip through their properties. Those setters only store the
    ''' value, so the result matches the field assignments in the other constructors.
    ''' </summary>
    Public Sub New(id As String, description As String, parentGroup As String, tooltip As String)
      Me._parentGroup = parentGroup
      Me.ID = id
      Me.Description = description
      Me.Tooltip = tooltip
    End Sub

  End Class
End Namespace
