' Holds a record with five fixed project slots and a payment reference, for data-contract
' serialization and the DTOField mapping. Each slot is a DA1161 that groups analysis, date,
' description, flag and number values. Both constructors set string members to empty, while dates
' and numbers stay Nothing until they are assigned. Each slot property is created with its own
' instance, so no slot starts as Nothing.
Imports Prilelia.DTO.Base.Attributes
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Common.Types

Namespace SL.DTO
  <DataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")>
  Public Class DA1161
    ''' <summary>
    ''' Strings start empty rather than Nothing, but ExtraDate and ExtraNumber stay unset, so a
    ''' missing value can be told apart from zero or a default date.
    ''' </summary>
    Public Sub New()
      ExtraAnal = String.Empty
      ExtraDesc = String.Empty
      ExtraFlag = String.Empty
    End Sub
    <DataMember>
    <DTOField("Analysis")>
    Public Property ExtraAnal As String
    <DataMember>
    <DTOField("Date")>
    Public Property ExtraDate As Nullable(Of Date)
    <DataMember>
    <DTOField("Description")>
    Public Property ExtraDesc As String
    <DataMember>
    <DTOField("Flag")>
    Public Property ExtraFlag As String
    <DataMember>
    <DTOField("Number")>
    Public Property ExtraNumber As Nullable(Of Double)
  End Class
  <DataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")>
    Public Class DA1161DTO
        Implements IBusinessObjectWithSource

        Public Sub New()


            Customer = String.Empty
            Item = String.Empty
            PaymentReference = String.Empty
        End Sub

        <DataMember>
        <DTOField("DA1161 Project 1", SpecialProperties:=SpecialProperties.OneToOneChild)>
        Public Property DA1161Project1 As New DA1161
        <DataMember>
        <DTOField("DA1161 Project 2", SpecialProperties:=SpecialProperties.OneToOneChild)>
        Public Property DA1161Project2 As New DA1161
        <DataMember>
        <DTOField("DA1161 Project 3", SpecialProperties:=SpecialProperties.OneToOneChild)>
        Public Property DA1161Project3 As New DA1161
        <DataMember>
        <DTOField("DA1161 Project 4", SpecialProperties:=SpecialProperties.OneToOneChild)>
        Public Property DA1161Project4 As New DA1161
        <DataMember>
        <DTOField("DA1161 Project 5", SpecialProperties:=SpecialProperties.OneToOneChild)>
        Public Property DA1161Project5 As New DA1161

        'Linked to Parent
        Public Property InvoiceReceivedDate As Nullable(Of DateTime)
        ''' <summary>
        ''' Customer and Item have no DataMember attribute, and neither does InvoiceReceivedDate
        ''' above, so data-contract serialization leaves them out; in this group only
        ''' PaymentReference is serialized.
        ''' </summary>
        Public Property Customer As String
        Public Property Item As String
        <DataMember>
        <DTOField("Payment Reference")>
        Public Property PaymentReference As String

        ''' <summary>
        ''' These source identifiers fulfil IBusinessObjectWithSource and are not data members, so
        ''' they are not part of the serialized contract.
        ''' </summary>
        Public Property SourceId As Object Implements IBusinessObjectWithSource.SourceID
        Public Property SourceId2 As Guid Implements IBusinessObjectWithSource.SourceId2

    End Class


End Namespace
