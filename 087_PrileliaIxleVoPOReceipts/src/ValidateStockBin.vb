' Declares a class whose one method takes a bin number by reference, so any change it makes would
' reach the caller.
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Framework
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Common.Data.PL
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account

Class ValidateStockBin

    Public Sub CheckBinFormat(ByRef binNo As String)

    End Sub

End Class
