' Wraps one Sage.Accounting.Application behind ISageApplication, handling login, logout, company
' selection and lookups of the active user and the company list. Operations that touch Sage first
' call SessionContext.SetContext, and each successful connect ends with
' SessionContext.CacheContext, so a session context must be supplied before use. For major version
' 17 and above, connecting and the user details go through members looked up by reflection at run
' time. Older versions use the late-bound user name and password path. The company list is held in
' a shared field, so it is computed once for all instances.
Imports System.Reflection
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.API.Types.Models
Imports Prilelia.Sage200.Utility
Imports Prilelia.Sage200.Server.Types
Imports Sage.Accounting.Exceptions
Imports Sage.Common.Collections.Generic

Namespace Core

    Public Class SageApplication
        Implements ISageApplication

        ''' <summary>
        ''' Held as Object so older-version members such as ActiveUser and the two-argument Connect
        ''' bind late at run time. The typed Application property casts it back.
        ''' </summary>
        Private _application As Object
        Private _SessionContext As ISessionContext
        Private _Logger As Prilelia.Logging.ILog

        ''' <summary>
        ''' Shared by every instance: the first GetAvailableCompanies call fills it, and later
        ''' callers in any session receive that same list object.
        ''' </summary>
        Private Shared _availableCompanies As List(Of CompanyDetailDTO)

        Public Sub New()
            Me._application = New Sage.Accounting.Application()
        End Sub

        Public Property Application As Sage.Accounting.Application
            Get
                Return CType(Me._application, Sage.Accounting.Application)
            End Get
            Set(value As Sage.Accounting.Application)
                Me._application = value
            End Set
        End Property

        Public Sub New(sessionContext As ISessionContext, logger As Prilelia.Logging.ILog)
            ' The Sage application object is created before the argument check, so it exists even
            ' when the ArgumentNullException is thrown.
            Me.New()
            If sessionContext Is Nothing Then
                Throw New ArgumentNullException("sessionContext")
            End If
            Me.SessionContext = sessionContext
            Me.Logger = logger
        End Sub

#Region "ISageApplication Members"

        Public Overridable Function Connect(userName As String,
            password As String) As Boolean Implements ISageApplication.Connect
            ' For version 17 and above, the supplied credentials are not used and the
            ' parameterless connect runs instead.
            If Me.IsSage2013AndHigher() Then
                Return Me.Connect()
            End If

            Try
                ' If already connected as the same user, compared trimmed and case-insensitively
                ' (" admin" matches "ADMIN"), nothing reconnects and CacheContext is not called
                ' again.
                If Sage.Accounting.Application.IsConnected Then
                    If Me._application.ActiveUser.UserName.Trim() _
                            .ToUpper() = userName.Trim() _
                            .ToUpper() Then
                        Return True
                    End If
                End If

                Me.Logger.Debug("Start Connecting...")
                Me._application.Connect(userName,
                    password)
                Me.SessionContext.CacheContext()
                Me.Logger.Debug("Connected.")
                Return True
            Catch ex As Exception
                Me.Logger.Error("Connect Error",
                    ex)
                Throw
            End Try
        End Function

        Public Function Disconnect() As Boolean Implements ISageApplication.Disconnect
            Try
                Me.Logger.Debug("Disconnecting...")
                ' When not connected, nothing is done and True is still returned. The context is
                ' restored before disconnecting and cleared afterwards.
                If Me.SessionContext.IsConnected() Then
                    Me.SessionContext.SetContext()
                    Me.Application.Disconnect()
                    Me.SessionContext.Clear()

                    Me.Logger.Debug("Disconnected...")
                End If

                Return True
            Catch ex As Exception
                Me.Logger.Error("disconnect Error",
                    ex)
                Throw
            End Try
        End Function

        Public Function SetActiveCompany(companyName As String,
            password As String) As Boolean Implements ISageApplication.SetActiveCompany
            Try
                Me.SessionContext.SetContext()

                If String.IsNullOrEmpty(companyName) Then
                    Throw New Exception("Company name is required.")
                End If
            Catch ex As Exception
                Throw
            End Try

            ' Remembered so that a rejected company login can restore the previous company.
            Dim existingCompany = Me.Application.ActiveCompany

            Try
                Me.Logger.Debug("Setting Company:" & companyName)

                For Each cl As Sage.Accounting.Company In DirectCast(Me.Application.Companies, BindingArrayList(Of Object))
                Next

                ' The first company whose Name equals the request exactly, case included, receives
                ' the password and becomes active, and the method returns True at once.
                For Each company In Me.Application.Companies.Select(Function(listedCompany) CType(listedCompany, Sage.Accounting.Company)) _
                    .Where(Function(listedCompany) listedCompany.Name = companyName)
                    company.Password = password
                    Me.Application.ActiveCompany = company

                    Me.Logger.Debug("Company set:" & company.Name)

                    Return True
                Next

                ' Reached only when no company matched. The general handler below logs this
                ' exception and rethrows it.
                Throw New Exception(String.Format("Invalid company name'{0}'",
                    companyName))
            Catch ex As Ex10652Exception
                Me.Application.ActiveCompany = existingCompany
                Throw New Exception("Invalid user name or password")
            Catch ex As Exception
                ' An exception whose type is only named Ex10652Exception, without being the
                ' imported type, gets the same restore-and-replace handling.
                If ex.GetType() _
                    .Name = "Ex10652Exception" Then
                    Me.Application.ActiveCompany = existingCompany
                    Throw New Exception("Invalid user name or password")
                End If

                Me.Logger.Error("Set Active Company Error",
                    ex)
                Throw
            End Try
        End Function

        Public Function GetActiveCompanyName() As String Implements ISageApplication.GetActiveCompanyName
            Me.SessionContext.SetContext()
            Return Me.Application.ActiveCompany.Name
        End Function

