' Names seven kinds of override, numbered upward from one.
Namespace Attributes
    Public Enum OverrideType
        IsMandatory = 1
        IsReadOnly
        IsCompanyProperty
        IsHidden
        NotNullable
        FixedLength
        SystemNumber
    End Enum
End Namespace
