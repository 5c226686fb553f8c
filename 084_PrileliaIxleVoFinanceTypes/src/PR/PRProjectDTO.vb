' Carries one project record as a data contract derived from BusinessDTO, inheriting whatever that
' class defines. Text fields start as "", so an unset value serializes as an empty string. The two
' dates and LevelInd are nullable, which keeps "not set" distinct from any real date or level. The
' numbered families (ten analysis codes, five integration codes, two integration analyses, six key
' resources) are separate members, so adding a slot means adding a property rather than growing a
' collection.
Imports Prilelia.DTO.Base
Imports System.Runtime.Serialization

Namespace PR

    <DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")> _
    Public Class PRProjectDTO : Inherits Prilelia.DTO.Base.BusinessDTO

        ''' <summary>
        ''' No DataMember here sets an Order, so the data contract serializer writes these members
        ''' alphabetically; their order in the source does not decide their order on the wire.
        ''' </summary>
        <DataMember()> Public Property ProjectCode() As String = ""
        <DataMember()> Public Property Alpha() As String = ""
        <DataMember()> Public Property Analysis01() As String = ""
        <DataMember()> Public Property Analysis02() As String = ""
        <DataMember()> Public Property Analysis03() As String = ""
        <DataMember()> Public Property Analysis04() As String = ""
        <DataMember()> Public Property Analysis05() As String = ""
        <DataMember()> Public Property Analysis06() As String = ""
        <DataMember()> Public Property Analysis07() As String = ""
        <DataMember()> Public Property Analysis08() As String = ""
        <DataMember()> Public Property Analysis09() As String = ""
        <DataMember()> Public Property Analysis10() As String = ""
        <DataMember()> Public Property Chargeable() As String = ""
        <DataMember()> Public Property Contract() As String = ""
        <DataMember()> Public Property CostCentre() As String = ""
        <DataMember()> Public Property Customer() As String = ""
        <DataMember()> Public Property Description() As String = ""
        ''' <summary>
        ''' EndDate and StartDate stay Nothing until assigned, so a missing date travels as null
        ''' instead of as Date.MinValue.
        ''' </summary>
        <DataMember()> Public Property EndDate As Nullable(Of Date)
        <DataMember()> Public Property IntegrationAnal1() As String = ""
        <DataMember()> Public Property IntegrationAnal2() As String = ""
        <DataMember()> Public Property IntegrationCode1() As String = ""
        <DataMember()> Public Property IntegrationCode2() As String = ""
        <DataMember()> Public Property IntegrationCode3() As String = ""
        <DataMember()> Public Property IntegrationCode4() As String = ""
        <DataMember()> Public Property IntegrationCode5() As String = ""
        <DataMember()> Public Property KeyResources1() As String = ""
        <DataMember()> Public Property KeyResources2() As String = ""
        <DataMember()> Public Property KeyResources3() As String = ""
        <DataMember()> Public Property KeyResources4() As String = ""
        <DataMember()> Public Property KeyResources5() As String = ""
        <DataMember()> Public Property KeyResources6() As String = ""
        <DataMember()> Public Property LevelInd As Nullable(Of Integer)
        <DataMember()> Public Property ParentProject() As String = ""
        <DataMember()> Public Property PlBalance() As String = ""
        <DataMember()> Public Property PostStatus() As String = ""

        <DataMember()> _
        Public Property ProjectStatus() As String = ""

        <DataMember()> Public Property ProjectType() As String = ""
        <DataMember()> Public Property ProjectUnit() As String = ""
        <DataMember()> Public Property StartDate As Nullable(Of Date)
        <DataMember()> Public Property WarnOnCode() As String = ""


    End Class

End Namespace
