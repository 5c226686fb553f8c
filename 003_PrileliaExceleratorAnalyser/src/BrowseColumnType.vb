''' <summary>
''' The kind of value of a column of the transactions grid.
''' </summary>
Public Enum BrowseColumnType
    BrowseColumnString
    BroseColumnDate
    BrowseColumnDouble
End Enum
