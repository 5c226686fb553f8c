' Allocates goods received note numbers through NextBatchNumber. The overrides supply the settings
' that base class works from: the stock module, the STLASTGRN system key, the porecp2m audit file
' and its receipt_no key field, the G prefix, and a numeric-only five-digit key format.
' NextNumberInTransaction is the public entry point and wraps GetNextNumber in a transaction.
Option Explicit On
Option Strict On

Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Distribution.Types
Imports Spring.Transaction.Interceptor
Imports Prilelia.IxleVo.POData

Namespace Stock
    ''' <summary>
    ''' Allocate a new GRN number
    ''' </summary>
    Public Class STGrnNextNumber
        Inherits NextBatchNumber
        Implements IPOReceiptNextBatchNumber

        Public Sub New()
            MyBase.New(SageModules.Stock)
        End Sub

        Protected Overrides ReadOnly Property AuditFileName As String
            Get
                Return "porecp2m"
            End Get
        End Property

        Protected Overrides ReadOnly Property KeyFieldName As String
            Get
                Return "receipt_no"
            End Get
        End Property

        Protected Overrides ReadOnly Property KeyFormat As String
            Get
                ' This is a .NET custom numeric format that zero-pads to at least five digits, so
                ' 42 is formatted as 00042.
                Return "00000"
            End Get
        End Property

        Protected Overrides ReadOnly Property Prefix As String
            Get
                Return "G"
            End Get
        End Property

        Protected Overrides ReadOnly Property SystemKey As String
            Get
                Return "STLASTGRN"
            End Get
        End Property

        Protected Overrides ReadOnly Property UseAlphaNumeric As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' The Spring Transaction attribute runs GetNextNumber inside one transaction, so its work
        ''' commits or rolls back as a unit. As with Spring's declarative transactions in general,
        ''' it only takes effect when the method is called through the Spring proxy.
        ''' </summary>
        <Transaction>
        Public Function NextNumberInTransaction() As String Implements IPOReceiptNextBatchNumber.NextNumberInTransaction
            Return GetNextNumber()
        End Function

    End Class
End Namespace
