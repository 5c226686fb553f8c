' Extends the shared invoice defaulting for purchase invoices with a retention code, an authoriser
' date and a merged fourth address line. SetInvoice and SetDates run the base step first and then
' add their own defaults. SetAddressLine4 replaces the base step entirely. Each override fills a
' value only while it is still missing, so values already entered survive.
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Common.Cache
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.PL
Imports Prilelia.IxleVo.Finance.Types.Account

Namespace Validation.Item
    <Serializable()>
    Public Class SetDefaultValues
        Inherits SetInvoiceDefaultsNew

        'Injected
        Private _MergeAddressLine As IMergeAddressLine

        Public Property MergeAddressLine As IMergeAddressLine
            Get
                Return _MergeAddressLine
            End Get
            Set(value As IMergeAddressLine)
                _MergeAddressLine = value
            End Set
        End Property

        ''' <summary>
        ''' Sets the default values between PL and CO
        ''' </summary>
        Protected Overrides Sub SetInvoice(invoiceBaseDTO As InvoiceBaseDTO)
            MyBase.SetInvoice(invoiceBaseDTO)

            Dim plInvoiceDTO As PLInvoiceDTO = CType(invoiceBaseDTO, PLInvoiceDTO)
            Dim accountDTO As SupplierDTO = CType(invoiceBaseDTO.AccountDTO, SupplierDTO)

            ' Only a Nothing code is defaulted, so an already blank code is not refilled. When
            ' CODPLRET is on but there is no supplier, the code becomes "" rather than staying
            ' Nothing.
            If Me.ProjectConfig.DA0370 AndAlso plInvoiceDTO.DefaultRetentionCode Is Nothing Then
                If Me.SageConfig.GetBool("CODPLRET", False) Then
                    If accountDTO IsNot Nothing Then
                        plInvoiceDTO.DefaultRetentionCode = accountDTO.RetentionCode
                    Else
                        plInvoiceDTO.DefaultRetentionCode = ""
                    End If
                End If
            End If
        End Sub

        Protected Overrides Sub SetDates(invoiceBaseDTO As InvoiceBaseDTO)
            MyBase.SetDates(invoiceBaseDTO)

            Dim plInvoice As PLInvoiceDTO = CType(invoiceBaseDTO, PLInvoiceDTO)
            ' The authoriser date defaults to the current date and time from the injected
            ' TodaysDate, not just the date.
            If Not plInvoice.AuthoriserDate.HasValue Then
                plInvoice.AuthoriserDate = Me.TodaysDate.FullDateTime
            End If

        End Sub

        Protected Overrides Sub SetAddressLine4(transItem As IFinancialTransItem, accountBaseDTO As AccountBaseDTO)
            With transItem
                If .Address4 Is Nothing Then
                    ' Builds the line from the account through the injected merger, passing 30. An
                    ' existing Address4, even an empty one, is kept, and the base version is never
                    ' called.
                    .Address4 = Me.MergeAddressLine.GetMergedAddressLine(accountBaseDTO, 30)
                End If
            End With
        End Sub
    End Class
End Namespace
