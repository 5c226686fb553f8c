''' <summary>
''' Values are implicitly 0, 1 and 2; reordering changes stored numbers.
''' </summary>
Public Enum EnumLineType

    Product
    SpecialMaterial
    Comment


End Enum
