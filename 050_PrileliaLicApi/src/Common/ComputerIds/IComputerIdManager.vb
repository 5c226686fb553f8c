Namespace Common.ComputerIds

''' <summary>
''' Machine identity used for licensing. Keep GetComputerName and GetClientComputerName separate,
''' because in a terminal session they can name different machines.
''' </summary>
Public Interface IComputerIdManager

  ''' <summary>
  ''' Gets the current computer id tag
  ''' </summary>
  Function GetComputerId() As String

  ''' <summary>
  ''' Gets the standard computer name
  ''' </summary>
  Function GetComputerName() As String

  ''' <summary>
  ''' Gets the client context computer name. Commonly used for Terminal Citrix
  ''' </summary>
  Function GetClientComputerName() As String

End Interface

''' <summary>
''' GetOldClientComputerName may return Nothing, so callers must check before using it.
''' </summary>
Public Interface IOldComputerIdManager
''' <summary>
''' Gets the list of all shxnnn machine ids, for use with 2003 - 2013 products
''' </summary>
Function GetOldComputerIds() As List(Of String)

Function GetOldComputerIdsAsync() As Task(Of List(Of String))
''' <summary>
''' If using Terminal User mode, gets the current machine name, even if it's null
''' </summary>
Function GetOldClientComputerName() As String
''' <summary>
''' Obtains the computer id for Prilelia Pro 2014
''' </summary>
Function Get2014ComputerId() As String
End Interface
End Namespace
