''' <summary>
''' Read access to the ERP's system keys (policies). Values are read by key; the overloads with a
''' default return it when the key does not exist.
''' </summary>
Public Interface IPolicy
    Function Exists(systemKey As String) As Boolean
    Function GetString(key As String) As String
    Function GetString(key As String, defaultvalue As String) As String
    ''' <summary>
    ''' Reads key, or defaultKey when key does not exist.
    ''' </summary>
    Function GetStringDefaultToKey(key As String, defaultKey As String) As String
    Function GetBool(key As String) As Boolean
    Function GetBool(key As String, defaultvalue As Boolean) As Boolean
    Function GetShort(key As String) As Short
    Function GetShort(key As String, defaultvalue As Short) As Short
    Function GetDouble(key As String) As Double
    Function GetDouble(key As String, defaultvalue As Double) As Double
    Sub ClearCache()
End Interface
