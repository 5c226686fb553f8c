' Declares two serializable records: a supplier account record that extends the shared account
' base with payment, personal, tax and bank details, and a system key/value record with a
' description. Each property carries a DTOFieldAttribute label, some with an extra number or a
' SpecialProperties flag, for other code to read. The supplier class is exchanged through WCF data
' contracts, while the key record is shaped for XML serialization.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base.Attributes

''' <summary>
''' Changing this namespace changes the serialized XML names, so clients built against the current
''' contract would stop matching.
''' </summary>
<DataContract([Namespace]:="http://www.prilelia.example/IxleVo")>
Public Class SupplierDTO
    Inherits Account.AccountBaseDTO

    <DataMember()>
    <DTOFieldAttribute("Payment Reference", 8)>
    Public Property PaymentReference As String

    <DataMember()>
    <DTOFieldAttribute("Supplier Category", 3)>
    Public Property SupplierCategory As String

    <DataMember()>
    <DTOFieldAttribute("Payment Type", 1)>
    Public Property PaymentType As String

    <DataMember()>
    <DTOFieldAttribute("Payment Category", 10)>
    Public Property PaymentCategory As String

    <DataMember()>
    <DTOFieldAttribute("Surname")>
    Public Property Surname As String

    <DataMember()>
    <DTOFieldAttribute("First Name")>
    Public Property Firstname As String

    <DataMember()>
    <DTOFieldAttribute("Date Of Birth")>
    Public Property DateOfBirth As Date?

    <DataMember()>
    <DTOFieldAttribute("Place Of Birth")>
    Public Property PlaceOfBirth As String

    <DataMember()>
    <DTOFieldAttribute("Tax ID")>
    Public Property TaxID As String

    <DataMember()>
    <DTOFieldAttribute("Retention Code", 3)>
    Public Property RetentionCode As String

    <DataMember()>
    <DTOFieldAttribute("Payment Indicator")>
    Public Property PayIndicator As String

    <DataMember()>
    <DTOFieldAttribute("Letter Code", 3)>
    Public Property LetterCode As String

    <DataMember()>
    <DTOFieldAttribute("Bank Branch No", 30)>
    Public Property BankBranch As String

    <DataMember()>
    <DTOFieldAttribute("Sort Code", 20)>
    Public Property SortCode As String

    <DataMember()>
    <DTOFieldAttribute("Bank Name", 30)>
    Public Property BankName As String

    ''' <summary>
    ''' This label is paired with SpecialProperties.PurchaseLedger rather than a number, and the
    ''' date is nullable so an absent value stays Nothing.
    ''' </summary>
    <DataMember()>
    <DTOFieldAttribute("Date Last Sale", SpecialProperties.PurchaseLedger)>
    Public Property DateLastSale As Date?

    <DataMember()>
    <DTOFieldAttribute("EDI Supplier", 1)>
    Public Property EDISupplier As String

    <DataMember()>
    <DTOFieldAttribute("Cit Supplier", 1)>
    Public Property CitSupplier As String

    <DataMember()>
    <DTOFieldAttribute("Tol Check")>
    Public Property TolCheck As String

    ''' <summary>
    ''' Company is serialized but has no DTOFieldAttribute, so it carries no label for code that
    ''' reads those attributes.
    ''' </summary>
    <DataMember>
    Public Property Company As String

End Class

Public Class SystemKeysDTO

    ''' <summary>
    ''' IsNullable:=False makes the XML serializer leave out a Nothing value instead of writing an
    ''' element marked nil.
    ''' </summary>
    <DTOFieldAttribute("SystemKey", 10), System.Xml.Serialization.XmlElement(IsNullable:=False)>
    Public Property SystemKey As String

    <DTOFieldAttribute("KeyValue", 30), System.Xml.Serialization.XmlElement(IsNullable:=False)>
    Public Property KeyValue As String

    <DTOFieldAttribute("Description", 50), System.Xml.Serialization.XmlElement(IsNullable:=False)>
    Public Property Description As String

End Class
