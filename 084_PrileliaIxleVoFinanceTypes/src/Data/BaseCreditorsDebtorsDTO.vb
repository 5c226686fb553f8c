' Describes one creditor or debtor ledger item as it passes through data-contract and XML
' serialization. The fields cover account and item identity, name and contact details, dispute and
' analysis fields, dates, period and year, and a set of amounts that includes four aged buckets.
' Each property's DTOField attribute gives a caption, often a number, and sometimes
' SpecialProperties flags, which the BusinessDTO machinery reads alongside the properties. An
' empty header class sits beside it.
Imports Prilelia.DTO.Base.Attributes
Imports System.Xml.Serialization
Imports Prilelia.DTO.Base

Namespace Data

    ''' <summary>
    ''' Declares no members and, unlike BaseCreditorsDebtorsDTO, has no DataContract attribute or
    ''' base class.
    ''' </summary>
    Public Class HeaderCreditorsDebtorsDTO

    End Class

    <Runtime.Serialization.DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
    Public Class BaseCreditorsDebtorsDTO
        Inherits BusinessDTO

        ''' <summary>
        ''' AccountCode and ItemNumber are the only properties tagged AdditionalKeyPart. With
        ''' IsNullable:=False, XmlSerializer omits the element when the value is Nothing instead of
        ''' writing an xsi:nil element.
        ''' </summary>
        <Runtime.Serialization.DataMember>
        <DTOField("Account Code", 8, Attributes.SpecialProperties.AdditionalKeyPart)>
        <XmlElement(IsNullable:=False)>
        Public Property AccountCode As String
        <Runtime.Serialization.DataMember>
        <DTOField("Item Number", 10, Attributes.SpecialProperties.AdditionalKeyPart)>
        <XmlElement(IsNullable:=False)>
        Public Property ItemNumber As String
        <Runtime.Serialization.DataMember>
        <DTOField("Name", 32)>
        Public Property Name As String
        <Runtime.Serialization.DataMember>
        <DTOField("Payment Terms", 10)>
        Public Property PaymentTerms As String
        <Runtime.Serialization.DataMember>
        <DTOField("Category", 3)>
        Public Property Category As String
        ''' <summary>
        ''' The alpha code, address lines and telephone are flagged DoNotExport and DoNotImport but
        ''' keep DataMember. They still travel through DataContractSerializer, since those flags are
        ''' read only by code that inspects DTOField metadata.
        ''' </summary>
        <Runtime.Serialization.DataMember>
        <DTOField("Alpha Code", 10, SpecialProperties.DoNotExport + SpecialProperties.DoNotImport)>
        Public Property AlphaCode As String
        <Runtime.Serialization.DataMember>
        <DTOField("Address Line 1", 30, SpecialProperties.DoNotExport + SpecialProperties.DoNotImport)>
        Public Property AddressLine1 As String
        <Runtime.Serialization.DataMember>
        <DTOField("Address Line 2", 30, SpecialProperties.DoNotExport + SpecialProperties.DoNotImport)>
        Public Property AddressLine2 As String
        <Runtime.Serialization.DataMember>
        <DTOField("Address Line 3", 30, SpecialProperties.DoNotExport + SpecialProperties.DoNotImport)>
        Public Property AddressLine3 As String
        <Runtime.Serialization.DataMember>
        <DTOField("Address Line 4", 30, SpecialProperties.DoNotExport + SpecialProperties.DoNotImport)>
        Public Property AddressLine4 As String
        <Runtime.Serialization.DataMember>
        <DTOField("Telephone", 30, SpecialProperties.DoNotExport + SpecialProperties.DoNotImport)>
        Public Property Telephone As String
        <Runtime.Serialization.DataMember>
        <DTOField("Dispute Code", 10)>
        Public Property DisputeCode As String
        <Runtime.Serialization.DataMember>
        <DTOField("Dispute Notes", 50)>
        Public Property DisputeNotes As String
        <Runtime.Serialization.DataMember>
        <DTOField("Analysis 1", 15)>
        Public Property Analysis1 As String
        <Runtime.Serialization.DataMember>
        <DTOField("Analysis 2", 15)>
        Public Property Analysis2 As String
        <Runtime.Serialization.DataMember>
        <DTOField("Analysis 3", 15)>
        Public Property Analysis3 As String
        ''' <summary>
        ''' Dates and amounts are nullable so that a missing value stays Nothing rather than
        ''' collapsing to 0.0 or Date.MinValue.
        ''' </summary>
        <Runtime.Serialization.DataMember>
        <DTOField("Aged Date")>
        Public Property AgedDate As Date?
        ''' <summary>
        ''' Periods and years are strings, so comparing or sorting them follows text order: "10"
        ''' sorts before "9".
        ''' </summary>
        <Runtime.Serialization.DataMember>
        <DTOField("Period Number debt is due in", 15)>
        Public Property PeriodNumber As String
        <Runtime.Serialization.DataMember>
        <DTOField("Unallocated Amount")>
        Public Property UnallocatedAmount As Double?
        <Runtime.Serialization.DataMember>
        <DTOField("Amount")>
        Public Property Amount As Double?
        <Runtime.Serialization.DataMember>
        <DTOField("VAT Amount")>
        Public Property VATAmount As Double?
        <Runtime.Serialization.DataMember>
        <DTOField("Current Period")>
        Public Property CurrentPeriod As String
        ''' <summary>
        ''' This property and LaterOrOlderAmount are the only Overridable ones, so a derived DTO can
        ''' supply its own getter and setter for them. The caption says "Future Amount", while the
        ''' property name also allows a past amount.
        ''' </summary>
        <Runtime.Serialization.DataMember>
        <DTOField("Future Amount")>
        Public Overridable Property PastOrFutureAmount As Double?
        <Runtime.Serialization.DataMember>
        <DTOField("Older Amount")>
        Public Overridable Property LaterOrOlderAmount As Double?
        ''' <summary>
        ''' The aged buckets are four fixed properties rather than a collection. A further bucket
        ''' would need a new property with its own DataMember and DTOField.
        ''' </summary>
        <Runtime.Serialization.DataMember>
        <DTOField("Aged Period Amount 1")>
        Public Property AgedPeriodedAmount1 As Double?
        <Runtime.Serialization.DataMember>
        <DTOField("Aged Period Amount 2")>
        Public Property AgedPeriodedAmount2 As Double?
        <Runtime.Serialization.DataMember>
        <DTOField("Aged Period Amount 3")>
        Public Property AgedPeriodedAmount3 As Double?
        <Runtime.Serialization.DataMember>
        <DTOField("Aged Period Amount 4")>
        Public Property AgedPeriodedAmount4 As Double?
        ''' <summary>
        ''' The item type is free text with no length given in its DTOField, unlike the coded fields
        ''' above.
        ''' </summary>
        <Runtime.Serialization.DataMember>
        <DTOField("Item Type")>
        Public Property ItemType As String
        <Runtime.Serialization.DataMember>
        <DTOField("Effective Date of item")>
        Public Property EffectiveDate As Date?
        <Runtime.Serialization.DataMember>
        <DTOField("Due Date of item")>
        Public Property DueDate As Date?
        <Runtime.Serialization.DataMember>
        <DTOField("Date of item")>
        Public Property CurrentDate As Date?
        <Runtime.Serialization.DataMember>
        <DTOField("Period item was effective")>
        Public Property Period As String
        <Runtime.Serialization.DataMember>
        <DTOField("Year item was effective")>
        Public Property Year As String
        <Runtime.Serialization.DataMember>
        <DTOField("Item Reference")>
        Public Property Reference As String
        ''' <summary>
        ''' The property is named AccountClass because Class is a reserved word in Visual Basic; its
        ''' caption still reads "Class".
        ''' </summary>
        <Runtime.Serialization.DataMember>
        <DTOField("Class")>
        Public Property AccountClass As String
        <Runtime.Serialization.DataMember>
        <DTOField("Credit Controller")>
        Public Property CreditController As String

    End Class
End Namespace
