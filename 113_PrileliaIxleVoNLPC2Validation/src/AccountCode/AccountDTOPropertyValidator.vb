' Adds no members, so every check it runs comes from MasterPropertyLengthValidator.
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Common.Validation.Account

Namespace AccountCode

    Public Class AccountDTOPropertyValidator
        Inherits MasterPropertyLengthValidator(Of AccountCodeDTO)

    End Class

End Namespace
