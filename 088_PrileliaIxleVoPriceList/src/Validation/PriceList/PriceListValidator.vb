    ' Checks the price list name. When the list already exists, it raises a warning whose options
    ' decide how the save replaces existing data. A missing name adds a message, and a name longer
    ' than three characters throws. Otherwise the DTO is marked savable and new, the DAO mode is
    ' copied from it, and Exists is called. Purchase lists pass the supplier account to Exists,
    ' while other lists pass the name only. The DTO is kept in a field so that OnWarningIgnored
    ' can write the chosen SaveOption back onto it, which means InternalValidate must run first on
    ' the same instance.
    Imports Prilelia.IxleVo.Common.Validation
    Imports Prilelia.IxleVo.Finance.Types.PriceList
    Imports Prilelia.IxleVo.Common.Types.Base
    Imports Prilelia.IxleVo.PriceList
    Imports Prilelia.DTO.Base

Namespace Validation.PriceList
    Public Class PriceListValidator : Inherits SEDTOWarningValidatorBase(Of PriceListBaseDTO)


        Public Property PriceListDAO As IPriceListDAO

        Private _priceListDto As PriceListBaseDTO

        Protected Overloads Overrides Function InternalValidate(Byval objectToValidate as PriceListBaseDTO) As Boolean
            Dim Success As Boolean = True

            If String.IsNullOrWhiteSpace(objectToValidate.PriceList) Then

                AddMessage("PriceListValidatorException.PriceListMissing")
                Success = False

            ElseIf objectToValidate.PriceList.Length > 3 Then

                ' Raises an exception instead of a message, so a name such as "ABCD" surfaces as
                ' an error, not a warning.
                Throw New Exception(String.Format("Price list length cannot have more than 3 characters - '{0}'",objectToValidate.PriceList))

            Else

                ' Store the DTO, to Be used if we have to remove items
                _priceListDto = objectToValidate
                ' Marked savable before any existence check; a refused warning later only sets
                ' Success to False.
                CType(objectToValidate, BusinessDTO).IsSavable = True

                ' Set before Exists so the DAO checks the ledger that matches this DTO.
                PriceListDAO.Mode = objectToValidate.Mode

                Dim DetailKey As List(Of String) = (New String() {objectToValidate.PriceList}).ToList

                ' Assumed new until Exists finds the list. Both branches then set IsNew to False,
                ' whether or not the warning is ignored.
                CType(objectToValidate, BusinessDTO).IsNew = True

                Dim ListOptions As List(Of WarningOption)


                ' Purchase lists build the options before the check and name the supplier account
                ' in the ReplaceAll text. Other modes build them only when the list exists.
                If objectToValidate.Mode = EnumPriceListMode.PurchaseLedger Then

                    ' Bulild delete options
                    ' Note ReplaceAll = Account and Price List
                    ListOptions =
                        (New WarningOption() _
                            {New WarningOption("ReplaceAll",
                                               String.Format("Replace the entire price list for {0}.  Only prices held on the sheet will remain",
                                                             objectToValidate.Account)),
                             New WarningOption("ReplaceForAccountProduct",
                                               "Replace all records for products/supplier entered on the sheet")}).ToList

                    ' For purchase lists, existence is per list name and supplier account.
                    If PriceListDAO.Exists(objectToValidate.PriceList, objectToValidate.Account) Then

                        ' Option index 0, ReplaceAll, is passed along with the options. A warning
                        ' that is not ignored makes the result False.
                        If Not IgnoreWarning(objectToValidate,
                                             "PriceListValidatorException.PriceListSupplierExist",
                                             New String() {objectToValidate.PriceList,
                                             objectToValidate.Account}, ListOptions, 0, False) Then

                            ' Only to stop warning if ignored
                            Success = False
                        End If
                        CType(objectToValidate, BusinessDTO).IsNew = False
                    End If

                Else

                    ' Non-purchase lists check the name alone, using the default empty supplier.
                    If PriceListDAO.Exists(objectToValidate.PriceList) Then

                        ' Bulild delete options
                        ' Note ReplaceAll = Account and Price List
                        ListOptions =
                            (New WarningOption() _
                                    {New WarningOption("ReplaceAll",
                                                       "Replace the Entire List.  Only prices held on the sheet will remain"),
                                     New WarningOption("ReplaceForAccountProduct",
                                                       "Replace all records for products/customer entered on the sheet")}).ToList
                        If Not IgnoreWarning(objectToValidate,
                                             "PriceListValidatorException.PriceListExist",
                                             New String() {objectToValidate.PriceList},
                                             ListOptions, 0, False) Then

                            ' Only to stop warning if ignored
                            Success = False
                        End If
                        CType(objectToValidate, BusinessDTO).IsNew = False
                    End If
                End If
            End If
            Return Success
        End Function

        ''' <summary>
        ''' Maps the chosen option id to a SaveOption on the stored DTO, not on objectToValidate. An
        ''' unrecognised id leaves SaveOption unchanged.
        ''' </summary>
        Protected Overrides Sub OnWarningIgnored(optionChosen As WarningOption, warningDTO As WarningMessageDTO, objectToValidate As PriceListBaseDTO)

            Select Case optionChosen.Id
                Case "ReplaceAll"
                    _priceListDto.SaveOption = PriceListSaveOption.SaveAll

                Case "ReplaceForAccountProduct"
                    _priceListDto.SaveOption = PriceListSaveOption.SaveAccountProduct

                ' ReplaceForAccount is not among the options built in InternalValidate.
                Case "ReplaceForAccount"
                    _priceListDto.SaveOption = PriceListSaveOption.SaveAccount

            End Select

        End Sub

    End Class
End Namespace
