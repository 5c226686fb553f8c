' Holds plain property bags made of auto-properties with no behaviour. There are two batch audit
' shapes with the same four string fields, analysis codes keyed by supplier, invoice and line, and
' an item extension record. None of these types carry DataContract or DataMember attributes.
Namespace PL

Public Class PLInvoiceAuditDTO

	Public Property BatchNo() As String
	Public Property BatchStatus() As String
	Public Property BatchType() As String
	Public Property Spare() As String


End Class

End Namespace

''' <summary>
''' This class and the ones after it are declared outside the Namespace PL block, so they sit in the
''' project's root namespace.
''' </summary>
Public Class PlAnalDTO

	Public Property Analysis1() As String
	Public Property Analysis2() As String
	Public Property Analysis3() As String
	Public Property Invoice() As String
	Public Property Line() As String
	Public Property Supplier() As String




End Class
Public Class PLBataudDTO
	Public Property BatchNo() As String
	Public Property Batchstat() As String
	Public Property Batchtype() As String
	Public Property Spare() As String

End Class
''' <summary>
''' Flattens the five numbered extra-field groups of DA0904ExtDTO into numbered properties. The
''' nullable dates and numbers keep "not set" distinct from a zero value.
''' </summary>
Public Class PLItemExtDTO
#Region " Properties "

	Public Property ExtraAnal01() As String
	Public Property ExtraAnal02() As String
	Public Property ExtraAnal03() As String
	Public Property ExtraAnal04() As String
	Public Property ExtraAnal05() As String
	Public Property ExtraDate01() As Date?
	Public Property ExtraDate02() As Date?
	Public Property ExtraDate03() As Date?
	Public Property ExtraDate04() As Date?
	Public Property ExtraDate05() As Date?
	Public Property ExtraDesc01() As String
	Public Property ExtraDesc02() As String
	Public Property ExtraDesc03() As String
	Public Property ExtraDesc04() As String
	Public Property ExtraDesc05() As String
	Public Property ExtraFlag01() As String
	Public Property ExtraFlag02() As String
	Public Property ExtraFlag03() As String
	Public Property ExtraFlag04() As String
	Public Property ExtraFlag05() As String
	Public Property ExtraNum01() As Double?
	Public Property ExtraNum02() As Double?
	Public Property ExtraNum03() As Double?
	Public Property ExtraNum04() As Double?
	Public Property ExtraNum05() As Double?
	Public Property InvoiceReceivedDate() As Date?
	Public Property Item() As String
	Public Property PaymentReference() As String
	Public Property Supplier() As String

#End Region

End Class
