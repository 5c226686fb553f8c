Imports com.softwarekey.Client.Licensing

Public Class StandardFileLicenceStore
    Implements ILicenceStore
    Private Const FileName = "Licence"

    ''' <summary>
    ''' If the file cannot be loaded, the holder's current state is written out and loaded again, so
    ''' a first run leaves a file on disk.
    ''' </summary>
    Public Sub GetLicence(licence As WritableLicense) Implements ILicenceStore.GetLicence
        ' The folder must exist before any load or write to a path inside it.
        If Not My.Computer.FileSystem.DirectoryExists(LicencePath) Then
            My.Computer.FileSystem.CreateDirectory(LicencePath)
        End If
        If Not licence.LoadFile(FullPath()) Then
            SaveLicence(licence)
            licence.LoadFile(FullPath())
        End If
    End Sub

    Protected ReadOnly Property LicencePath As String
        Get
            ' Every store shares one machine-wide folder under common application data, so all
            ' users on the machine see the same licence files.
            Return System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\Prilelia\Excelerator\"
        End Get
    End Property

    ''' <summary>
    ''' Subclasses change only the file name; the folder and .xml extension stay fixed, e.g.
    ''' ...\Prilelia\Excelerator\Licence.xml.
    ''' </summary>
    Protected Overridable Function FullPath() As String
        Return LicencePath & FileName & ".xml"
    End Function

    Public Sub SaveLicence(licence As WritableLicense) Implements ILicenceStore.SaveLicence
        ' Uses the same FullPath as loading, so a subclass override redirects saves too.
        licence.WriteLicenseFile(FullPath)
    End Sub

    Public ReadOnly Property LicenceStoreType As LicenceStoreType Implements ILicenceStore.LicenceStoreType
        Get
            Return LicenceStoreType.Standard
        End Get
    End Property
End Class
