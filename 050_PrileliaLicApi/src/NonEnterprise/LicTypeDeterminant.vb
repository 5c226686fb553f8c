Imports Prilelia.Lic.Api.Common.Storage
Imports Prilelia.Lic.Api.NonEnterprise.LicType
Imports Prilelia.Licence.Online.Types

Namespace NonEnterprise
''' <summary>
''' Determines from the UserInfo.xml file if it's a standard or terminal citrix licence.
''' It's not possible to determine 'Terminal User' from the activation.xml file, because there
''' is no TC user licence, it's all based on usage - if the current computer name is the same
''' as the Terminal related computer name that's written in the Activation.xml, it's a Terminal
''' User.
''' </summary>
Public Class LicTypeDeterminant
  Implements IGetStore(Of LicenceType)

  Private ReadOnly _uInfoStore As IGetStore(Of UserInfo)

  Public Sub New(uInfoStore As IGetStore(Of UserInfo))
    _uInfoStore = uInfoStore
  End Sub

  ''' <summary>
  ''' Only the IsTerminalCitrix flag of the stored user info decides the type; a false flag gives
  ''' Standard. If the store returns Nothing, reading the flag throws.
  ''' </summary>
  Public Function GetItem() As LicenceType Implements IGetStore(Of LicenceType).GetItem
    If _uInfoStore.GetItem().IsTerminalCitrix Then
      Return LicenceType.TerminalCitrix
    End If

    Return LicenceType.Standard
  End Function

  ''' <summary>
  ''' Applies the same rule as GetItem, but awaits the store so the caller is not blocked while it
  ''' reads.
  ''' </summary>
  Public Async Function GetItemAsync() As Task(Of LicenceType) Implements IGetStore(Of LicenceType).GetItemAsync
    Dim uInfo = Await _uInfoStore.GetItemAsync()
    If uInfo.IsTerminalCitrix Then Return LicenceType.TerminalCitrix
    Return LicenceType.Standard
  End Function

End Class
End Namespace
