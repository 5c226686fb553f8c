''' <summary>
''' Marks the holder of the licence services that the licence screens use (LicenceSupport).
''' </summary>
Public Interface ILicenceSupport
End Interface
