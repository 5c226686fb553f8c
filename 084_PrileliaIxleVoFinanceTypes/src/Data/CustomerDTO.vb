' Carries one customer account record across a data contract boundary. It extends the account base
' DTO with credit control, invoicing, delivery, banking and tax settings. Every property except
' ExportIndicator is a DataMember and also carries a DTOField label, so serializers and code that
' reads DTOField see the same set of fields. Most values are plain strings; the nullable numbers
' and dates let an unset value travel as null rather than zero.
Imports Prilelia.DTO.Base.Attributes
Imports System.Runtime.Serialization


Namespace Data

    ''' <summary>
    ''' The contract namespace becomes part of the serialized XML names, so changing it stops
    ''' existing callers from matching these members.
    ''' </summary>
    <DataContract(Namespace:="http://www.vendor.example/IxleVo")>
    Public Class CustomerDTO
        Inherits Account.AccountBaseDTO

        #Region " Properties"

        ''' <summary>
        ''' Each DTOField pairs a display label with a second argument: a number on most fields,
        ''' SpecialProperties.ReadOnly on three summary figures, and nothing on the severity-day
        ''' counts.
        ''' </summary>
        <DataMember, DTOField("Credit Category", 1)>
        Public Property CreditCategory As String

        <DataMember, DTOField("Despatch Held Ind.", 1)>
        Public Property DespatchHeld As String

        ''' <summary>
        ''' Nullable, so a record with no credit limit set stays distinct from a limit of zero.
        ''' </summary>
        <DataMember, DTOField("Credit Limit", 10)>
        Public Property CreditLimit As Double?

        <DataMember, DTOField("Reminder Letters Ind.", 1)>
        Public Property ReminderLetters As String

        <DataMember, DTOField("Reminder Category", 3)>
        Public Property ReminderCategory As String

        <DataMember, DTOField("Credit Controller", 3)>
        Public Property Controller As String

        <DataMember, DTOField("Alternate Currency", 3)>
        Public Property AlternateCurrency As String

        <DataMember, DTOField("Language", 4)>
        Public Property Language As String

        <DataMember, DTOField("Carrier", 10)>
        Public Property Carrier As String

        <DataMember, DTOField("Delivery Method", 10)>
        Public Property DeliveryMethod As String

        <DataMember, DTOField("Sales GL Category", 3)>
        Public Property SalesGLCategory As String

        <DataMember, DTOField("Exemption Number", 16)>
        Public Property ExemptionNumber As String

        <DataMember, DTOField("Control Digit", 10)>
        Public Property ControlDigit As String

        <DataMember, DTOField("Bank Address 1", 30)>
        Public Property BankAddress1 As String

        <DataMember, DTOField("Bank Address 2", 30)>
        Public Property BankAddress2 As String

        <DataMember, DTOField("Bank Address 3", 30)>
        Public Property BankAddress3 As String

        <DataMember, DTOField("Bank Address 4", 30)>
        Public Property BankAddress4 As String

        ''' <summary>
        ''' The six severity-day values are nullable integers with no numeric DTOField argument,
        ''' unlike the string fields around them.
        ''' </summary>
        <DataMember, DTOField("Severity Days 1")>
        Public Property SeverityDays1 As Int32?

        <DataMember, DTOField("Severity Days 2")>
        Public Property SeverityDays2 As Int32?

        <DataMember, DTOField("Severity Days 3")>
        Public Property SeverityDays3 As Int32?

        <DataMember, DTOField("Severity Days 4")>
        Public Property SeverityDays4 As Int32?

        <DataMember, DTOField("Severity Days 5")>
        Public Property SeverityDays5 As Int32?

        <DataMember, DTOField("Severity Days 6")>
        Public Property SeverityDays6 As Int32?

        ''' <summary>
        ''' These property names end in Customer while their DTOField labels say Reference, so code
        ''' that matches by label must use the label text, not the property name.
        ''' </summary>
        <DataMember, DTOField("Invoice Reference", 8)>
        Public Property InvoiceCustomer As String

        <DataMember, DTOField("Statement Reference", 8)>
        Public Property StatementCustomer As String

        <DataMember, DTOField("Group Reference", 8)>
        Public Property GroupCustomer As String

        <DataMember, DTOField("Territory", 6)>
        Public Property Territory As String

        <DataMember, DTOField("Industrial Class", 8)>
        Public Property IndustrialClass As String

        <DataMember, DTOField("Region", 6)>
        Public Property Region As String

        ''' <summary>
        ''' OrderBalance, YTDCost and LastInvoice are the only fields marked
        ''' SpecialProperties.ReadOnly. They are still DataMembers with setters, so
        ''' DataContractSerializer writes and reads them like the rest.
        ''' </summary>
        <DataMember, DTOField("Order Balance", SpecialProperties.ReadOnly)>
        Public Property OrderBalance As Double?

        <DataMember, DTOField("YTD Cost", SpecialProperties.ReadOnly)>
        Public Property YTDCost As Double?

        <DataMember, DTOField("Last Invoice", SpecialProperties.ReadOnly)>
        Public Property LastInvoice As Date?

        <DataMember, DTOField("Direct Debit Payment", 1)>
        Public Property DirectDebit As String

        <DataMember, DTOField("Consolidated Invoice Method", 1)>
        Public Property ConsolidatedInvoiceMethod As String

        <DataMember, DTOField("Produce Invoices", 1)>
        Public Property ProduceInvoices As String

        <DataMember, DTOField("Comment Only Invoices", 1)>
        Public Property CommentOnlyInvoices As String

        <DataMember, DTOField("Produce Statements", 1)>
        Public Property ProduceStatements As String

        <DataMember, DTOField("EDI Customer", 1)>
        Public Property EDICustomer As String

        <DataMember, DTOField("Shipping Note Required", 1)>
        Public Property ShippingNoteRequired As String

        <DataMember, DTOField("Payer Reference", 10)>
        Public Property PayerReference As String

        <DataMember, DTOField("Responsibility", 10)>
        Public Property Responsibility As String

        <DataMember, DTOField("Delivery Reason", 10)>
        Public Property DeliveryReason As String

        <DataMember, DTOField("Shipper Code 1", 10)>
        Public Property Shipper1 As String

        <DataMember, DTOField("Shipper Code 2", 10)>
        Public Property Shipper2 As String

        <DataMember, DTOField("Shipper Code 3", 10)>
        Public Property Shipper3 As String

        <DataMember, DTOField("Partial Release Of Orders", 10)>
        Public Property PartialReleaseOfOrders As String

        ''' <summary>
        ''' Interest rate and administration fee are held as strings, so any arithmetic on them
        ''' needs parsing first, and a blank or non-numeric value must be handled at that point.
        ''' </summary>
        <DataMember, DTOField("Interest Rate", 20)>
        Public Property InterestRate As String

        <DataMember, DTOField("Administration Fee", 20)>
        Public Property AdministrationFee As String

        ''' <summary>
        ''' VatState is labelled Registration State, so the label and the property name do not
        ''' match.
        ''' </summary>
        <DataMember, DTOField("Registration State", 3)>
        Public Property VatState As String

        <DataMember, DTOField("EC VAT Registration Number", 15)>
        Public Property ECVatReg As String

        ''' <summary>
        ''' With no DataMember attribute, DataContractSerializer leaves this property out, because a
        ''' DataContract class serializes only marked members; it also has no DTOField label.
        ''' </summary>
        Public Property ExportIndicator As String


        #End Region


    End Class

End Namespace
