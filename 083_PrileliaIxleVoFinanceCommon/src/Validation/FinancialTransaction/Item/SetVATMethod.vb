Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.FinancialTransaction.Item

    ''' <summary>
    ''' <para>
    ''' In the legacy system, Finance are saving a value VatMtd_</para>
    ''' <para>
    ''' the value given to this variable depends on each field indicated below</para>
    ''' <para>
    ''' field GtbVat for "Goods transaction header""Goods Value and VAT"</para>
    ''' <para>
    ''' field GtbVat for "GL transaction header""VAT and net/gross VAT amt"</para>
    ''' <para>
    ''' if all details of ITR transacation GtdVat is set, it is considered as automate; else it is manualy</para>
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SetVATMethod
        Inherits ItemValidator

        Protected Overrides Function Validate(ByVal transItem As Prilelia.IxleVo.Finance.Types.Financial.IFinancialTransItem) As Boolean
            With transItem
                ' With no detail lines VATMethod is left untouched. Only items with details get a
                ' method.
                If .Details.Count > 0 Then ' IANE 3306 - check whether transaction has GIT lines 
                    If Not .Batch.CalculateVAT Then
                        ' Every detail must be a FinancialTransDetailDTO or CType throws. If any
                        ' one detail has a GoodsVATIndicator, the whole item becomes Manual.
                        If .Details.Select(Function(dt) CType(dt, FinancialTransDetailDTO)).Where(Function(dt) dt.GoodsVATIndicator IsNot Nothing).Count > 0 Then
                            .VATMethod = FinancialTransVATMethodEnum.Manual
                        Else
                            .VATMethod = FinancialTransVATMethodEnum.Automatic
                        End If
                    Else
                        .VATMethod = FinancialTransVATMethodEnum.Automatic
                    End If
                End If              ' IANE 3306 - end of check

            End With
            ' This never fails validation. It only sets VATMethod.
            Return True
        End Function

        Protected Overrides ReadOnly Property BaseProperties() As String()
            Get
                Return Nothing
            End Get
        End Property
    End Class
End Namespace
