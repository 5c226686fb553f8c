''' <summary>
''' Values are implicitly 0, 1 and 2; reordering changes stored numbers.
''' </summary>
Public Enum EnumLineType

    Product
    SpecialMaterial
    Comment
    ' The same line kinds (P, S, C) under the names the BOM code uses.
    ST = Product
    SM = SpecialMaterial
    Subassembly = SpecialMaterial
    Instruction = SpecialMaterial
    CM = Comment
    MarkerorRemark = Comment


End Enum
