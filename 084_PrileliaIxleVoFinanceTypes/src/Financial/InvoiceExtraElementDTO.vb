' Carries one extra element of an invoice: analysis, description and flag text plus an optional
' date and number, each serialized as a data member and labelled with DTOField.
Imports Prilelia.DTO.Base.Attributes
Imports System.Runtime.Serialization

Namespace Financial
<DataContract(Namespace:="http://www.vendor.example/IxleVo")> _
Public Class InvoiceExtraElementDTO
    ''' <summary>
    ''' The three text properties start as empty strings, so a new instance never returns Nothing
    ''' for them; the date and number start as Nothing.
    ''' </summary>
    Public Sub New()
        _ExtraAnal = String.Empty
        _ExtraDesc = String.Empty
        _ExtraFlag = String.Empty
    End Sub
    <DataMember()> _
    <DTOField("Analysis", 10)> _
    Public Property ExtraAnal As String

    <DataMember()> _
    <DTOField("Date")> _
    Public Property ExtraDate As DateTime?

    <DataMember()> _
    <DTOField("Description", 30)> _
    Public Property ExtraDesc As String

    <DataMember()> _
    <DTOField("Flag", 1)> _
    Public Property ExtraFlag As String

    <DataMember()> _
    <DTOField("Number")> _
    Public Property ExtraNumber As Double?
End Class
End Namespace
