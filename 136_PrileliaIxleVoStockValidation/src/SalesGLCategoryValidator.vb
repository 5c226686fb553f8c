#Region " Imports "

Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Distribution.Common.Data.Sales
#End Region

''' <summary>
''' Stock validator on the master DTO validator base: it names NominalKey as its validated property
''' and returns True for each StockDTO it is given. It also exposes an IOPCosmDAO, which is settable
''' from outside.
''' </summary>
Public Class SalesGLCategoryValidator
	Inherits MasterDTOValidatorBase(Of StockDTO)

	''' <summary>
	''' Accepts every record; NominalKey is listed as validated, but no condition on it is
	''' tested here.
	''' </summary>
	Protected Overrides Function InternalValidate(stockDTO As StockDTO) As Boolean

		Try

			Return True

		Catch ex As Exception

			' A bare Throw rethrows the same exception and keeps its original stack trace.
			Throw

		End Try
	End Function

	Private _PropertiesValidated As List(Of String) = New List(Of String) From {"NominalKey"}

	Protected Overrides ReadOnly Property PropertiesValidated() As List(Of String)
		Get
			' The same list instance is returned on every call, so a caller that changes it
			' changes this validator's list.
			Return _PropertiesValidated
		End Get
	End Property

	Private _OPCosmDAO As IOPCosmDAO

	Public Property OPCosmDAO() As IOPCosmDAO
		Get
			Return _OPCosmDAO
		End Get
		Set(ByVal value As IOPCosmDAO)
			_OPCosmDAO = value
		End Set
	End Property

End Class
