''' <summary>
''' Numbers come back as strings while MaximumValue is an Integer. GetNextNumber increments as
''' it returns, so each call uses up a number; call it only when a batch will really be created.
''' </summary>
Public Interface INextBatchNumber
    ''' <summary>
    ''' The variation of the prefix (e.g. NL for NL1,NL2 etc)
    ''' </summary>

    ReadOnly Property Prefix As String

    ''' <summary>
    ''' Given a full batch number this will return the numeric 
    ''' number out
    ''' </summary>
    ''' <value>string</value>
    ''' <returns>Ongoing number for the batch number key</returns>
    Function NumFromFormatted(ByVal full As String) As String

    ''' <summary>
    ''' Get the next number for this batch key and increment the value
    ''' </summary>
    Function GetNextNumber() As String
    ''' <summary>
    ''' Does the batch number loop back around to ZZZZ if true
    ''' </summary>
    Property RetryOldNumbers() As Boolean
    ''' <summary>
    ''' the batchKey
    ''' </summary>
    Property AlphaNumSystemKey() As String
    ''' <summary>
    ''' Will be set to true if the range used is already at the maximum
    ''' e.g., for batches ZZZZZZZZZZ, will be true if 1) has not yet been called 
    ''' or 2) if the value of GetNextNumber() = ZZZZZZZZZZ. If false it simply
    ''' looks at the max value and number to check value and return false immediately
    ''' </summary>
    Property MaxValueReached() As Boolean
    ''' <summary>
    ''' Hold the maximum value possible
    ''' </summary>
    Property MaximumValue() As Integer
    Property SystemKeyDAO As Prilelia.IxleVo.Common.Types.Interfaces.ISystemKeyDAO
    ReadOnly Property AlphaNumericUsed As String
End Interface
