Imports System.Collections.ObjectModel

Namespace Prilelia.Excelerator.MetaData
  ''' <summary>
  ''' Holds display groups keyed by their ID, so each can be looked up by its ID string or by
  ''' position.
  ''' </summary>
  Public Class ExcelDisplayGroupList
    Inherits KeyedCollection(Of String, ExcelDisplayGroup)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Duplicate IDs throw on Add.
    ''' </summary>
    Protected Overrides Function GetKeyForItem(item As ExcelDisplayGroup) As String
      Return item.ID
    End Function

  End Class
End Namespace
