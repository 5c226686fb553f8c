' Sizing units for a data grid: default, auto, star and pixel.
Namespace MetaData
    Public Enum DataGridUnitType
        DefaultType = 0
        Auto = 1
        Star = 2
        Pixel = 3
    End Enum
End Namespace
