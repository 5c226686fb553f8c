Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Common.SageConfiguration
Imports Prilelia.IxleVo.Common.Cache
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.API.Types.Licence
Imports Prilelia.API.Framework.Exceptions

''' <summary>
''' Applies the selected company connection to the shared provider and checks the licence once per
''' instance.
''' </summary>
Public Class StandardAuthenticationBase

    Public Property ConfigurationProvider As IConfigurationProvider
    Public Property SageDbProvider As SageDBProvider
    Public Property SageCompanyCacheController As ISageCompanyCacheController
    Private _lastConnectionString As String

    ''' <summary>
    ''' Raised on every OpenConnection, even when the connection string is unchanged.
    ''' </summary>
    Public Event ConnectionStringSelected(ByVal connectionString As String)

    Private _saveError As LicenceDataDTO
    ''' <summary>
    ''' Set only when the check completes without an exception; a thrown licence error leaves it
    ''' False, so the next call checks again.
    ''' </summary>
    Private _licenceChecked As Boolean

    Protected Overridable Sub OpenConnection()

        'Get the selected connection and apply it to our Spring connection
        'string metadata. This will cause Spring to create connections
        'to the currently selected database.
        'The Spring database control is dynamic - the connection details
        'applied below are dynamically used whenever a database action starts.

        'Because we have a multi-thread environment (with one user
        'interacting with Excelerator, and a listener on that same
        'interaction in another thread provided by Sage), it is theoretically
        'possible these calls are out of sync.

        'In order to prevent that, OpenConnection is called before any
        'API execution, and this handles apply the current connection
        'details whilst still in the main calling thread. Because the quailoer
        'API completes fully (due to its schedule request frequency),
        'we can rely on this "Set once, use many" approach without risk 
        'of a detail change.

        'In addition, this schedule invokation model ensures the volume
        'of data mapping operations (which occur regardless of how much
        'needs to be mapped) is minimised to a time when the users
        'generally are not using the system, to ensure coninuous
        'good performance.


        Dim connection As ISageConnection = ConfigurationProvider.GetConnection
        With SageDbProvider
            ' Throws InvalidCastException if the connection does not implement
            ' IDBConnectionDetails.
            Select Case CType(connection, IDBConnectionDetails).DatabaseType
                Case DatabaseTypeEnum.MSSQL
                    .TargetDbProvider = Spring.Data.Common.DbProviderFactory.GetDbProvider("System.Data.SqlClient")
                    ' Spring reports database errors with these codes as duplicate-key errors.
                    .TargetDbProvider.DbMetadata.ErrorCodes.DuplicateKeyCodes = New String() { _
                        CStr(544), _
                        CStr(2601), _
                        CStr(2627), _
                        CStr(8114), _
                        CStr(8115) _
                        }
                Case DatabaseTypeEnum.Oracle
                Case DatabaseTypeEnum.PostgreSQL
            End Select


            ' Cleared first so modules from a previous company never remain; modules with a blank
            ' prefix are skipped.
            .Modules.Clear()
            For Each config In connection.ModuleConfigList
                If Not String.IsNullOrWhiteSpace(config.ModulePrefix) Then
                    .Modules.Add(config)
                End If
            Next

            'If we're dealing with a new company ID, and one that is different to the last one
            'logged in, then we should clear all cached business objects.
            If Not _lastConnectionString = connection.ConnectionString Then
                SageCompanyCacheController.ClearAllSageCompanyCaches()
            End If

            .Schema = connection.SQLOwner

            .ConnectionString = connection.ConnectionString
        End With

        ' Updated only after the comparison above; setting it earlier would stop the caches being
        ' cleared when the company changes.
        _lastConnectionString = connection.ConnectionString

        'Raise the connection string changed event
        RaiseEvent ConnectionStringSelected(connection.ConnectionString)
    End Sub

    'Checks the licences applied to the API these advice's operate over.
    'If not valid, the underlying PrileliaLicenceException will be raised.
    Protected Overridable Sub CheckLicence(ByVal target As Object)

        If Not _licenceChecked Then

            'Try to extract an ILicencingAPI object. 
            Dim licencingAPI = TryCast(target, ILicencingAPI)

            If licencingAPI IsNot Nothing Then

                'If discovered, subscribe to the LicenceChecked event handler then check the licence.
                'All licencing API's should implement an interaction with the underlying Sage object
                'model to check those licences.
                'The supplied event handler allows us to catch the licence errors, so we may 
                're-throw the exception.
                AddHandler licencingAPI.LicenceChecked, AddressOf LicenceCheckedHandler
                Try
                    ' LicenceCheckedHandler fills _saveError during this call, and its LastError
                    ' becomes the exception message.
                    If Not licencingAPI.CheckLicence Then
                        'Only one licence error is tpically returned at any one time.
                        Throw New PrileliaLicenceException(_saveError.LastError)
                    End If
                Catch ex As Exception
                    Throw
                Finally
                    ' Always unsubscribed, even on failure, so repeated checks never stack
                    ' handlers on the same API.
                    RemoveHandler licencingAPI.LicenceChecked, AddressOf LicenceCheckedHandler
                End Try

            End If

            ' Also set when target lacks ILicencingAPI, so a later target is never checked by this
            ' instance.
            _licenceChecked = True

        End If

    End Sub

    Private Sub LicenceCheckedHandler(ByVal businessapi As IBusinessAPI, ByVal licencedatadto As LicenceDataDTO)
        ' Keeps only the latest result; each raise overwrites the previous one.
        _saveError = licencedatadto
    End Sub

End Class
