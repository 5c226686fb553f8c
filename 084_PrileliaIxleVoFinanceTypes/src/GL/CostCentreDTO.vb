' Describes a cost centre in two shapes. CostCentreDownloadDTO is a flat set of serialized strings
' on NLPCDownloadDTO. CostCentreDTO is a full BaseFinancialCodeDTO with a nullable create flag and
' a short description, and CopyFrom copies it between instances.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base.Attributes

Namespace GL
<DataContract(Namespace:="http://www.vendor.example/IxleVo")> _
Public Class CostCentreDownloadDTO
    Inherits NLPCDownloadDTO

    <DataMember()> _
    Public Overrides Property Code As String

    <DataMember()> _
    Public Overrides Property Description As String
    <DataMember()> _
    Public Property Currency As String

End Class

<Serializable()> _
<DataContract(Namespace:="http://www.vendor.example/IxleVo")> _
Public Class CostCentreDTO
    Inherits BaseFinancialCodeDTO

    ''' <summary>
    ''' Nullable, so besides True and False the flag can hold Nothing.
    ''' </summary>
    Private _AllowCreate As Boolean?
    <DTOField("Create Flag", 1)> _
    <DataMember()> _
    Public Property AllowCreate() As Boolean?
        Get
            Return _AllowCreate
        End Get
        Set(ByVal Value As Boolean?)
            _AllowCreate = Value
        End Set
    End Property

    <DTOField("Short Description", 15)> <DataMember()> _
    Public Property ShortDescription As String

    ''' <summary>
    ''' The base fields are copied first, then AllowCreate and ShortDescription. A call made through a
    ''' BaseFinancialCodeDTO reference runs only the base overload.
    ''' </summary>
    Public Overloads Sub CopyFrom(ByRef costCentreDTO As CostCentreDTO)
        ' Passes the variable itself, so base-class overload resolution sees a CostCentreDTO that
        ' widens to BaseFinancialCodeDTO.
        MyBase.CopyFrom(costCentreDTO)
        With costCentreDTO
            Me.AllowCreate = .AllowCreate
            Me.ShortDescription = .ShortDescription
        End With
    End Sub

End Class
End Namespace
