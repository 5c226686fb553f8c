' Bundles the four stores a licence manager works with behind one object: user info, licences, log
' text and a read-only registration code. The constructor rejects any Nothing store, so every
' property returns a non-null instance from then on. Each property hands back the exact reference
' that was passed in.
Imports Prilelia.Lic.Api.Common.Storage
Imports Prilelia.Lic.Api.Common.LicenceManager
Imports Prilelia.Licence.Online.Types

Namespace NonEnterprise.LicenceManager
    Public Class LicManagerStore : Implements ILicManagerStore


#Region "Constructor"

        ''' <summary>
        ''' The checks run in parameter order, so when several arguments are Nothing the exception
        ''' names the first one, for example userStore.
        ''' </summary>
        Sub New(userStore As IStore(Of UserInfo), licenceStore As ILicenceStore, logStore As IStore(Of String), regCodeStore As IGetStore(Of String))
            If userStore Is Nothing Then Throw New ArgumentNullException("userStore")
            If licenceStore Is Nothing Then Throw New ArgumentNullException("licenceStore")
            If logStore Is Nothing Then Throw New ArgumentNullException("logStore")
            If regCodeStore Is Nothing Then Throw New ArgumentNullException("regCodeStore")
            Me._UserStore = userStore
            Me._LicenceStore = licenceStore
            Me._LogStore = logStore
            Me._RegCodeStore = regCodeStore
        End Sub

#End Region

#Region "Fields"

        ''' <summary>
        ''' Only the constructor assigns these fields, so each keeps its first value for the
        ''' object's lifetime.
        ''' </summary>
        Private _UserStore As IStore(Of UserInfo)

        Private _LicenceStore As ILicenceStore

        Private _LogStore As IStore(Of String)

        Private _RegCodeStore As IGetStore(Of String)

#End Region

#Region "Implementations"

        Public ReadOnly Property UserStore As IStore(Of UserInfo) Implements ILicManagerStore.UserStore
            Get
                Return _UserStore
            End Get
        End Property

        Public ReadOnly Property LicenceStore As ILicenceStore Implements ILicManagerStore.LicenceStore
            Get
                Return _LicenceStore
            End Get
        End Property

        Public ReadOnly Property LogStore As IStore(Of String) Implements ILicManagerStore.LogStore
            Get
                Return _LogStore
            End Get
        End Property

        Public ReadOnly Property RegCodeStore As IGetStore(Of String) Implements ILicManagerStore.RegCodeStore
            Get
                Return _RegCodeStore
            End Get
        End Property

#End Region

    End Class
End Namespace
