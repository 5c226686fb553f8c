Namespace Configuration
    ''' <summary>
    ''' Base interface for objects that can copy
    ''' properties from another object
    ''' </summary>
    ''' <typeparam name="T">
    ''' Specific type of object that can be copied.
    ''' </typeparam>
    ''' <remarks></remarks>
    Public Interface ICopyFromAble(Of T)

        ''' <summary>
        ''' Copy properties from another object of the same type.
        ''' </summary>
        ''' <param name="source">Object to copy values from.</param>
        ''' <remarks></remarks>
        Sub CopyFrom(ByVal source As T)

    End Interface
End Namespace
