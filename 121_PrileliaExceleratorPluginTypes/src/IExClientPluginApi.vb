''' <summary>
''' Passed in a list to IExClientPlugin.Run; its one method takes a non-generic IList of DTOs.
''' </summary>
Public Interface IExClientPluginApi

    Sub PopulateSpreadsheet(ByVal dtos As System.Collections.IList)
End Interface
