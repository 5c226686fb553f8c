Imports System.Linq

Imports Prilelia.API.Framework.Licence
Imports Prilelia.API.Types
Imports Prilelia.API.Common
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Core
Imports Prilelia.API.Common.Validation
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Core
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Types.PriceList
Imports Prilelia.IxleVo.Common.Types
Imports Spring.Transaction.Support


Public Class PriceListAPI
    Inherits SEBusinessAPI
    Implements IPriceListAPI

#Region "Properties"
    Public Property PriceListValidatorGroup As IDTOValidatorGroup
    Public Property PriceListDetailValidatorGroup As IDTOValidatorGroup
#End Region

#Region "Spring Config Injections"
    ''' <summary>
    ''' DAO for Price List. Injected by Spring
    ''' </summary>
    Public Property PriceListDAO As IPriceListDAO

    ''' <summary>
    ''' Transaction Manager. Injected by Spring
    ''' </summary>
    Public Property TransactionManager As Spring.Transaction.IPlatformTransactionManager
#End Region

#Region "Implementing Classes"
    Protected Overrides Function LicenceServiceFactory() As LicenceService
        If IsExcelerator Then
            Return New PriceListExLicence()
        Else
            Return New PriceListLicence()
        End If
    End Function
#End Region

#Region "Save"

    ''' <summary>
    ''' Save the pricelist(s) from the Main DTO
    ''' </summary>
    ''' <param name="batchDTO">The Main DTO holding the price list DTOs to save</param>
    ''' <returns>A MainBusinessDTO with saved pricelist(s)</returns>
    ''' <remarks>A main business DTO is needed to return at least a list of errors to the calling program</remarks>
    Public Overrides Function Save(batchDTO As MainBusinessDTO) As MainBusinessDTO Implements IAPI(Of MainBusinessDTO).Save
        Dim pricelistArrayDTO As PriceListArrayMainDTO = TryCast(batchDTO, PriceListArrayMainDTO)

        Try
            ' Save uses fast validation, so the caller gets the errors up to the first failing
            ' line, not the full list.
            If InternalValidate(pricelistArrayDTO, True) Then
                ' Begin and hold on to the parent transaction
                Spring.Util.AssertUtils.ArgumentNotNull(TransactionManager, "TransactionManager")
                Dim template = New Spring.Transaction.Support.TransactionTemplate(TransactionManager)

                '' Open a transaction and do the save
                template.Execute(Function(ts) As Object
                                     Return SavePriceList(pricelistArrayDTO)
                                 End Function)

                MapMessagesInList(pricelistArrayDTO.ErrorList)
                Return pricelistArrayDTO
            End If
        Catch ex As Exception
            Throw
        End Try

        MapMessagesInList(pricelistArrayDTO.ErrorList)
        Return batchDTO
    End Function


    ''' <summary>
    ''' Internal wrapper for saving items from the Array DTO
    ''' </summary>
    ''' <param name="mode">The mode of the items we want to save</param>
    ''' <param name="priceLists">The List(Of) of objects we want to save</param>
    ''' <returns>True if all okay</returns>
    Private Function InternalSavePriceList(Of TBase As PriceListBaseDTO, TDetail As PriceListDetailDTO)(mode As EnumPriceListMode, priceLists As List(Of TBase)) As Boolean
        ' The DAO mode is shared state and must be set before any Exists, Delete or Save call,
        ' because SOP and POP lists go through the same DAO.
        PriceListDAO.Mode = mode

        ' save each pricelist
        For Each pricelist As PriceListBaseDTO In priceLists
            If pricelist.IsSavable Then
                ' check if save option is replace or add
                If PriceListDAO.Exists(pricelist.PriceList, If(pricelist.Mode = EnumPriceListMode.POP, pricelist.Account, "")) Then
                    ' An existing list with any other save option is left as it is and nothing
                    ' of it is saved.
                    Select Case pricelist.SaveOption
                        Case PriceListSaveOption.Replace
                            'Delete existing price list only.
                            If pricelist.Mode = EnumPriceListMode.POP Then
                                ' For POP, only this account's entries of the list are deleted
                                ' before the full list is saved again.
                                PriceListDAO.Delete(pricelist.PriceList, pricelist.Account)
                            Else
                                PriceListDAO.Delete(pricelist.PriceList)
                            End If
                            PriceListDAO.Save(Of TDetail)(pricelist)
                        Case PriceListSaveOption.Replace_item
                            ' Replace only items
                            ' account is either the given account or the account header
                            Dim account As String
                            ' Because pricelist.children is filtered DO NOT restore for here, only reference
                            For Each detailGroup In CType(pricelist.Children, List(Of TDetail)).GroupBy(Function(x) x.Key)
                                ' Lines with the same key share one delete. For example, three
                                ' lines with one key give one delete, but SaveDetails still
                                ' writes all three.
                                Dim pricelistdetail As TDetail = detailGroup(0)
                                ' A line without its own account falls back to the header
                                ' account.
                                account = If(pricelistdetail.Account IsNot Nothing, pricelistdetail.Account, pricelist.Account)
                                PriceListDAO.Delete(pricelist.PriceList, account, pricelistdetail.ProductServiceCode)
                            Next
                            ' Only the lines are written here. The existing header is kept.
                            PriceListDAO.SaveDetails(Of TDetail)(pricelist)
                    End Select
                Else
                    PriceListDAO.Save(Of TDetail)(pricelist)
                End If
            End If
        Next

        Return True
    End Function


    ''' <summary>
    ''' Save the price list(s) in the dto
    ''' </summary>
    ''' <param name="baseDTO">The Main DTO holding the array of pricelist DTOs to save</param>
    ''' <returns>true</returns>
    Protected Function SavePriceList(ByRef baseDTO As PriceListArrayMainDTO) As Boolean
        DebugLog("Saving...")
        Dim Result As Boolean = True

        Result = InternalSavePriceList(Of PriceListSOPDTO, PriceListSOPDetailDTO)(EnumPriceListMode.SOP, baseDTO.PriceListSOP.PriceListSOPList)

        ' And does not short-circuit, so POP lists are saved even when the SOP result is
        ' False, all inside the same transaction.
        Result = InternalSavePriceList(Of PriceListPOPDTO, PriceListPOPDetailDTO)(EnumPriceListMode.POP, baseDTO.PriceListPOP.PriceListPOPList) And Result

        Return Result
    End Function

#End Region

#Region "Validate"

    ''' <summary>
    ''' Internal wrapper for validating items from the Array DTO
    ''' </summary>
    ''' <param name="baseDTO">The Array DTO holding the SOP and POP lists</param>
    ''' <param name="isFastValidation">Flag to stop error checking on first failed validation</param>
    Protected Function InternalValidate(baseDTO As PriceListArrayMainDTO, isFastValidation As Boolean) As Boolean
        ' The licence is checked first (demo licences take at most 5 lines on each level).
        CheckValidLicence(baseDTO, 5, 5, 5)
        ' reset warnings and errors before start of validation
        ResetValidationErrors()
        ' The flag stays on the shared validator groups until the next call sets it: fast for
        ' Save, full for Validate.
        PriceListDetailValidatorGroup.FastValidate = isFastValidation
        PriceListValidatorGroup.FastValidate = isFastValidation

        Dim Result As Boolean = True
        Result = InternalValidatePriceList(Of PriceListSOPDTO)(baseDTO, EnumPriceListMode.SOP, baseDTO.PriceListSOP.PriceListSOPList)
        ' The POP call sits on the left of AndAlso, so POP lists are always validated, even
        ' after SOP fails or fast validation stops the SOP loop.
        Result = InternalValidatePriceList(Of PriceListPOPDTO)(baseDTO, EnumPriceListMode.POP, baseDTO.PriceListPOP.PriceListPOPList) AndAlso Result
        Return Result
    End Function

    ''' <summary>
    ''' Whether its a SOP or POP Price list
    ''' </summary>
    ''' <typeparam name="T">Price List  type</typeparam>
    ''' <param name="baseDTO">List of Price Lists</param>
    ''' <param name="mode">SOP or POP Mode flag</param>
    ''' <param name="priceLists">Validate SOP or POP Price List</param>
    ''' <returns>False if errors</returns>
    Private Function InternalValidatePriceList(Of T As {PriceListBaseDTO, IEditableBusinessObject})(ByVal baseDTO As PriceListArrayMainDTO, mode As EnumPriceListMode, priceLists As List(Of T)) As Boolean
        Dim result As Boolean = True
        Dim quitValidation As Boolean = False
        For Each priceList As PriceListBaseDTO In priceLists
            ' Batch-level ignored warnings are copied in before validation so the validators
            ' can see them, then merged back afterwards.
            priceList.IgnoreWarnings.AddRange(baseDTO.IgnoreWarnings)
            ' proceed with children validation only if PriceListDTO is valid
            If Not PriceListValidatorGroup.Validate(priceList) Then
                ' it is interpreted as error for children validation
                result = False
            Else
                For Each pld As PriceListDetailDTO In priceList.Children
                    ' The back reference lets detail validators read the header they belong
                    ' to.
                    pld.PriceListDTO = priceList
                    If Not PriceListDetailValidatorGroup.Validate(pld) Then
                        result = False
                        ' In fast mode the first failing line stops its own list and, after
                        ' its errors are copied, every later list of the same mode. A failing
                        ' header does not stop the loop.
                        If PriceListDetailValidatorGroup.FastValidate Then
                            ' we want to stop checking for other errors so that user do not get thousands of errors
                            ' also to return error faster
                            quitValidation = True
                            Exit For
                        End If
                    End If
                Next
            End If
            ' copy the errors and warnings , including MAIN and children
            baseDTO.ErrorList.AddRange(priceList.ErrorList)

            ' One list asking to ignore all warnings sets the flag for the whole batch. It is
            ' never cleared here.
            If priceList.IgnoreAllWarnings Then
                baseDTO.IgnoreAllWarnings = True
            End If

            baseDTO.IgnoreWarnings.AddRange(priceList.IgnoreWarnings.Except(baseDTO.IgnoreWarnings).ToList())
            If quitValidation Then Exit For
        Next
        Return result
    End Function

    ''' <summary>
    ''' Validates the DTO and returns the error message list. Calls InternalValidate()
    ''' </summary>
    ''' <param name="batchDTO">The DTO list to validate</param>
    ''' <returns>A list of ErrorMessageDTOs. The list will be empty if there are no errors in the validation</returns>
    Public Overrides Function Validate(batchDTO As MainBusinessDTO) As System.Collections.Generic.IList(Of ErrorMessageDTO) Implements IAPI(Of MainBusinessDTO).Validate
        ' Call the Internal Validate method which does the actual validation
        InternalValidate(batchDTO, False)
        MapMessagesInList(batchDTO.ErrorList)
        ' The batch's own list is returned, so it also holds any errors already there before
        ' this call.
        Return batchDTO.ErrorList
    End Function

#End Region


#Region "IPricListAPI"
    Public Property Mode As EnumPriceListMode Implements IPriceListAPI.Mode

#End Region
End Class
