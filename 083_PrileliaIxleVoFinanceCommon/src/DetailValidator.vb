' Declares two abstract validator bases with protected constructors, one over BusinessDTO and one
' over IFinancialTransDetail; only the latter overrides BaseProperties.
Imports Prilelia.API.Framework.PolicyProviders
Imports Prilelia.Logging
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial

''' <summary>
''' Validate Financials item detail line
''' </summary>
Public MustInherit Class DetailValidatorNew
  Inherits SEDTOValidatorNew(Of BusinessDTO)

  Protected Sub New()
    MyBase.New()
  End Sub

End Class

Public MustInherit Class DetailValidator
  Inherits SEDTOValidator(Of IFinancialTransDetail)

  Protected Sub New()
    MyBase.New()
  End Sub

  Protected Overrides ReadOnly Property BaseProperties As String()
    Get
      ' Supplies no base property list; derived validators can override this to provide one.
      Return Nothing
    End Get
  End Property

End Class
