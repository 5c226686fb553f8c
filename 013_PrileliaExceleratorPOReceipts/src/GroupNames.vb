' Holds the group keys that tie each worksheet field to its display group.
Imports Prilelia.Excelerator.MetaData

Public Module GroupNames

Public Transaction AS String = "transaction_group"
Public Receipt AS String = "receipt_group"
Public Detailline AS String = "detail_group"
End Module
