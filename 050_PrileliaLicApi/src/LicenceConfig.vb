' Carries the library's settings as plain settable properties, including a computer id manager.
' The constructor sets only IgnoreSslErrors, to False, so the strings and the manager stay Nothing
' and WarningDays stays 0 until the caller assigns them.
Imports Prilelia.Lic.Api.Common.ComputerIds

Public Class LicenceConfig

  Public Sub New()
    IgnoreSslErrors = False
  End Sub

  Public Property LogFileName As String

  Public Property UserInfoFileName As String

  Public Property StorageFolder As String

  Public Property LicenceFileName As String

  Public Property ActivationDisplayTag As String

  Public Property EncryptedDisplayTag As String

  Public Property RegistrationDisplayTag As String

  Public Property EncryptionKey As String

  Public Property SignatureKey As String

  Public Property WarningDays As Integer

  Public Property OldComputerIdConfig As OldCidConfig

  Public Property LicenceServiceUrl As String

  Public Property IgnoreSslErrors As Boolean

  Public Property ComputerIdManager As IComputerIdManager

End Class
