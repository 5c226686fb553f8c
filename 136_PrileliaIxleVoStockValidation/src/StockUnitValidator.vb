' Checks the unit code on a stock record. A blank code is not an error: it is replaced by the
' configuration value read under STUNITDEF. Any other code is looked up through the STUnitDDAO
' property, which must be set before validation runs.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Distribution.Types.ST

Public Class StockUnitValidator
    Inherits MasterDTOValidatorBase(Of StockDTO)

    Private _STUnitDDAO As ISTUnitDDAO
    Private _PropertiesValidated As List(Of String) = {"UnitCode"}.ToList()

#Region "Properties"
    Public Property STUnitDDAO() As ISTUnitDDAO
        Get
            Return _STUnitDDAO
        End Get
        Set(ByVal value As ISTUnitDDAO)
            _STUnitDDAO = value
        End Set
    End Property
#End Region

#Region "Public Methods"

#End Region

#Region "Private Methods"
    Protected Overrides Function InternalValidate(ByVal objectToValidate As StockDTO) As Boolean
        Try
            Dim result As Boolean = True
            ' The entered code becomes the message parameter before any check, so for a blank code
            ' it holds the blank value, not the default written below.
            MessageParameters = {objectToValidate.UnitCode}.ToList

            ' Null, empty and whitespace-only codes all take this branch, and result stays True.
            If String.IsNullOrWhiteSpace(objectToValidate.UnitCode) Then
                'Default Value
                objectToValidate.UnitCode = SageConfig.GetString("STUNITDEF")
            Else
                Dim objSTUnit As STUnitDDTO
                ' Only trailing spaces are removed before the lookup, so a code with leading
                ' spaces is looked up as entered.
                objSTUnit = STUnitDDAO.GetData(objectToValidate.UnitCode.TrimEnd())
                ' A lookup that returns Nothing means no unit matched the code, so validation
                ' fails.
                If objSTUnit Is Nothing Then
                    AddMessage("StockUnitValidatorException.InvalidStockUnit")
                    result = False
                End If
            End If

            Return result
        Catch ex As Exception
            Throw
        End Try
    End Function


    Protected Overrides ReadOnly Property PropertiesValidated() As List(Of String)
        Get
            Return _PropertiesValidated
        End Get
    End Property
#End Region
End Class
