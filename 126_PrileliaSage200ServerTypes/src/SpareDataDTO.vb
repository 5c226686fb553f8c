' Carries three spare dates, texts, numbers and flags as data contract members, each tagged with a
' DTOFieldAttribute label. Every value type is Nullable, so an unset field stays Nothing instead
' of taking a default such as zero, False or the minimum date.
Imports Prilelia.DTO.Base.Attributes
Imports System.Runtime.Serialization

<DataContractAttribute()> Public Class SpareDataDTO

#Region "Properties"

    ''' <summary>
    ''' The label strings differ in spacing and case between groups ("Spare date 1" against "Spare
    ''' Text1"), so anything that matches on them must use the exact text.
    ''' </summary>
    <DataMemberAttribute()>
    <DTOFieldAttribute("Spare date 1")>
    Public Property SpareDate1 As Nullable(Of DateTime)
    <DataMemberAttribute()>
    <DTOFieldAttribute("Spare date 2")>
    Public Property SpareDate2 As Nullable(Of DateTime)
    <DataMemberAttribute()>
    <DTOFieldAttribute("Spare date 3")>
    Public Property SpareDate3 As Nullable(Of DateTime)
    <DataMemberAttribute()>
    <DTOFieldAttribute("Spare Text1")>
    Public Property SpareText1 As String
    <DataMemberAttribute()>
    <DTOFieldAttribute("Spare Text2")>
    Public Property SpareText2 As String
    <DataMemberAttribute()>
    <DTOFieldAttribute("Spare Text3")>
    Public Property SpareText3 As String
    <DataMemberAttribute()>
    <DTOFieldAttribute("Spare Number1")>
    Public Property SpareNumber1 As Nullable(Of Decimal)
    <DataMemberAttribute()>
    <DTOFieldAttribute("Spare Number2")>
    Public Property SpareNumber2 As Nullable(Of Decimal)
    <DataMemberAttribute()>
    <DTOFieldAttribute("Spare Number3")>
    Public Property SpareNumber3 As Nullable(Of Decimal)
    ''' <summary>
    ''' The Bit fields have three states: Nothing keeps an unset flag apart from an explicit False.
    ''' </summary>
    <DataMemberAttribute()>
    <DTOFieldAttribute("Spare Bit1")>
    Public Property SpareBit1 As Nullable(Of Boolean)
    <DataMemberAttribute()>
    <DTOFieldAttribute("Spare Bit2")>
    Public Property SpareBit2 As Nullable(Of Boolean)
    <DataMemberAttribute()>
    <DTOFieldAttribute("Spare Bit3")>
    Public Property SpareBit3 As Nullable(Of Boolean)

#End Region

End Class
