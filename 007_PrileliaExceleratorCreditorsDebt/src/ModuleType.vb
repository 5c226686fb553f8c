''' <summary>
''' Marks which ledger an Excelerator serves, and the debtors one returns DR.
''' </summary>
Public Enum ModuleType
    CR
    DR
End Enum
