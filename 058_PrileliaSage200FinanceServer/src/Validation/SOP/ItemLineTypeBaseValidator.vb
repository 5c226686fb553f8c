' Shared base for SOP line validators whose DTO is an OrderFreeTextDTO, supplying the tax code and
' nominal account steps that derived validators such as the free-text one call from ValidateLine.
' Data access objects are resolved by key from InstancesManager on first use and cached for the
' validator instance. PopulateTaxCode and SetNominalSpecification copy in both directions: missing
' DTO values are filled from the line or from defaults, and validated values are written onto the
' line. SetNominalSpecification calls the derived class's PopulateDefaultNominalCodes when the DTO
' names no nominal account at all.
Imports System.Collections.Generic
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
Imports Sage.Accounting
Imports Sage.Accounting.Common
Imports Sage.Accounting.Exceptions
Imports Sage.Accounting.SOP
Imports Sage.Accounting.TaxModule


Namespace Prilelia.Sage200.Finance.Server.Validation.SOP

    Public MustInherit Class ItemLineTypeBaseValidator(Of T As {OrderFreeTextDTO})
        Inherits LineBaseValidator(Of T)

        Private _salesOrderSdao As Prilelia.Sage200.Finance.Server.SOP.ISalesOrderSDAO
        Private _taxSdao As TaxCodesAndTypesSDAO
        Private _projectCodeSDAO As Prilelia.Sage200.Finance.Server.ProjectAccounting.IProjectCodeSDAO

        Private _projectItemSDAO As Prilelia.Sage200.Finance.Server.ProjectAccounting.IProjectItemSDAO

        ''' <summary>
        ''' Called by SetNominalSpecification only when account, cost centre and department are all
        ''' blank after NominalCode is split; implementations fill those three DTO fields.
        ''' </summary>
        Protected MustOverride Sub PopulateDefaultNominalCodes(ByVal salesOrderLine As T, ByVal sopLine As SOPOrderReturnLine, ByVal sopSetting As SOPSetting)

        Protected ReadOnly Property SalesOrderSDAO() As Prilelia.Sage200.Finance.Server.SOP.ISalesOrderSDAO
            Get
                If _salesOrderSdao Is Nothing Then
                    _salesOrderSdao =
                        InstancesManager.Resolve(Of Prilelia.Sage200.Finance.Server.SOP.ISalesOrderSDAO)(
                            "ISalesOrderSDAO")
                End If
                Return _salesOrderSdao
            End Get
        End Property

        Protected ReadOnly Property TaxAndTypeCodesSDAO() As TaxCodesAndTypesSDAO
            Get
                If _taxSdao Is Nothing Then
                    _taxSdao = InstancesManager.Resolve(Of TaxCodesAndTypesSDAO)("TaxCodesAndTypesSDAO")
                End If
                Return _taxSdao
            End Get
        End Property

        Protected ReadOnly Property ProjectCodeSDAO() As Prilelia.Sage200.Finance.Server.ProjectAccounting.IProjectCodeSDAO
            Get
                If (_projectCodeSDAO Is Nothing) Then
                    _projectCodeSDAO =
                        InstancesManager.Resolve(Of Prilelia.Sage200.Finance.Server.ProjectAccounting.IProjectCodeSDAO)(
                            "IProjectCodeSDAO")
                End If
                Return _projectCodeSDAO
            End Get
        End Property

        Protected ReadOnly Property ProjectItemSDAO() As Prilelia.Sage200.Finance.Server.ProjectAccounting.IProjectItemSDAO
            Get
                If (_projectItemSDAO Is Nothing) Then
                    _projectItemSDAO =
                        InstancesManager.Resolve(Of Prilelia.Sage200.Finance.Server.ProjectAccounting.IProjectItemSDAO)(
                            "IProjectItemSDAO")
                End If
                Return _projectItemSDAO
            End Get
        End Property

        ''' <summary>
        ''' With neither a short code nor a name on the DTO, the line's current tax code is copied
        ''' back into the DTO and accepted. Otherwise GetTaxCode looks it up from the DTO. No match
        ''' adds InvalidDetailTaxCode with the short code, or with the name when no short code was
        ''' given. A TaxCodeMismatchException adds MissMatchDetailTaxNameAndCode with both values.
        ''' </summary>
        Protected Function PopulateTaxCode(ByVal sopLine As SOPOrderReturnLine, ByVal copyFrom As T) As Boolean
            If copyFrom.TaxCodeShort.HasValue = False AndAlso String.IsNullOrWhiteSpace(copyFrom.TaxCode) Then
                copyFrom.TaxCodeShort = sopLine.TaxCode.Code
                copyFrom.TaxCode = sopLine.TaxCode.Name
                Return True
            End If
            Try
                Dim foundTaxCode = TaxAndTypeCodesSDAO.GetTaxCode(copyFrom)
                If foundTaxCode Is Nothing Then
                    If copyFrom.TaxCodeShort.HasValue Then
                        Me.MessageParameters = New List(Of String)(New String() {copyFrom.TaxCodeShort.ToString()})
                    Else
                        Me.MessageParameters = New List(Of String)(New String() {copyFrom.TaxCode})
                    End If
                    Me.AddMessage("InvalidDetailTaxCode")
                    Return False
                Else
                    ' On success the line gets the found code and the DTO is rewritten with that
                    ' code's name and short code, so a DTO that gave only the short code leaves
                    ' with the matching name as well.
                    sopLine.TaxCode = foundTaxCode
                    copyFrom.TaxCode = foundTaxCode.Name
                    copyFrom.TaxCodeShort = CShort(foundTaxCode.Code)

                End If
            Catch tce As TaxCodeMismatchException
                Me.MessageParameters = New List(Of String)(New String() {copyFrom.TaxCodeShort.ToString(), copyFrom.TaxCode})
                Me.AddMessage("MissMatchDetailTaxNameAndCode")
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Order matters here. NominalCode is split first, and defaults are filled only when all
        ''' three parts are still blank. The amend check then compares the final DTO values with the
        ''' line. With the ledger setting AmendNominalCodes off, any difference from the line's
        ''' current account, cost centre or department adds
        ''' NominalSpecificationModificationNotAllowed.
        ''' </summary>
        Protected Function SetNominalSpecification(ByVal salesOrderLine As T, ByVal sopLine As SOPOrderReturnLine) As Boolean
            If Not SplitNominalCode(salesOrderLine.NominalAccountDTO) Then
                Return False
            End If
            Dim sopSetting As SOPSetting = sopLine.SOPLedger.Setting
            If String.IsNullOrWhiteSpace(salesOrderLine.NominalAccountDTO.AccountReference) AndAlso
               String.IsNullOrWhiteSpace(salesOrderLine.NominalAccountDTO.CostCentre) AndAlso
               String.IsNullOrWhiteSpace(salesOrderLine.NominalAccountDTO.Department) Then
                PopulateDefaultNominalCodes(salesOrderLine, sopLine, sopSetting)
            End If

            Dim nominal As FinancialNominalAccountDTO = salesOrderLine.NominalAccountDTO
            If sopSetting.AmendNominalCodes = False Then
                If (Not (sopLine.NominalAccountRef = nominal.AccountReference)) OrElse
                   (Not (sopLine.NominalCostCentre = nominal.CostCentre)) OrElse
                   (Not (sopLine.NominalDepartment = nominal.Department)) Then
                    Me.MessageParameters =
                        New List(Of String)
                    Me.AddMessage("NominalSpecificationModificationNotAllowed")
                    Return False
                End If
            End If

            ' Null cost centre and department become empty strings before the match check and
            ' before they reach the factory.
            If nominal.CostCentre Is Nothing Then nominal.CostCentre = String.Empty
            If nominal.Department Is Nothing Then nominal.Department = String.Empty
            ' When the line already carries a specification with the same three parts, it is left
            ' in place and no new one is created.
            If sopLine.NominalSpecification IsNot Nothing AndAlso (sopLine.NominalAccountRef = nominal.AccountReference) AndAlso
               (sopLine.NominalCostCentre = nominal.CostCentre) AndAlso (sopLine.NominalDepartment = nominal.Department) Then
                Return True
            End If

            Dim nominalSpecification As NominalSpecification =
                    NominalSpecificationFactory.Factory.CreateNew(
                        nominal.AccountReference, nominal.CostCentre, nominal.Department)
            ' The allowable warning is registered for the line before the new specification is
            ' assigned.
            Application.AllowableWarnings.Add(sopLine, GetType(Ex20239Exception))
            sopLine.NominalSpecification = nominalSpecification
            nominal = Nothing

            Return True
        End Function

        ''' <summary>
        ''' Overwrites all three DTO nominal fields with the customer's defaults, read from the
        ''' order's SageObject cast to SOPOrderReturn.
        ''' </summary>
        Protected Sub PopulateCustomerDefaultNominalCodes(ByVal salesOrderLine As T, ByVal sopLine As SOPOrderReturnLine)
            salesOrderLine.NominalAccountDTO.AccountReference = CType(salesOrderLine.OrderDTO.SageObject, SOPOrderReturn).Customer.DefaultNominalAccountNumber
            salesOrderLine.NominalAccountDTO.CostCentre = CType(salesOrderLine.OrderDTO.SageObject, SOPOrderReturn).Customer.DefaultNominalCostCentre
            salesOrderLine.NominalAccountDTO.Department = CType(salesOrderLine.OrderDTO.SageObject, SOPOrderReturn).Customer.DefaultNominalDepartment
        End Sub

        ''' <summary>
        ''' A blank NominalCode leaves the separate fields as they were. Otherwise it must split
        ''' into exactly three parts on the separator. "4000-AB-01" gives account 4000, cost centre
        ''' AB and department 01, and "4000--01" gives an empty cost centre. "4000-AB" or
        ''' "4000-AB-01-X" adds a Generic message and returns False. A successful split overwrites
        ''' any account, cost centre or department already on the DTO.
        ''' </summary>
        Private Function SplitNominalCode(dto As FinancialNominalAccountDTO, Optional seperator As Char = "-"c) As Boolean
            If String.IsNullOrWhiteSpace(dto.NominalCode) Then
                Return True
            End If

            Dim nominalarray() = dto.NominalCode.Split(seperator)
            If nominalarray.Count <> 3 Then
                Me.MessageParameters = New List(Of String)(New String() {$"Invalid nominal code value '{dto.NominalCode}'. Use 'Account Code-Cost Center-Department' format"})
                Me.AddMessage("Generic")
                Return False
            End If
            dto.AccountReference = nominalarray(0)
            dto.CostCentre = nominalarray(1)
            dto.Department = nominalarray(2)
            Return True
        End Function

    End Class

End Namespace
