' Converts the purchase ledger item extension record to and from the invoice extra DTO, field by
' field. Its five numbered groups of analysis, date, description, flag and number fields map to
' the InvoiceExtra1 to InvoiceExtra5 sub-objects, and the record's Supplier corresponds to the
' DTO's Account. The two functions share no state and can be called in either order. They are not
' exact mirrors: only the copy back to PLItemExtDTO guards against absent groups and unwraps
' nullable values.
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial
Public Class DA0904ExtensionDAO
    Implements IDA0904ExtensionDAO

    ''' <summary>
    ''' The source must not be Nothing, because every property read inside the With block goes
    ''' through it. Values are copied as they stand, without conversion or checks.
    ''' </summary>
    Public Function CopyFromPlItemExtD(ByVal pLItemExtD As PLItemExtDTO) As InvoiceExtraDTO Implements IDA0904ExtensionDAO.CopyFromPlItemExtD
        ' The function writes straight into InvoiceExtra1 to InvoiceExtra5 on this new object and
        ' never creates them itself. Those sub-objects must therefore already exist after
        ' construction, or the first assignment throws a NullReferenceException.
        Dim invoiceExtra As New InvoiceExtraDTO
        With pLItemExtD

            invoiceExtra.InvoiceExtra1.ExtraAnal = .ExtraAnal01
            invoiceExtra.InvoiceExtra1.ExtraDate = .ExtraDate01
            invoiceExtra.InvoiceExtra1.ExtraDesc = .ExtraDesc01
            invoiceExtra.InvoiceExtra1.ExtraFlag = .ExtraFlag01
            invoiceExtra.InvoiceExtra1.ExtraNumber = .ExtraNum01

            invoiceExtra.InvoiceExtra2.ExtraAnal = .ExtraAnal02
            invoiceExtra.InvoiceExtra2.ExtraDate = .ExtraDate02
            invoiceExtra.InvoiceExtra2.ExtraDesc = .ExtraDesc02
            invoiceExtra.InvoiceExtra2.ExtraFlag = .ExtraFlag02
            invoiceExtra.InvoiceExtra2.ExtraNumber = .ExtraNum02

            invoiceExtra.InvoiceExtra3.ExtraAnal = .ExtraAnal03
            invoiceExtra.InvoiceExtra3.ExtraDate = .ExtraDate03
            invoiceExtra.InvoiceExtra3.ExtraDesc = .ExtraDesc03
            invoiceExtra.InvoiceExtra3.ExtraFlag = .ExtraFlag03
            invoiceExtra.InvoiceExtra3.ExtraNumber = .ExtraNum03

            invoiceExtra.InvoiceExtra4.ExtraAnal = .ExtraAnal04
            invoiceExtra.InvoiceExtra4.ExtraDate = .ExtraDate04
            invoiceExtra.InvoiceExtra4.ExtraDesc = .ExtraDesc04
            invoiceExtra.InvoiceExtra4.ExtraFlag = .ExtraFlag04
            invoiceExtra.InvoiceExtra4.ExtraNumber = .ExtraNum04

            invoiceExtra.InvoiceExtra5.ExtraAnal = .ExtraAnal05
            invoiceExtra.InvoiceExtra5.ExtraDate = .ExtraDate05
            invoiceExtra.InvoiceExtra5.ExtraDesc = .ExtraDesc05
            invoiceExtra.InvoiceExtra5.ExtraFlag = .ExtraFlag05
            invoiceExtra.InvoiceExtra5.ExtraNumber = .ExtraNum05

            invoiceExtra.InvoiceReceivedDate = .InvoiceReceivedDate
            invoiceExtra.Item = .Item
            invoiceExtra.PaymentReference = .PaymentReference
            ' The record's Supplier field is stored in the DTO's Account property, so callers of
            ' the DTO see the supplier under that name.
            invoiceExtra.Account = .Supplier
        End With
        Return invoiceExtra
    End Function


    ''' <summary> 
    ''' Returns the PLItemExtDTO object, as expected from the PL invoice processing
    ''' 
    ''' </summary>
    ''' <param name="invoiceExtra"></param>
    ''' <returns></returns>
    ''' <remarks>Constrained by the intricacies of the PL Invoice tables (referencing PLItemExtDTO as well as API harmonisation calls)</remarks>
    Public Function CopyToPlItemExtD(ByVal invoiceExtra As Finance.Types.Financial.InvoiceExtraDTO) As PLItemExtDTO Implements IDA0904ExtensionDAO.CopyToPlItemExtD
        ' Any group skipped below leaves its five fields at whatever values a new PLItemExtDTO
        ' starts with. For example, if InvoiceExtra3 is Nothing, ExtraAnal03 through ExtraNum03
        ' keep those initial values.
        Dim iteDTO As New PLItemExtDTO
        With iteDTO
            ' Each group is copied only when its sub-object is present, so a partly filled DTO can
            ' be converted without throwing.
            If Not invoiceExtra.InvoiceExtra1 Is Nothing Then
                .ExtraAnal01 = invoiceExtra.InvoiceExtra1.ExtraAnal
                ' IIf evaluates both branches and returns Object, so the date is boxed. A date
                ' without a value is passed on as Nothing, and assignment then converts it to the
                ' target property's type.
                .ExtraDate01 = IIf(invoiceExtra.InvoiceExtra1.ExtraDate.HasValue, invoiceExtra.InvoiceExtra1.ExtraDate, Nothing)
                .ExtraDesc01 = invoiceExtra.InvoiceExtra1.ExtraDesc
                .ExtraFlag01 = invoiceExtra.InvoiceExtra1.ExtraFlag
                ' GetValueOrDefault turns a missing number into the underlying type's default, for
                ' example 0 for a numeric type. A stored 0 therefore cannot be told apart from an
                ' absent number.
                .ExtraNum01 = invoiceExtra.InvoiceExtra1.ExtraNumber.GetValueOrDefault
            End If

            If Not invoiceExtra.InvoiceExtra2 Is Nothing Then
                .ExtraAnal02 = invoiceExtra.InvoiceExtra2.ExtraAnal
                .ExtraDate02 = IIf(invoiceExtra.InvoiceExtra2.ExtraDate.HasValue, invoiceExtra.InvoiceExtra2.ExtraDate, Nothing)
                .ExtraDesc02 = invoiceExtra.InvoiceExtra2.ExtraDesc
                .ExtraFlag02 = invoiceExtra.InvoiceExtra2.ExtraFlag
                .ExtraNum02 = invoiceExtra.InvoiceExtra2.ExtraNumber.GetValueOrDefault
            End If

            If Not invoiceExtra.InvoiceExtra3 Is Nothing Then
                .ExtraAnal03 = invoiceExtra.InvoiceExtra3.ExtraAnal
                .ExtraDate03 = IIf(invoiceExtra.InvoiceExtra3.ExtraDate.HasValue, invoiceExtra.InvoiceExtra3.ExtraDate, Nothing)
                .ExtraDesc03 = invoiceExtra.InvoiceExtra3.ExtraDesc
                .ExtraFlag03 = invoiceExtra.InvoiceExtra3.ExtraFlag
                .ExtraNum03 = invoiceExtra.InvoiceExtra3.ExtraNumber.GetValueOrDefault
            End If

            If Not invoiceExtra.InvoiceExtra4 Is Nothing Then
                .ExtraAnal04 = invoiceExtra.InvoiceExtra4.ExtraAnal
                .ExtraDate04 = IIf(invoiceExtra.InvoiceExtra4.ExtraDate.HasValue, invoiceExtra.InvoiceExtra4.ExtraDate, Nothing)
                .ExtraDesc04 = invoiceExtra.InvoiceExtra4.ExtraDesc
                .ExtraFlag04 = invoiceExtra.InvoiceExtra4.ExtraFlag
                .ExtraNum04 = invoiceExtra.InvoiceExtra4.ExtraNumber.GetValueOrDefault
            End If

            If Not invoiceExtra.InvoiceExtra5 Is Nothing Then
                .ExtraAnal05 = invoiceExtra.InvoiceExtra5.ExtraAnal
                .ExtraDate05 = IIf(invoiceExtra.InvoiceExtra5.ExtraDate.HasValue, invoiceExtra.InvoiceExtra5.ExtraDate, Nothing)
                .ExtraDesc05 = invoiceExtra.InvoiceExtra5.ExtraDesc
                .ExtraFlag05 = invoiceExtra.InvoiceExtra5.ExtraFlag
                .ExtraNum05 = invoiceExtra.InvoiceExtra5.ExtraNumber.GetValueOrDefault
            End If

            ' A missing received date likewise becomes the default value of its underlying type
            ' rather than being left empty.
            .InvoiceReceivedDate = invoiceExtra.InvoiceReceivedDate.GetValueOrDefault
            .Item = invoiceExtra.Item
            .PaymentReference = invoiceExtra.PaymentReference
            ' Account goes back into Supplier, the reverse of the mapping in CopyFromPlItemExtD.
            .Supplier = invoiceExtra.Account
        End With

        Return iteDTO
    End Function

End Class
