''' <summary>
''' Restrictions for one role, company, service and metadata type, serialised under the XML root
''' Restrictions. Headers and LookupsRestrictions are lists of RVSDTO created on demand.
''' ActiveMetadataRestriction is a single RVSDTO that this class neither sets nor derives from
''' Headers, so whoever fills the object decides which header it holds.
''' </summary>
<Serializable(), Xml.Serialization.XmlRoot(ElementName:="Restrictions")> _
Public Class RVSServiceAllowedDataInterface

#Region " Declarations "
    'Private 
    Private _ID As Integer
    Private _RoleID As String
    Private _Company As String
    Private _ServiceName As String
    ''' <summary>
    ''' A plain string here, whereas RVSHeaderDTO.MetaDataType holds a MetaDataTypeInterface object.
    ''' </summary>
    Private _MetaDataType As String
    Private _DataSetID As Integer

    Private _Headers As List(Of RVSDTO)
    Private _activeMetadataRestriction As RVSDTO
    Private _lookupsRestrictions As List(Of RVSDTO)
    'Public

#End Region

#Region " Properties "

    Public Property ID() As Integer
        Get
            Return _ID
        End Get
        Set(ByVal Value As Integer)
            _ID = Value
        End Set
    End Property

    Public Property RoleID() As String
        Get
            Return _RoleID
        End Get
        Set(ByVal Value As String)
            _RoleID = Value
        End Set
    End Property

    Public Property Company() As String
        Get
            Return _Company
        End Get
        Set(ByVal Value As String)
            _Company = Value
        End Set
    End Property

    Public Property ServiceName() As String
        Get
            Return _ServiceName
        End Get
        Set(ByVal Value As String)
            _ServiceName = Value
        End Set
    End Property

    Public Property MetaDataType() As String
        Get
            Return _MetaDataType
        End Get
        Set(ByVal Value As String)
            _MetaDataType = Value
        End Set
    End Property

    Public Property DataSetID() As Integer
        Get
            Return _DataSetID
        End Get
        Set(ByVal Value As Integer)
            _DataSetID = Value
        End Set
    End Property

    ''' <summary>
    ''' Each header is written as a MetaDataDetails element. The getter never returns Nothing,
    ''' because it creates an empty list on demand.
    ''' </summary>
    <Xml.Serialization.XmlArrayItem("MetaDataDetails")> _
    Public Property Headers() As List(Of RVSDTO)
        Get
            If _Headers Is Nothing Then
                _Headers = New List(Of RVSDTO)
            End If
            Return _Headers
        End Get
        Set(ByVal Value As List(Of RVSDTO))
            _Headers = Value
        End Set
    End Property
    ''' <summary>Contains restriction header data that matches the Active MetaDataType.</summary>
    Public Property ActiveMetadataRestriction() As RVSDTO
        Get
            ' Can be Nothing: unlike the two lists, it is never created on demand.
            Return _activeMetadataRestriction
        End Get
        Set(ByVal Value As RVSDTO)
            _activeMetadataRestriction = Value
        End Set
    End Property

    ''' <summary>
    ''' Created on demand like Headers. It carries no XmlArrayItem attribute, so XmlSerializer uses
    ''' its default element names for the items.
    ''' </summary>
    Public Property LookupsRestrictions() As List(Of RVSDTO)
        Get
            If _lookupsRestrictions Is Nothing Then
                _lookupsRestrictions = New List(Of RVSDTO)
            End If

            Return _lookupsRestrictions
        End Get
        Set(ByVal Value As List(Of RVSDTO))
            _lookupsRestrictions = Value
        End Set
    End Property

#End Region

End Class
