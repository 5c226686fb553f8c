' Restricts a stock record's Obsolete flag to Y or N when it is filled in. The check is skipped
' entirely when SageConfig reports a Sage500Version of 6 or lower.
#Region " Imports "

Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.IxleVo.Common.Validation
#End Region

Public Class ObsoleteValidator
    Inherits MasterDTOValidatorBase(Of StockDTO)

Protected Overrides Function InternalValidate(objectToValidate As StockDTO) As Boolean
' On these configured versions, every Obsolete value passes and no message is added.
If SageConfig.Sage500Version <= 6 Then
            Return True
        End If

        ' A blank value passes. "Y " passes after end-trimming, while "y" fails because the
        ' comparison is case-sensitive.
        If Not String.IsNullOrWhiteSpace(objectToValidate.Obsolete) AndAlso objectToValidate.Obsolete.TrimEnd() <> "Y" AndAlso objectToValidate.Obsolete.TrimEnd() <> "N" Then
            AddMessage("CommonValidatorException.InvalidObsolete")

            Return False
        Else
            Return True
        End If
    End Function

    Private _PropertiesValidated As List(Of String) = New List(Of String) From {"Obsolete"}

    Protected Overrides ReadOnly Property PropertiesValidated() As List(Of String)
        Get
            Return _PropertiesValidated
        End Get
    End Property
End Class
