' Checks an item's VAT register code against the register records when the DA0370 project option
' is on. It copies the register's type and normal register onto the item and accepts only type
' "N". The lookup result is kept in Ceregsd on the validator instance, and CERegsdDAO must be
' assigned before Validate runs.
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Types.SystemOptions
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Common.Data.CE

Namespace Validation.FinancialTransaction.Item

    Public Class VATRegisterValidator
        Inherits ItemValidator

        Protected Overrides Function Validate(ByVal objectToValidate As IFinancialTransItem) As Boolean
            ' With the option off or no register code, the item passes without a lookup.
            If ProjectConfig.DA0370 AndAlso Not String.IsNullOrWhiteSpace(objectToValidate.VatRegister) Then
                Ceregsd = CERegsdDAO.GetData(objectToValidate.VatRegister)
                If Ceregsd Is Nothing Then
                    AddMessage("InvalidVATRegister")
                    Return False
                Else
                    objectToValidate.RegisterType = Ceregsd.RegisterType
                    objectToValidate.NormalRegister = Ceregsd.NormalRegister
                    Return ValidateRegisterType(objectToValidate)
                End If
            End If

            Return True
        End Function

        Protected Overridable Function ValidateRegisterType(ByVal objectToValidate As IFinancialTransItem)
            ' Runs after Validate has copied RegisterType from the record, so it checks the stored
            ' register's type.
            If objectToValidate.RegisterType <> "N" Then
                AddMessage("InvalidRegisterType", "RegisterType")
                Return False

            End If
            Return True
        End Function

        Public Property CERegsdDAO() As ICERegsdDAO

        Protected Overrides ReadOnly Property BaseProperties() As String()
            Get
                Return AppendedProperties(MyBase.BaseProperties, "VatRegister")
            End Get
        End Property

        Protected Property Ceregsd() As Types.CE.CeregsdDTO

    End Class
End Namespace
