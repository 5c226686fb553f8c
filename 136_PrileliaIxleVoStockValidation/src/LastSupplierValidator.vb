' Checks that a stock record's LastSupplier, when filled in, names an existing supplier. The check
' goes through the injected PLSupplierDAO, and a blank supplier is accepted without a lookup.
#Region " Imports "

Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Data.PL
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.API.Common.Validation

#End Region

Public Class LastSupplierValidator
	Inherits MasterDTOValidatorBase(Of StockDTO)

	Protected Overrides Function InternalValidate(objectToValidate As StockDTO) As Boolean
           Dim blnResult As Boolean = True
           ' The supplier code is set as the message parameter before the check, so any failure
           ' message can quote the value as entered, trailing spaces included.
           MessageParameters = New List(Of String) From {objectToValidate.LastSupplier}

		' The code is trimmed at the end before the lookup, so "S001  " is looked up as "S001".
		If Not String.IsNullOrWhiteSpace(objectToValidate.LastSupplier) AndAlso _
		   Not PLSupplierDAO.Exists(objectToValidate.LastSupplier.TrimEnd) Then
			AddMessage("SupplierValidatorException.InvalidLastSupplier")

               blnResult = False
           End If

		Return blnResult
	End Function

	Private _PropertiesValidated As List(Of String) = New List(Of String) From {"LastSupplier"}

	Protected Overrides ReadOnly Property PropertiesValidated() As List(Of String)
		Get
			Return _PropertiesValidated
		End Get
	End Property

	''' <summary>
	''' This DAO must be assigned before a record with a non-blank LastSupplier is validated,
	''' because the lookup calls it directly.
	''' </summary>
	Private _PLSupplierDAO As ISupplierDAO

	Public Property PLSupplierDAO() As ISupplierDAO
		Get
			Return _PLSupplierDAO
		End Get
		Set(ByVal value As ISupplierDAO)
			_PLSupplierDAO = value
		End Set
	End Property
End Class
