Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.FinancialTransaction.Item
    Public Class EffectiveDateValidatorNew : Inherits DatesValidatorNew(Of BusinessDTO)

#Region "   Public Methods   "

        ''' <summary>
        ''' Default the effective date from the EnteredDate (Report Date) if it has not been entered
        ''' </summary>
        ''' <param name="financialTransItem">The Financial Item the has already been successfully validated by ItemChecks</param>
        ''' <returns></returns>
        Protected Overrides Function InternalValidate(financialTransItem As BusinessDTO) As Boolean
            Dim ftItem = CType(financialTransItem, IFinancialTransItem)
            ' The defaults must be set before the base validation, because it reads EffectiveDate,
            ' TransPeriod and TransYear.
            DefaultEffectiveDate(ftItem)
            Return MyBase.InternalValidate(ftItem)
        End Function

        ''' <summary>
        ''' Dated falls back to today's date. EffectiveDate falls back to Dated only when it is
        ''' empty and either period or year is missing. When both period and year are given,
        ''' EffectiveDate stays empty so the base class works it out from the period.
        ''' </summary>
        Protected Overridable Sub DefaultEffectiveDate(financialTrans As IFinancialTransItem)
            With financialTrans
                ' The underlying classes do not assign report date on unposted classes.
                ' This event is intended to default the unposted report dete as does SageBridge when report date isn't supplied.

                If Not .Dated.HasValue Then .Dated = TodaysDate.FullDate()

                ' entered effective date 'And' trans period 'or' trans year missing.   
                If Not CType(financialTrans, IFinancialTransEffectiveDate).EffectiveDate.HasValue And (String.IsNullOrWhiteSpace(CType(financialTrans, IFinancialTransEffectiveDate).TransPeriod) Or String.IsNullOrWhiteSpace(CType(financialTrans, IFinancialTransEffectiveDate).TransYear)) Then
                    ' The Service layer will have already try to default the Effective Date from the Posting Date. 
                    ' If the Posting Date holds no value, use the Report date as the Effective Date
                    If Not CType(financialTrans, IFinancialTransEffectiveDate).EffectiveDate.HasValue Then CType(financialTrans, IFinancialTransEffectiveDate).EffectiveDate = .Dated
                End If
            End With  ' financialTrans
        End Sub

#End Region  ' Internal Methods

    End Class ' Effective DateValidator
End Namespace  ' Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item
