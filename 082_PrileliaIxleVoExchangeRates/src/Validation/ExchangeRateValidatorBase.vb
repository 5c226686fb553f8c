' Shared base for the exchange-rate checks. It sets the message parameters to a single entry: the
' rate's source ID as text, or an empty string when it is Nothing.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Validation

    Public MustInherit Class ExchangeRateValidatorBase
        Inherits MasterDTOWarningValidatorBase(Of ExchangeRateDTO)

        Protected Overrides Sub SetMessageParameters(masterTableDTO As ExchangeRateDTO)
            Dim sourceID = If(masterTableDTO.SourceID Is Nothing, "", masterTableDTO.SourceID.ToString())

            MessageParameters = {
                sourceID
            }.ToList()

        End Sub
    End Class

End Namespace
