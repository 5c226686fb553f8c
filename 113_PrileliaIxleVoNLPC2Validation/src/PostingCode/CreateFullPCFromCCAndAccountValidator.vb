' Extends the cost-centre-and-account checks for new posting codes. The code is first normalised
' through the posting code structure. The inherited checks run only when the cost centre segment
' has a non-zero length. When NLUPDMAST is on, previous-year period figures are filled across
' between the base and reporting sets, using a currency converter built from configuration values.
' Records that are not new pass untouched.
Imports Prilelia.IxleVo.Common.Validation.Interfaces
Imports Prilelia.IxleVo.Finance.Common


Namespace PostingCode
Public Class CreateFullPCFromCCAndAccountValidator
    Inherits CreatePCFromCCAndAccountValidator

    ''' <summary>
    ''' Supplies the currency converter for previous-year figures; it is only read when NLUPDMAST is
    ''' true and one of the two figure sets reports AnyRequired.
    ''' </summary>
    Private _NLCurrencyFactory As ICurrencyFactory

    Public Property NLCurrencyFactory() As ICurrencyFactory
        Get
            Return Me._NLCurrencyFactory
        End Get
        Set(ByVal value As ICurrencyFactory)
            Me._NLCurrencyFactory = value
        End Set
    End Property
    Protected Overrides Function InternalValidate(postingCodeDTO As Finance.Types.GL.PostingCodeDTO) As Boolean
        Dim structuredCode As Finance.Common.StructuredCode
        Dim currConv As Finance.Types.CurrencyConvDTO

        ' Existing posting codes skip every step below, including code normalisation and figure
        ' conversion.
        If postingCodeDTO.IsNew = False Then
            Return True
        End If
        If Not String.IsNullOrWhiteSpace(postingCodeDTO.Code) Then
            structuredCode = Me.CodeStructureProvider.GetPostingCode()
            ' The code is overwritten with whatever ValidateCode returns, so the inherited checks
            ' below see that value rather than the raw input.
            postingCodeDTO.Code = structuredCode.ValidateCode(postingCodeDTO.Code, True)
        End If
        If Me.CodeStructureProvider.GetCostCentre().CodeLength <> 0 Then
            ' Only if cost centre & Account code are part of nominal code
            If Not MyBase.InternalValidate(postingCodeDTO) Then
                Return False
            End If
        End If
        If Me.SageConfig.GetBool("NLUPDMAST") Then
            If postingCodeDTO.PreviousYearMovement.AnyRequired OrElse postingCodeDTO.PreviousYearMovementRep.AnyRequired Then
                currConv = Me.NLCurrencyFactory.Create(Me.SageConfig.GetString("NLBASECURR"),
                                                       Me.SageConfig.GetString("NLYEAR"),
                                                       postingCodeDTO.CurrencyCode,
                                                       Me.SageConfig.GetString("NLCURRTYPE"),
                                                       Now,
                                                       Me.SageConfig.GetString("NLPERIOD"))
                ' When PreviousYearMovement reports AnyRequired, its amounts are converted into
                ' PreviousYearMovementRep; otherwise the reporting set's amounts are converted
                ' into PreviousYearMovement. The converter is created with the current time, so
                ' the result depends on when validation runs.
                If postingCodeDTO.PreviousYearMovement.AnyRequired Then
                    ConvertValues(postingCodeDTO.PreviousYearMovementRep, postingCodeDTO.PreviousYearMovement, currConv) ' Move values from report columns to base or reporting column
                Else
                    ConvertValues(postingCodeDTO.PreviousYearMovement, postingCodeDTO.PreviousYearMovementRep, currConv) ' Move values from report columns to base or reporting column
                End If
            End If

        End If
        Return True
    End Function

    ''' <summary>
    ''' Writes currConv.Convert of each of the 18 period slots (indexes 0 to 17) of pym into the
    ''' same slot of pymr. Slots where pym holds zero or a negative amount keep whatever pymr
    ''' already had. Both PeriodAmounts must hold at least 18 entries.
    ''' </summary>
    Private Sub ConvertValues(pymr As Prilelia.IxleVo.Finance.Types.Data.GL.PeriodFigures,
                                  pym As Prilelia.IxleVo.Finance.Types.Data.GL.PeriodFigures,
                                  currConv As Prilelia.IxleVo.Finance.Types.CurrencyConvDTO)
        Dim idx As Integer
        For idx = 0 To 17
            If (pym.PeriodAmounts(idx) > 0) Then
                pymr.PeriodAmounts(idx) = currConv.Convert(pym.PeriodAmounts(idx))
            End If
        Next
    End Sub

    Protected Overrides Sub SetMessageParameters(objectToValidate As Finance.Types.GL.PostingCodeDTO)
        Me.MessageParameters = New List(Of String) From {objectToValidate.CostCentre,
                                                         objectToValidate.AccountCode}
    End Sub


End Class
End Namespace
