' Checks an item's VAT register when the DA0370 project option is on and a register is given.
' VATRegisterValidatorNew loads the register through CERegsdDAO, copies its register type and
' normal register onto the item, and accepts only type N. FinanceVATRegisterValidatorNew also
' accepts P and C, and for those it re-reads the normal register to confirm that it exists. The
' derived check depends on the base call having stored the register in Ceregsd and having set
' ReadNormal through ValidateRegisterType, so the base must run first.
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Common.Data.CE
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.Item
Public Class VATRegisterValidatorNew
    Inherits ItemValidatorNew

    Private _CERegsdDAO As ICERegsdDAO
    ''' <summary>
    ''' Holds the register from the last lookup so that the subclass can read it after the base call
    ''' returns.
    ''' </summary>
    Private _Ceregsd As CeregsdDTO

    Public Property CERegsdDAO As ICERegsdDAO
        Get
            Return _CERegsdDAO
        End Get
        Set(ByVal value As ICERegsdDAO)
            _CERegsdDAO = value
        End Set
    End Property

    Protected Property Ceregsd As CeregsdDTO
        Get
            Return _Ceregsd
        End Get
        Set(ByVal value As CeregsdDTO)
            Me._Ceregsd = value
        End Set
    End Property

    Protected Overrides Function InternalValidate(ByVal objectToValidate As BusinessDTO) As Boolean
        Dim item As IFinancialTransItem = objectToValidate
        If (ProjectConfig.DA0370 AndAlso Not String.IsNullOrWhiteSpace(item.VatRegister)) Then
            Ceregsd = CERegsdDAO.GetData(item.VatRegister)
            If (Ceregsd Is Nothing) Then
                AddMessage("InvalidVATRegister", item.VatRegister)
                Return False
            End If
            item.RegisterType = Ceregsd.RegisterType
            item.NormalRegister = Ceregsd.NormalRegister
            ' The result comes from the overridable type check, which the subclass widens.
            Return ValidateRegisterType(item)
        Else
            Return True
        End If
    End Function

    Protected Overridable Function ValidateRegisterType(ByVal objectToValidate As IFinancialTransItem)
        Select Case objectToValidate.RegisterType
            Case "N"
                Return True
            Case Else
                AddMessage("InvalidRegisterType", objectToValidate.RegisterType)
                Return False
        End Select
    End Function
End Class

Public Class FinanceVATRegisterValidatorNew
    Inherits VATRegisterValidatorNew

    Private _ReadNormal As Boolean

    Protected Overrides Function InternalValidate(ByVal objectToValidate As BusinessDTO) As Boolean
        Dim item As IFinancialTransItem = objectToValidate
        ' The base call loads Ceregsd and sets ReadNormal; if it fails, this returns before either
        ' is read.
        If (Not MyBase.InternalValidate(item)) Then
            Return False
        End If
        If (ProjectConfig.DA0370 AndAlso Not String.IsNullOrWhiteSpace(item.VatRegister)) Then
            item.NormalRegister = Ceregsd.NormalRegister
            ' Only P and C registers need their normal register to exist; the message names both
            ' registers.
            If ReadNormal AndAlso CERegsdDAO.GetData(item.NormalRegister) Is Nothing Then
                AddMessage("InvalidNormalVATRegister", item.VatRegister, item.NormalRegister)
                Return False
            End If
        End If
        Return True
    End Function

    Protected Property ReadNormal As Boolean
        Set(ByVal value As Boolean)
            _ReadNormal = Value
        End Set
        Get
            Return _ReadNormal
        End Get
    End Property

    Protected Overrides Function ValidateRegisterType(ByVal objectToValidate As IFinancialTransItem)
        ' Reset on every type check so that a P or C register on an earlier item does not force a
        ' normal-register read for this one.
        ReadNormal = False
        Select Case objectToValidate.RegisterType
            Case "P", "C"
                ReadNormal = True
            Case "N"
            Case Else
                AddMessage("InvalidRegisterType", objectToValidate.RegisterType)
                Return False
        End Select
        Return True
    End Function
End Class
End Namespace
