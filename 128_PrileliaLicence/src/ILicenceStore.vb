Imports com.softwarekey.Client.Licensing

''' <summary>
''' Loads and saves a licence object and reports which kind of store backs it.
''' </summary>
Public Interface ILicenceStore
    Sub GetLicence(licence As WritableLicense)
    Sub SaveLicence(licence As WritableLicense)
    ReadOnly Property LicenceStoreType As LicenceStoreType
End Interface
