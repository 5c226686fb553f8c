' Hooks exchange rates into the generic master-record existence check under the identifier
' ExchangeRateExists. The record passes only when IgnoreWarning allows that identifier for the
' record.
Imports Prilelia.IxleVo.Common.Validation.Master
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Validation

    Public Class ExchangeRateExists
        Inherits MasterRecordExistsValidator(Of ExchangeRateDTO)

        Protected Overrides Function CallIgnoreWarning(masterTableDTO As ExchangeRateDTO) As Boolean
            If Not IgnoreWarning(masterTableDTO, RecordExistsID) Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Left empty, so no message parameters are set for the existence message.
        ''' </summary>
        Protected Overrides Sub SetMessageParameters(masterTableDTO As ExchangeRateDTO)

        End Sub

        Protected Overrides ReadOnly Property RecordExistsID As String
            Get
                Return "ExchangeRateExists"
            End Get
        End Property

    End Class

End Namespace
