Public Interface IArraySizeConfiguration

    ''' <summary>
    ''' With Save, for example, an arrayLength of 10 must hold nine items plus a terminator.
    ''' </summary>
    Function GetArraySize(ByVal key As String, ByVal defaultValue As Integer) As Integer

    ''' <summary>
    ''' Tests the array length and updates the configuration if needed.
    ''' </summary>
    ''' <param name="arrayLength">The array length. We want to be able to handle an array of size (arrayLength - 1). This allows for a null terminated array.</param>
    ''' <returns>True if the configuration is updated.</returns>
    Function Save(arrayLength As Integer) As Boolean

End Interface
