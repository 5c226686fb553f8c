' Horizontal alignment values, with Left as zero, then Right and Center.
Namespace MetaData
    Public Enum HorizontalAlignment
        Left = 0
        Right = 1
        Center = 2
    End Enum
End Namespace
