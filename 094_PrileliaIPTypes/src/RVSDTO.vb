''' <summary>
''' Extends a restriction header with a column name, a link to a parent RVSDTO and a list of detail
''' ranges. The second constructor copies a header's fields through the base constructor and leaves
''' the three added members empty.
''' </summary>
<Serializable()> _
Public Class RVSDTO
    Inherits RVSHeaderDTO

#Region " Declarations "
    'Private   
    Private _ColumnName As String
    Private _ParentDetails As RVSDTO
    Private _details As List(Of RVSDetailInterface)
    
#End Region

#Region " Properties "

    Public Property ColumnName() As String
        Get
            Return _ColumnName
        End Get
        Set(ByVal value As String)
            _ColumnName = value
        End Set
    End Property

    Public Property ParentDetails() As RVSDTO
        Get
            Return _ParentDetails
        End Get
        Set(ByVal Value As RVSDTO)
            _ParentDetails = Value
        End Set
    End Property
    ''' <summary>
    ''' XmlSerializer writes each detail as an IncludeRanges element. The getter replaces a Nothing
    ''' list with an empty one, so reading Details never returns Nothing, even after the setter is
    ''' given Nothing.
    ''' </summary>
    <Xml.Serialization.XmlArrayItem(ElementName:="IncludeRanges")> _
    Public Property Details() As List(Of RVSDetailInterface)
        Get            
            If _details Is Nothing Then
                _details = New List(Of RVSDetailInterface)
            End If
            Return _details
        End Get
        Set(ByVal value As List(Of RVSDetailInterface))
            _details = value
        End Set
    End Property
    

#End Region


    Public Sub New()
     
    End Sub

    Public Sub New(ByVal sourceHeader As RVSHeaderDTO)
        MyBase.New(sourceHeader)
    End Sub

End Class