#End Region

        Public Property SessionContext As ISessionContext
            Get
                Return _SessionContext
            End Get
            Set(value As ISessionContext)
                Me._SessionContext = value
            End Set
        End Property
        Public Property Logger As Prilelia.Logging.ILog
            Get
                Return _Logger
            End Get
            Set(value As Prilelia.Logging.ILog)
                Me._Logger = value
            End Set
        End Property
        Public Function Connect() As Boolean
            Try
                Me.Logger.Debug("Getting Connect method from Application")

                ' The empty type array restricts the lookup to a public instance Connect that
                ' takes no arguments, so overloads with parameters are not matched.
                Dim connectMethod = Me.Application.GetType() _
                    .GetMethod("Connect",
                        BindingFlags.Public Or BindingFlags.Instance,
                        Nothing,
                        New Type() {},
                        Nothing)

                If connectMethod Is Nothing Then
                    Me.Logger.Debug("Unable to find Connect method from Application")
                    Throw New Exception("Connect - Method not found")
                End If

                ' Exceptions raised inside Connect arrive wrapped in a TargetInvocationException,
                ' which the handler below logs and rethrows.
                connectMethod.Invoke(Me.Application,
                    Nothing)
                Me.SessionContext.CacheContext()

                Me.Logger.Debug("Connected to Sage 2013.")

                ' After each successful connect, logs the thread principal type, the company count
                ' and the active user name.
                Me.Logger.Info(System.Threading.Thread.CurrentPrincipal.GetType().FullName)
                Me.Logger.Info("Available companies: " & DirectCast(Me.Application.Companies, BindingArrayList(Of Object)).Count)
                Me.Logger.Info("Active user name: " & Me.ActiveUserName)

                Return True
            Catch ex As Exception
                Me.Logger.Error("Sage 2013 Connect Error",
                    ex)
                Throw
            End Try
        End Function

        Public Function IsSage2013AndHigher() As Boolean
            ' Reads the shared major version rather than the instance, so it can be checked before
            ' any connection exists.
            Return Sage.Accounting.Application.VersionMajor >= 17
        End Function

        ''' <summary>
        '''     Active user name
        ''' </summary>
        Public ReadOnly Property ActiveUserName As String
            Get
                If Me.IsSage2013AndHigher() Then
                    ' Looked up by name with both instance and static flags. If the property turns
                    ' out to be static, the instance argument is ignored.
                    Return CStr(GetType(Sage.Accounting.Application) _
                        .GetProperty("ActiveUserName",
                            BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static) _
                        .GetValue(Me._application,
                            Nothing))
                End If

                Return Me._application.ActiveUser.UserName
            End Get
        End Property

        ''' <summary>
        '''     Active user number
        ''' </summary>
        Public ReadOnly Property ActiveUserNumber As Integer
            Get
                ' Same reflective lookup as ActiveUserName, with the value converted to Integer.
                If Me.IsSage2013AndHigher() Then
                    Return CInt(GetType(Sage.Accounting.Application) _
                        .GetProperty("ActiveUserNumber",
                            BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static) _
                        .GetValue(Me._application,
                            Nothing))
                End If

                Return Me._application.ActiveUser.UserNumber
            End Get
        End Property

        ''' <summary>
        '''     Internal version as major edition version
        ''' </summary>
        Public ReadOnly Property SageVersion As Integer
            Get
                Return Sage.Accounting.Application.VersionMajor
            End Get
        End Property

        Public Function GetAvailableCompanies() As List(Of CompanyDetailDTO) Implements ISageApplication.GetAvailableCompanies
            ' Only the first call sets the context and converts the Companies collection. Later
            ' calls return the cached list without consulting Sage again.
            If _availableCompanies Is Nothing Then
                Me.SessionContext.SetContext()

                _availableCompanies = CType(Me._application.Companies, Sage.Accounting.SystemManager.Companies) _
                    .ConvertToCompanyList()
                Return _availableCompanies
            End If

            Return _availableCompanies
        End Function
    End Class
End Namespace
