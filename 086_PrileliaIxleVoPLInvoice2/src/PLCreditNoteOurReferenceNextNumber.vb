' Fills in the settings that the shared NextBatchNumber base class needs to number the
' "our_reference" field of credit notes. It uses the sales ledger module, the "plinvm" audit file,
' a format read from PLOURCFORM, no prefix, and digits only.
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Common
Public Class PLCreditNoteOurReferenceNextNumber
    Inherits Prilelia.IxleVo.Finance.Common.NextBatchNumber

    Public Sub New()
        MyBase.New(Prilelia.IxleVo.Common.Types.SageModules.SalesLedger)
    End Sub

    Protected Overrides ReadOnly Property AuditFileName As String
        Get
            Return "plinvm"
        End Get
    End Property

    Protected Overrides ReadOnly Property KeyFieldName As String
        Get
            Return "our_reference"
        End Get
    End Property

    Protected Overrides ReadOnly Property KeyFormat As String
        Get
            Return SageConfig.GetString("PLOURCFORM")
        End Get
    End Property

    Protected Overrides ReadOnly Property Prefix As String
        Get
            Return String.Empty
        End Get
    End Property

    Protected Overrides ReadOnly Property SystemKey As String
        Get
            ' When the value stored under PLLASTOURC, with trailing spaces removed, is exactly
            ' "PLLASTOURI", this property returns the key PLLASTOURI. Credit notes then use the
            ' same key as PLInvoiceOurReferenceNextNumber. Any other value keeps the separate key
            ' PLLASTOURC.
            If SageConfig.GetString("PLLASTOURC").TrimEnd() <> "PLLASTOURI" Then
                Return "PLLASTOURC"
            End If
            Return "PLLASTOURI"
        End Get
    End Property

    Protected Overrides ReadOnly Property UseAlphaNumeric As Boolean
        Get
            Return False
        End Get
    End Property
End Class
