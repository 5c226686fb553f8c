Namespace Receipts
  ''' <summary>
  ''' Zero is the default, so an unset value drops the whole receipt.
  ''' </summary>
  Public Enum ePORBehaviourOnError
    ePORDropReceipt = 0 '  Drop the entire receipt if an error occurs
    ePORDropTransaction = 1 '  Drop the invalid transaction for an error
    ePORDropAllTransactions = 2 '  Drop all transactions if an error occurs
    ePORValidateOnly = 3 '  Validates Purchase Receipt
  End Enum
End Namespace
