Imports Prilelia.API.Types.Core
Imports Prilelia.API.Types.Licence

Public Class Sage200LicenceCheck
    Implements ILicenceCheck
    Private Const DefaultLicMethod = "A"


    ''' <summary>
    ''' Created on the first summary request and then reused. It is typed as the base store but
    ''' holds the separately named file store.
    ''' </summary>
    Private _licenceStore As StandardFileLicenceStore
    Public Function GetLicenceSummary(productCode As String) As LicenceDataDTO Implements ILicenceCheck.GetLicenceSummary
        ' Method A is always used, so machine identity comes from the BIOS UUID and the system
        ' volume serial.
        Dim licenceHolder As New LicenceHolder(SystemIdentifierMethod.GetSystemIdentifierMethod(DefaultLicMethod))
        If(_licenceStore Is Nothing) Then
            _licenceStore = New Sage200FileLicenceStore()
        End If

        ' Loads the licence file into the holder. If the file cannot be loaded, it is first
        ' created from the holder.
        _licenceStore.GetLicence(licenceHolder)
        Return licenceHolder.GetLicenceInformation(productCode)
    End Function

    Public ReadOnly Property LicenceType As Prilelia.API.Types.Licence.LicenceType Implements Prilelia.API.Types.Core.ILicenceCheck.LicenceType
        Get
        End Get
    End Property
End Class
