' Base class for validators that check an account master record exists. It compares records with
' an AccountComparer created on first use and reports the account code as the sole message
' parameter.
Imports Prilelia.IxleVo.Common.Validation.Master
Imports Prilelia.API.Framework.MetaData
Imports Prilelia.IxleVo.Finance.Types.Account

Namespace Validation.Account
  Public MustInherit Class AccountBaseExistsValidator(Of TAccount As AccountBaseDTO) : Inherits MasterRecordExistsValidator(Of TAccount)

    Private _dtoComparer As IDTOComparer

    Protected Overrides ReadOnly Property DTOComparer As IDTOComparer
      Get
        If Me._dtoComparer Is Nothing Then
          Me._dtoComparer = New AccountComparer(True)
        End If

        Return Me._dtoComparer
      End Get
    End Property

    Protected Overrides Sub SetMessageParameters(masterTableDTO As TAccount)
      Me.MessageParameters = New String() {masterTableDTO.AccountCode}.ToList()
    End Sub
  End Class
End Namespace
