' Gives each ledger's allocation API a common way to reach its server-side allocation logic. When
' Sage is online, calls go through the portal object by method name; otherwise the typed server
' API is called directly. Print sends bank codes to a report as the values of one key criterion
' and adds blank criteria for the ones each ledger lists as ignorable. Subclasses supply the typed
' server API, the ignorable criteria and the key criterion name.
Imports System.Collections.Generic
Imports Prilelia.Sage200.Finance.Server.LedgerInvoice.Allocation
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Helper
Imports Sage.Accounting.Reporting

Namespace LedgerInvoice.Allocation

    Public MustInherit Class LedgerAllocationAPI(Of TBank As BankAllocationBaseDTO, THeader As TraderAllocationDTO, TDetail As AllocationDetailDTO, TServerAPI As LedgerAllocationServerAPIBase)
        Inherits LedgerAllocationAPIBase(Of TServerAPI)
        Implements ILedgerAllocationAPI

        ''' <summary>
        ''' Supplied by each concrete ledger. It is the target of the portal call when online and of
        ''' the direct call otherwise.
        ''' </summary>
        Public MustOverride ReadOnly Property LedgerAllocationServerAPI As LedgerAllocationServerAPI(Of TBank, THeader, TDetail)

        Public Function GetBanks() As List(Of BankDTO) Implements ILedgerAllocationAPI.GetBanks
            If SageDetailsProvider.IsSageOnline Then
                ' The method name string must match a method on the server API. Nothing is passed
                ' because GetBanks takes no arguments.
                Return GetPortalObject().CallMethod(LedgerAllocationServerAPI, "GetBanks", Nothing)
            Else
                Return LedgerAllocationServerAPI.GetBanks()
            End If
        End Function

        ''' <summary>
        ''' Names of report criteria passed to ReportHelper.AddBlankCriterion during Print.
        ''' </summary>
        Public MustOverride ReadOnly Property IgnorableCriterias As List(Of String) Implements ILedgerAllocationAPI.IgnorableCriterias
        ''' <summary>
        ''' As an auto-property it returns Nothing unless a subclass overrides it. Print uses it as
        ''' the name of the criterion that holds the bank codes.
        ''' </summary>
        Public Overridable ReadOnly Property KeyCriteria As String Implements ILedgerAllocationAPI.KeyCriteria

        Public Overrides Function AutoAllocate(itemToAllocate As DTO.Base.Core.IMainBusinessObject) As DTO.Base.Core.IMainBusinessObject
            If SageDetailsProvider.IsSageOnline Then
                ' The portal call takes its arguments as an array, so the single item is wrapped
                ' in a one-element IMainBusinessObject array.
                Return GetPortalObject().CallMethod(LedgerAllocationServerAPI, "AutoAllocate", New DTO.Base.Core.IMainBusinessObject() {itemToAllocate})
            Else
                Return LedgerAllocationServerAPI.AutoAllocate(itemToAllocate)
            End If
        End Function

        Public Function Print(bankCodes As List(Of String), useLayout As String) As Boolean Implements ILedgerAllocationAPI.Print
            ' A null or empty list returns True without printing anything.
            If bankCodes Is Nothing OrElse bankCodes.Count() = 0 Then Return True

            Dim reports = New ReportHelper()
            Dim sageItems = New List(Of Object)()

            For Each bankCode In bankCodes
                sageItems.Add(bankCode)
            Next

            ' The callback builds the criterion values from the captured bankCodes, not from its
            ' sageItemsArray parameter. The Boolean result of PrintItems is returned unchanged.
            Return reports.PrintItems(sageItems, useLayout, Sub(criteria As Criteria, sageItemsArray As System.Collections.Generic.List(Of Object))
                                                                Dim iterationCriterion As Criterion

                                                                iterationCriterion = criteria.Add()
                                                                iterationCriterion.Name = KeyCriteria

                                                                Dim strBankCodes As New List(Of Object)
                                                                For Each bankCode In bankCodes
                                                                    strBankCodes.Add(bankCode)
                                                                Next

                                                                ' Values are passed as an Object array, one entry
                                                                ' per bank code, in the order given.
                                                                iterationCriterion.Values = strBankCodes.ToArray()

                                                                Dim criteriaToIgnore As List(Of String) = IgnorableCriterias
                                                                reports.AddBlankCriterion(criteria, criteriaToIgnore)
                                                            End Sub)
        End Function
    End Class

    ''' <summary>
    ''' Base for every ledger allocation API: it ties the API to its server type and requires a
    ''' licence name and an AutoAllocate implementation.
    ''' </summary>
    Public MustInherit Class LedgerAllocationAPIBase(Of TServerAPI As LedgerAllocationServerAPIBase)
        Inherits Prilelia.Sage200.Core.BusinessAPI(Of TServerAPI)
        Implements ILedgerAllocationAPIBase

        Protected MustOverride Function GetLicenceName() As String

        ''' <summary>
        ''' LedgerAllocationAPI overrides this with the online/offline dispatch used by its other
        ''' calls.
        ''' </summary>
        Public MustOverride Function AutoAllocate(itemToAllocate As DTO.Base.Core.IMainBusinessObject) As DTO.Base.Core.IMainBusinessObject Implements ILedgerAllocationAPIBase.AutoAllocate
    End Class

End Namespace
