' Checks that a stock record's ReplenishCategory, when given, exists according to the injected
' ReplenishCategoryDAO. The whole check is skipped when SageConfig reports a Sage500Version of 6
' or lower.
#Region " Imports "

Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Common.Data.ST
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.API.Common.Validation

#End Region

Public Class ReplenishCategoryValidator
    Inherits MasterDTOValidatorBase(Of StockDTO)

Protected Overrides Function InternalValidate(stockDTO As StockDTO) As Boolean
Dim blnResult As Boolean
Dim blnIsValidate As Boolean = True

Try
' On these configured versions, the method returns True before any message parameter is set or any
' lookup is made.
If SageConfig.Sage500Version <= 6 Then
	Return True
End If

' The category is stored as the message parameter so the NotExist message can quote the value that
' was looked up.
MessageParameters = New List(Of String)(New String() {stockDTO.ReplenishCategory})

' The category is passed to Exist untrimmed. A blank category skips the lookup and passes.
If Not String.IsNullOrWhiteSpace(stockDTO.ReplenishCategory) AndAlso
	Not ReplenishCategoryDAO.Exist(stockDTO.ReplenishCategory) Then
	AddMessage("ReplenishCategoryValidatorException.NotExist")

	blnIsValidate = False
End If

blnResult = blnIsValidate
Catch ex As Exception

Throw
End Try

Return blnResult
End Function

Private _PropertiesValidated As List(Of String) = New List(Of String) From {"ReplenishCategory"}

Protected Overrides ReadOnly Property PropertiesValidated() As List(Of String)
Get
Return _PropertiesValidated
End Get
End Property

''' <summary>
''' The DAO must be assigned before a non-blank category is validated on later configured versions.
''' </summary>
Private _ReplenishCategoryDAO As IReplenishCategoryDAO

Public Property ReplenishCategoryDAO() As IReplenishCategoryDAO
Get
Return _ReplenishCategoryDAO
End Get
Set(ByVal value As IReplenishCategoryDAO)
_ReplenishCategoryDAO = value
End Set
End Property
End Class
