' Checks a cost centre's currency code first against the currency table and then against its
' stored record. For multi-element code structures it also checks the parent record, found by a
' prefix of the code. A blank currency skips every check. An existing multi-element cost centre
' can never change its currency, while a single-element one may change it only while it has no
' transactions.
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Common.Data.GL
Imports Prilelia.IxleVo.Common.Validation

Namespace CostCentre
    Public Class CurrencyValidator
        Inherits MasterDTOWarningValidatorBase(Of CostCentreDTO)

        Public Property CECurrencyDAO As ICECurrencyDAO
        Public Property CostCentreDAO As Finance.Common.Data.GL.ICostCentreDAO
        Public Property CostCentreNotDetailOnlyDAO As Finance.Common.Data.GL.ICostCentreDAO
        Public Property NLtranDAO As INLtranDAO
        Public Property CodeStructureProvider As CodeStructureProvider


        Private _PropertiesValidated As List(Of String) = New List(Of String) From {
            "CurrencyCode"
        }

        Protected Overrides Function InternalValidate(objectToValidate As CostCentreDTO) As Boolean
            Dim CodeStructureCostCentre As StructuredCode
            Dim oCC As CostCentreDTO
            Dim oAccount As CostCentreDTO

            CodeStructureCostCentre = CodeStructureProvider.GetCostCentre

            ' Code and currency are the default message parameters; the sub-header mismatch
            ' message is also given the parent's currency as an extra argument.
            MessageParameters = New List(Of String) From {objectToValidate.Code, objectToValidate.CurrencyCode}

            If Not String.IsNullOrWhiteSpace(objectToValidate.CurrencyCode) Then
                ' GetClosest returning Nothing means no matching currency was found, and the check
                ' fails before any cost-centre lookup is made.
                If CECurrencyDAO.GetClosest(objectToValidate.CurrencyCode) Is Nothing Then
                    AddMessage("CurrencyValidator.InvalidCurrency")
                    Return False
                Else
                    oCC = CostCentreDAO.GetData(objectToValidate.Code)
                    If CodeStructureCostCentre.ElementsUsed > 1 Then
                        ' The parent is looked up by a prefix of the code whose length is
                        ' ElementLengths(ElementsUsed - 1) minus one. For example, with
                        ' ElementsUsed of 3 and ElementLengths(2) equal to 6, the first five
                        ' characters are used.
                        oAccount = CostCentreNotDetailOnlyDAO.GetData(Left(objectToValidate.Code, CodeStructureCostCentre.ElementLengths(CodeStructureCostCentre.ElementsUsed - 1) - 1))
                        If Not String.IsNullOrWhiteSpace(objectToValidate.CurrencyCode) Then
                            ' A stored record may not switch currency at all. For a new record, a
                            ' parent that is found must have the same currency, and when no parent
                            ' is found the currency is accepted.
                            If oCC IsNot Nothing Then
                                If oCC.CurrencyCode <> objectToValidate.CurrencyCode Then
                                    AddMessage("CostCentreCurrencyValidator.CannotChangeCurrency")
                                    Return False
                                End If
                            ElseIf oAccount IsNot Nothing Then
                                If objectToValidate.CurrencyCode <> oAccount.CurrencyCode Then
                                    Me.AddMessage(objectToValidate, "CostCentreCurrencyValidator.CurrencyDifferentFromSubHeader", oAccount.CurrencyCode)
                                    Return False
                                End If
                            End If
                        Else
                            objectToValidate.CurrencyCode = oAccount.CurrencyCode
                        End If
                    ElseIf Not String.IsNullOrWhiteSpace(objectToValidate.CurrencyCode) Then
                        ' Passes when the record is new, when its currency is unchanged, or when
                        ' the code has no transactions; otherwise the change is refused.
                        If oCC Is Nothing OrElse oCC.CurrencyCode = objectToValidate.CurrencyCode OrElse NLtranDAO.CountTransactions(objectToValidate.Code) <= 0 Then
                        Else
                            AddMessage("CostCentreCurrencyValidator.CannotChangeCurrencyTrans")
                            Return False
                        End If
                    Else
                        objectToValidate.CurrencyCode = SageConfig.GetString("NLFORCURR")
                    End If
                End If
            End If

            Return True
        End Function

        Protected Overrides ReadOnly Property PropertiesValidated As System.Collections.Generic.List(Of String)
            Get
                Return Me._PropertiesValidated
            End Get
        End Property

    End Class
End Namespace
