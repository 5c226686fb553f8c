Namespace Attributes
    ''' <summary>
    ''' The values are powers of two, so they can be combined. For example, ChildList Or Parent is
    ''' 6.
    ''' </summary>
    Public Enum SpecialProperties
        MandatoryData = 1
        ChildList = 2
        Parent = 4
        ComplexType = 8
        [Array] = 16
        IsReadOnly = 32
        NotDBField = 64
        SimpleSubList = 128
    End Enum
End Namespace
