' Names DTO binding modes: None is 0, five base modes are distinct powers of two, and each later
' name reuses one of those six values.
Namespace Data
    Public Enum DTOBindingMode
        [None] = 0
        OneWay = 1
        OneWayToSource = 2
        TwoWay = 4

        InActive = 8
        IsMissing = 16

        ' Other names the bindings use for the same modes.
        ReadWrite = TwoWay
        All = TwoWay
        KeyField = TwoWay
        DBToDTO = OneWay
        [Static] = OneWay
        DTOToOptionalDB = OneWayToSource
        InsertOnly = InActive
        [ReadOnly] = IsMissing
        Excluded = IsMissing
        Ignored = IsMissing
    End Enum
End Namespace
