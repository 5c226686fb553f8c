Imports Prilelia.Sage200.Finance.Server
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes

Namespace Trader

    ''' <summary>
    ''' Base for trader (customer or supplier) APIs. Calls use the same online/offline routing, with
    ''' derived classes supplying the lists that differ per ledger.
    ''' </summary>
    Public MustInherit Class TraderApi(Of TServerAPI As MasterServerAPI(Of TDTO), TDTO As TraderDTO)
        Inherits MasterAPI(Of TServerAPI, TDTO)
        Implements ITraderAPI

        ''' <summary>
        ''' Exposes the server API as ITraderServerAPI. The concrete TServerAPI must implement that
        ''' interface or this getter throws InvalidCastException at run time.
        ''' </summary>
        Protected ReadOnly Property TraderServerAPI As Server.Trader.ITraderServerAPI
            Get
                Return BusinessServerAPI
            End Get
        End Property


        ''' <summary>
        ''' Returns the server API's answer directly on every call. Unlike the list getters below,
        ''' it does not branch on IsSageOnline, carries no CacheResultByCompany attribute and is not
        ''' mapped to an ITraderAPI member, so callers reach it only through this class or its
        ''' derived types.
        ''' </summary>
        Public Function CanAmendStatus() As Boolean
            Return TraderServerAPI.CanStatusAmend()
        End Function

        ''' <summary>
        ''' Appends the outer message first, then each inner exception's message on its own line.
        ''' For example, "Save failed" wrapping "Timeout" gives two lines in that order.
        ''' </summary>
        Protected Sub BuildError(ByVal stringBuilder As System.Text.StringBuilder, ByVal ex As Exception)
            ' Each recursive call handles one level of the InnerException chain. A chain of three
            ' exceptions therefore yields three lines, and the recursion depth equals the chain
            ' length.
            If Not ex Is Nothing Then
                stringBuilder.AppendLine(ex.Message)
            End If
            ' Recursion stops at the first exception whose InnerException is Nothing, so the
            ' innermost message is always the last line appended.
            If Not ex.InnerException Is Nothing Then
                BuildError(stringBuilder, ex.InnerException)
            End If
        End Sub

        ''' <summary>
        ''' The getters from here down to GetActiveStatus share one pattern. IsSageOnline is read
        ''' afresh on each call. The online branch hands the server API object and a method name to
        ''' the portal, and the offline branch calls the server API in process. NameOf yields this
        ''' getter's own name, so renaming a getter here changes the name sent to the portal and
        ''' must be matched by the server method.
        ''' </summary>
        <CacheResultByCompany>
        Public Function GetAccountTypes() As List(Of CodeAndNameDTO) Implements ITraderAPI.GetAccountTypes
            Dim result As List(Of CodeAndNameDTO)

            If SageDetailsProvider.IsSageOnline Then
                ' Nothing is passed as the argument list because the server method takes no
                ' parameters.
                result = GetPortalObject.CallMethod(TraderServerAPI, NameOf(GetAccountTypes), Nothing)
            Else
                ' The offline branch calls the same method by name directly, so both branches name
                ' the same server operation.
                result = TraderServerAPI.GetAccountTypes()
            End If

            Return result
        End Function

        ''' <summary>
        ''' Same routing as GetAccountTypes; only the method name and the list returned differ.
        ''' </summary>
        <CacheResultByCompany>
        Public Function GetCostCentres() As List(Of CodeAndNameDTO) Implements ITraderAPI.GetCostCentres
            Dim result As List(Of CodeAndNameDTO)

            If SageDetailsProvider.IsSageOnline Then
                result = GetPortalObject.CallMethod(TraderServerAPI, NameOf(GetCostCentres), Nothing)
            Else
                result = TraderServerAPI.GetCostCentres()
            End If

            Return result
        End Function

        <CacheResultByCompany>
        Public Function GetCountries() As List(Of CodeAndNameDTO) Implements ITraderAPI.GetCountries
            Dim result As List(Of CodeAndNameDTO)

            If SageDetailsProvider.IsSageOnline Then
                result = GetPortalObject.CallMethod(TraderServerAPI, NameOf(GetCountries), Nothing)
            Else
                result = TraderServerAPI.GetCountries()
            End If

            Return result

        End Function

        ''' <summary>
        ''' The element type is BureauDTO rather than CodeAndNameDTO. Whatever the portal call
        ''' returns must convert to List(Of BureauDTO) for the assignment to succeed.
        ''' </summary>
        <CacheResultByCompany>
        Public Function GetCreditBureau() As List(Of BureauDTO) Implements ITraderAPI.GetCreditBureau
            Dim result As List(Of BureauDTO)

            If SageDetailsProvider.IsSageOnline Then
                result = GetPortalObject.CallMethod(TraderServerAPI, NameOf(GetCreditBureau), Nothing)
            Else
                result = TraderServerAPI.GetCreditBureau()
            End If

            Return result
        End Function

        ''' <summary>
        ''' Same routing as the other parameterless lists. The value is held in a List(Of
        ''' CodeAndNameDTO), like most of the getters here.
        ''' </summary>
        <CacheResultByCompany>
        Public Function GetCreditPosition() As List(Of CodeAndNameDTO) Implements ITraderAPI.GetCreditPosition
            Dim result As List(Of CodeAndNameDTO)

            If SageDetailsProvider.IsSageOnline Then
                result = GetPortalObject.CallMethod(TraderServerAPI, NameOf(GetCreditPosition), Nothing)
            Else
                result = TraderServerAPI.GetCreditPosition()
            End If

            Return result
        End Function

        <CacheResultByCompany>
        Public Function GetCurrencies() As List(Of CodeAndNameDTO) Implements ITraderAPI.GetCurrencies
            Dim result As List(Of CodeAndNameDTO)

            If SageDetailsProvider.IsSageOnline Then
                result = GetPortalObject.CallMethod(TraderServerAPI, NameOf(GetCurrencies), Nothing)
            Else
                result = TraderServerAPI.GetCurrencies()
            End If

            Return result
        End Function

        <CacheResultByCompany>
        Public Function GetDepartments() As List(Of CodeAndNameDTO) Implements ITraderAPI.GetDepartments
            Dim result As List(Of CodeAndNameDTO)

            If SageDetailsProvider.IsSageOnline Then
                result = GetPortalObject.CallMethod(TraderServerAPI, NameOf(GetDepartments), Nothing)
            Else
                result = TraderServerAPI.GetDepartments()
            End If

            Return result
        End Function

        ''' <summary>
        ''' The element type is NominalAccountBrowseDTO, so the portal result must convert to that
        ''' list type rather than to a code-and-name list.
        ''' </summary>
        <CacheResultByCompany>
        Public Function GetNominalCodes() As List(Of NominalAccountBrowseDTO) Implements ITraderAPI.GetNominalCodes
            Dim result As List(Of NominalAccountBrowseDTO)

            If SageDetailsProvider.IsSageOnline Then
                result = GetPortalObject.CallMethod(TraderServerAPI, NameOf(GetNominalCodes), Nothing)
            Else
                result = TraderServerAPI.GetNominalCodes()
            End If

            Return result
        End Function

        <CacheResultByCompany>
        Public Function GetOrderPriorities() As List(Of CodeAndNameDTO) Implements ITraderAPI.GetOrderPriorities
            Dim result As List(Of CodeAndNameDTO)

            If SageDetailsProvider.IsSageOnline Then
                result = GetPortalObject.CallMethod(TraderServerAPI, NameOf(GetOrderPriorities), Nothing)
            Else
                result = TraderServerAPI.GetOrderPriorities()
            End If

            Return result
        End Function

        ''' <summary>
        ''' Same routing as the other parameterless lists.
        ''' </summary>
        <CacheResultByCompany>
        Public Function GetPaymentTerms() As List(Of CodeAndNameDTO) Implements ITraderAPI.GetPaymentTerms
            Dim result As List(Of CodeAndNameDTO)

            If SageDetailsProvider.IsSageOnline Then
                result = GetPortalObject.CallMethod(TraderServerAPI, NameOf(GetPaymentTerms), Nothing)
            Else
                result = TraderServerAPI.GetPaymentTerms()
            End If

            Return result
        End Function

        <CacheResultByCompany>
        Public Function GetSalutations() As List(Of CodeAndNameDTO) Implements ITraderAPI.GetSalutations
            Dim result As List(Of CodeAndNameDTO)

            If SageDetailsProvider.IsSageOnline Then
                result = GetPortalObject.CallMethod(TraderServerAPI, NameOf(GetSalutations), Nothing)
            Else
                result = TraderServerAPI.GetSalutations()
            End If

            Return result

        End Function

        <CacheResultByCompany>
        Public Function GetAnalysisCodeLabels() As List(Of AnalysisCodeMappingDTO) Implements ITraderAPI.GetAnalysisCodeLabels
            Dim result As List(Of AnalysisCodeMappingDTO)

            If SageDetailsProvider.IsSageOnline Then
                ' This call passes BusinessServerAPI and no argument array, while the neighbouring
                ' getters pass TraderServerAPI and Nothing. TraderServerAPI returns
                ' BusinessServerAPI, so the same object reaches the portal either way.
                result = GetPortalObject.CallMethod(BusinessServerAPI, NameOf(GetAnalysisCodeLabels))
            Else
                ' Visual Basic allows a parameterless method to be called without parentheses, so
                ' this is the same as GetAnalysisCodeLabels().
                result = TraderServerAPI.GetAnalysisCodeLabels
            End If

            Return result
        End Function

        ''' <summary>
        ''' Same routing as the other parameterless lists. It supplies the status codes, not a
        ''' filter; filtering by status happens in GetTraders and GetTradersByFields.
        ''' </summary>
        <CacheResultByCompany>
        Public Function GetActiveStatus() As List(Of CodeAndNameDTO) Implements ITraderAPI.GetActiveStatus
            Dim result As List(Of CodeAndNameDTO)

            If SageDetailsProvider.IsSageOnline Then
                result = GetPortalObject.CallMethod(TraderServerAPI, NameOf(GetActiveStatus), Nothing)
            Else
                result = TraderServerAPI.GetActiveStatus()
            End If

            Return result
        End Function

        ''' <summary>
        ''' Derived ledger APIs supply analysis codes, roles, tax codes, the trader list and the
        ''' licence name.
        ''' </summary>
        Public MustOverride Function GetAnalysisCodes(index As Short) As List(Of CodeAndNameDTO) Implements ITraderAPI.GetAnalysisCodes
        ''' <summary>
        ''' This member and the other abstract members here satisfy ITraderAPI through the derived
        ''' class. As a result, each ledger can build these lists in its own way, with no shared
        ''' routing.
        ''' </summary>
        Public MustOverride Function GetRoles() As List(Of CodeAndNameDTO) Implements ITraderAPI.GetRoles
        Public MustOverride Function GetTaxCodes() As List(Of CodeAndNameDTO) Implements ITraderAPI.GetTaxCodes
        ''' <summary>
        ''' activeStatus is handed to the derived implementation unchanged. This class adds no
        ''' online or offline branching for this list.
        ''' </summary>
        Public MustOverride Function GetTraders(activeStatus As Boolean) As List(Of TraderForBrowseDTO) Implements ITraderAPI.GetTraders
        ''' <summary>
        ''' This member is Protected and not mapped to ITraderAPI, so only this class hierarchy can
        ''' call it.
        ''' </summary>
        Protected MustOverride Function GetLicenceName() As String

        ''' <summary>
        ''' Arguments go to the portal in the order activeStatus, fields, and must match the server
        ''' method's parameter order.
        ''' </summary>
        Public Function GetTradersByFields(activeStatus As Boolean, fields As IEnumerable(Of String)) As List(Of List(Of String)) Implements ITraderAPI.GetTradersByFields
            Dim result As List(Of List(Of String))

            ' Unlike the parameterless getters, this method is not marked CacheResultByCompany.
            ' Its result varies with activeStatus and fields.
            If SageDetailsProvider.IsSageOnline Then
                ' The result is a list of rows, each a list of strings.
                result = GetPortalObject.CallMethod(TraderServerAPI, NameOf(GetTradersByFields), New Object() {activeStatus, fields})
            Else
                ' The offline call passes the same two arguments in the same order as the portal
                ' array. Both branches therefore ask for the same rows and columns.
                result = TraderServerAPI.GetTradersByFields(activeStatus, fields)
            End If

            ' Whichever branch ran, its list is returned as it was received, with no reshaping or
            ' null check here.
            Return result
        End Function

    End Class

End Namespace
