Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes

Namespace Global.Prilelia.IxleVo.Common.Types.Data
    ''' <summary>
    ''' A main business DTO that belongs to one ERP company.
    ''' </summary>
    <DataContract(IsReference:=True)>
    Public MustInherit Class CompanyBusinessDTO
        Inherits MainBusinessDTO

        <DataMember()> <DTOField(Description:="Sage Company", IsCompanyProperty:=True)>
        Public Property Company As String

        ''' <summary>
        ''' Does nothing here; subclasses copy their header fields.
        ''' </summary>
        Public Overridable Sub CopyHeader([to] As CompanyBusinessDTO)
        End Sub

        ''' <summary>
        ''' Compares the whole object here; subclasses limit the comparison to header fields.
        ''' </summary>
        Public Overridable Function EqualsHeaderOnly(compareWith As CompanyBusinessDTO) As Boolean
            Return Equals(compareWith)
        End Function
    End Class
End Namespace
