' Checks the supersession field of a stock record, but only when it is filled in. The record fails
' if the trimmed value equals its own warehouse followed by its product, and also fails if no
' supersession date is present. Both checks run, so one record can add two messages.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Distribution.Types.ST

Public Class SupersessionValidator
    Inherits MasterDTOValidatorBase(Of StockDTO)

    Private _PropertiesValidated As List(Of String) = {"Supersession"}.ToList()
#Region "Public Methods"

#End Region

#Region "Private Methods"
    Protected Overrides Function InternalValidate(ByVal objectToValidate As StockDTO) As Boolean
        Try
            Dim result As Boolean = True
            If Not String.IsNullOrWhiteSpace(objectToValidate.Supersession) Then
                ' For example, warehouse "WH" and product "P1" make "WHP1". A supersession of
                ' "WHP1  " trims to that value and is rejected. Warehouse and product are joined
                ' untrimmed.
                If objectToValidate.Supersession.TrimEnd() = String.Concat(objectToValidate.Warehouse, objectToValidate.Product) Then
                    AddMessage("SupersessionValidatorException.InvalidSupersession")
                    result = False
                End If
                ' The date is required only when a supersession is given. A blank supersession
                ' skips this test.
                If Not objectToValidate.SupersessionDate.HasValue Then
                    AddMessage("SupersessionValidatorException.InvalidSupersessionDate")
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
