' Abstract serializable base for records that belong to a company, adding the company code, an id
' and the per-record options from IDtoOptions. IsReference keeps an instance that is reached twice
' as one object in the serialized graph.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.Sage200.Server.Types.Interfaces

<DataContract(IsReference:=True)>
Public MustInherit Class CompanyBusinessDTO
    Inherits DTO.Base.MainBusinessDTO
    Implements IDtoOptions

    <DataMember()> <DTOField(Description:="Sage Company", IsCompanyProperty:=True)>  Public Property Company As String
    ''' <summary>
    ''' Does nothing unless a subclass overrides it.
    ''' </summary>
    Public Overridable Sub CopyHeader([to] As CompanyBusinessDTO)
    End Sub

    ''' <summary>
    ''' By default compares the whole object with Equals, not just the header fields.
    ''' </summary>
    Public Overridable Function EqualsHeaderOnly(compareWith As CompanyBusinessDTO) As Boolean
        Return Equals(compareWith)
    End Function

    <DataMember()> Public Property Id As Long
    <DataMember()> Public Property ActionIfNoValidLines As NoValidLinesAction Implements IDtoOptions.ActionIfNoValidLines
    <DataMember()> Public Property IsIgnored As Boolean Implements IDtoOptions.IsIgnored
    <DataMember()> Public Property IgnoreZeroValue As Boolean Implements IDtoOptions.IgnoreZeroValue


End Class
