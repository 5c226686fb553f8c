' Display group names are held as compile-time string constants, and Friend scope limits them to
' this assembly.
Namespace Prilelia.Excelerator.Sage200.StockTransfers.GroupNames
    ''' <summary>
    ''' As a Module, its constants are shared and can be referenced without qualification wherever
    ''' this namespace is imported.
    ''' </summary>
    Module GroupNames
        Friend Const StockItem As String = "StockItem"
        Friend Const StockLocation As String = "StockLocation"
        Friend Const LocationBin As String = "LocationBin"
        Friend Const LocationLevels As String = "LocationLevels"
        Friend Const TransferredTo As String = "TransferredTo"
        Friend Const TransferredToBin As String = "TransferredToBin"
        Friend Const TransferredToLevels As String = "TransferredToLevels"
        Friend Const References As String = "References"
        Friend Const TraceableStock As String = "TraceableStock"
        Friend Const BatchTraceable As String = "BatchTraceable"
        Friend Const SerialTraceable As String = "SerialTraceable"
    End Module
End Namespace
