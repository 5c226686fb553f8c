Namespace Prilelia.Excelerator.Core

''' <summary>
''' Chosen form of serialization
''' </summary>
Public Enum SerializedFormat
    ''' <summary>
    ''' Binary is 0, so it is the value of any unset field of this type.
    ''' </summary>
    Binary = 0
    Document = 1

End Enum
End Namespace
