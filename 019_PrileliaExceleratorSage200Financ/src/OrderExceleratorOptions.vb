' Groups the option keys as string constants so each key's text is written only once.
Namespace Prilelia.Excelerator.Sage200.Finance
Public Module OrderExceleratorOptions
    ''' <summary>
    ''' The key text differs from the constant name, so any lookup must use the value.
    ''' </summary>
    Public Const IgnoreCompleteOrdersOption = "DownloadIgnoreCompleteOrders"
    Public Const IgnoreZeroValueLineOption = "IgnoreZeroValueLine"
    Public Const DeleteExistingLinesOption = "DeleteExistingLines"
    Public Const IgnoreWithoutDetailsOption = "IgnoreWithoutDetails"
End Module
End Namespace
