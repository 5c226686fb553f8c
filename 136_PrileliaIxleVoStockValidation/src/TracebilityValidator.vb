' Checks the batch traceability flag of a stock record and sets it to "N" when it is blank. A
' non-blank value must be "F", "N" or "B" once trailing spaces are removed.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Distribution.Types.ST

Public Class TracebilityValidator
    Inherits MasterDTOValidatorBase(Of StockDTO)

    Private _PropertiesValidated As List(Of String) = {"BatchTraceability"}.ToList()
#Region "Public Methods"

#End Region

#Region "Private Methods"
    Protected Overrides Function InternalValidate(ByVal objectToValidate As StockDTO) As Boolean
        Try
            Dim result As Boolean = True

            ' Null, empty and whitespace-only values count as blank. They get the default and
            ' pass.
            If String.IsNullOrWhiteSpace(objectToValidate.BatchTraceability) Then
                'Default Value
                objectToValidate.BatchTraceability = "N"
            Else
                ' Only trailing spaces are trimmed, so "F  " is accepted while " F" is rejected.
                ' The stored value itself is left untrimmed.
                If objectToValidate.BatchTraceability.TrimEnd <> "F" _
                    AndAlso objectToValidate.BatchTraceability.TrimEnd <> "N" _
                    AndAlso objectToValidate.BatchTraceability.TrimEnd <> "B" Then
                    AddMessage("TracebilityValidatorException.InvalidTracebility")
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
