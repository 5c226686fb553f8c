' Provides a shared, warning-capable check that an analysis code on a stock record exists as a
' product group via StkpgDAO. Subclasses supply the code through GetCode and a one-letter Postfix.
' The base builds the message parameters and the validated property name from those two values.
#Region " Imports "

Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.API.Common.Validation

#End Region

Public MustInherit Class ProductGroupValidatorBase
    Inherits MasterDTOWarningValidatorBase(Of StockDTO)

#Region " Property StkpgDAO "

    ''' <summary>
    ''' The DAO must be set before validating any record whose code is non-blank.
    ''' </summary>
    Private _StkpgDAO As IStkpgDAO

    Public Property StkpgDAO() As IStkpgDAO
        Get
            Return _StkpgDAO
        End Get
        Set(ByVal value As IStkpgDAO)
            _StkpgDAO = value
        End Set
    End Property

#End Region

    Protected Overrides Function InternalValidate(stockDTO As StockDTO) As Boolean
        ' The parameters are set on every call, even when the check passes, for example {"A",
        ' "PG1"}. They hold the postfix and the raw code.
        MessageParameters = New List(Of String)(New String() {Postfix, GetCode(stockDTO)})
        ' A blank code passes. An unknown code fails only if IgnoreWarning for the
        ' InvalidProductGroup key returns False; otherwise the record still passes.
        If Not String.IsNullOrWhiteSpace(GetCode(stockDTO)) AndAlso StkpgDAO.GetData(GetCode(stockDTO)) Is Nothing AndAlso Not IgnoreWarning(stockDTO, "ProductGroupValidatorException.InvalidProductGroup") Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' A new list is built on each call from Postfix, for example "AnalysisA". Subclasses whose
    ''' code sits elsewhere override this.
    ''' </summary>
    Protected Overrides ReadOnly Property PropertiesValidated() As List(Of String)
        Get
            Return New List(Of String) From {"Analysis" & Postfix}
        End Get
    End Property

    Protected MustOverride Function GetCode(stockDTO As StockDTO) As String

    Protected MustOverride ReadOnly Property Postfix() As String
End Class
