Imports Prilelia.API.Framework
Imports Prilelia.API.Framework.Exceptions
Imports Prilelia.API.Types.Core
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.API.Types.Licence
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Core
Imports Xunit

Namespace APIFramework

    ''' <summary>The only test double: the licence check the program hands to the API.</summary>
    Public Class FakeLicenceCheck
        Implements ILicenceCheck

        ''' <summary>
        ''' Returned for every product code asked about, so a test sets the licence state through
        ''' this one object.
        ''' </summary>
        Public Property Summary As LicenceDataDTO
        ''' <summary>
        ''' Records the last code asked for, so a test can see which product code the API checked.
        ''' </summary>
        Public Property RequestedCode As String

        Public Function GetLicenceSummary(productCode As String) As LicenceDataDTO Implements ILicenceCheck.GetLicenceSummary
            RequestedCode = productCode
            Return Summary
        End Function

        ''' <summary>
        ''' Always reports a standard check, whatever the summary says.
        ''' </summary>
        Public ReadOnly Property LicenceType As LicenceType = LicenceType.Standard Implements ILicenceCheck.LicenceType
    End Class

    Public Class JournalLicence
        Inherits Licence.LicenceService
        ''' <summary>
        ''' The API checks this code when it is marked IsExcelerator. Otherwise it checks the
        ''' enterprise code below, and the refusal message starts with whichever code was checked.
        ''' </summary>
        Public Overrides ReadOnly Property ProductCode As String = "E1000TSTSTPR"
        Public Overrides ReadOnly Property EnterpriseProductCode As String = "E1000TSTENPR"
    End Class

    ''' <summary>
    ''' A line that can hold lines of its own, so batches can nest to any depth.
    ''' </summary>
    Public Class JournalLineDTO
        Inherits BusinessDTO
        Public ReadOnly Property Lines As New JournalLineList(Me)
        ''' <summary>
        ''' Children returns Lines, which lets the demo line limit walk every level. The setter
        ''' discards its value, so Children always stays this list.
        ''' </summary>
        Public Overrides Property Children As IChildrenList
            Get
                Return Lines
            End Get
            Set(value As IChildrenList)
            End Set
        End Property
    End Class

    Public Class JournalLineList
        Inherits BusinessListBase(Of JournalLineDTO)
        Public Sub New(owner As IEditableBusinessObject)
            ' The list's owner is the DTO that holds it.
            SetParent(owner)
        End Sub
    End Class

    ''' <summary>
    ''' The batch at the top that Save receives.
    ''' </summary>
    Public Class JournalBatchDTO
        Inherits MainBusinessDTO
        Public ReadOnly Property Lines As New JournalLineList(Me)
        Public Overrides Property Children As IChildrenList
            Get
                Return Lines
            End Get
            Set(value As IChildrenList)
            End Set
        End Property
    End Class

    ''' <summary>Saves as the IxleVo APIs do: the licence gate first, with the demo limit of 5 lines.</summary>
    Public Class JournalAPI
        Inherits BusinessAPI

        Public Property SavedBatches As Integer

        ''' <summary>
        ''' Supplies the product codes for the base API's licence checks.
        ''' </summary>
        Protected Overrides Function LicenceServiceFactory() As Licence.LicenceService
            Return New JournalLicence()
        End Function

        Public Overrides Function Save(batchDTO As MainBusinessDTO) As MainBusinessDTO
            ' Runs before anything is saved. A refused licence throws here, so SavedBatches counts
            ' only saves that passed the gate. The 5s give the demo limit of 5 lines named in the
            ' refusal message.
            CheckValidLicence(batchDTO, 5, 5, 5)
            SavedBatches += 1
            Return batchDTO
        End Function

        Public Overrides Function Validate(batchDTO As MainBusinessDTO) As IList(Of ErrorMessageDTO)
            ' Returns whatever the base API has gathered in ErrorList. ValidationTests reads its
            ' mapped validation messages through this.
            Return ErrorList
        End Function
    End Class

    Public Class LicenceGateTests

        ''' <summary>
        ''' Every API built here checks the standard product code, because it is marked
        ''' IsExcelerator.
        ''' </summary>
        Private Shared Function Api(summary As LicenceDataDTO) As JournalAPI
            Dim result As New JournalAPI() With {.LicenceCheck = New FakeLicenceCheck() With {.Summary = summary}}
            ' The Excel client marks every API it uses, as the modules do.
            DirectCast(result, ILicencingAPI).IsExcelerator = True
            Return result
        End Function

        ''' <summary>
        ''' All lineCount lines sit at the top level of the batch.
        ''' </summary>
        Private Shared Function Batch(lineCount As Integer) As JournalBatchDTO
            Dim result As New JournalBatchDTO()
            For i = 1 To lineCount
                result.Lines.Add(New JournalLineDTO())
            Next
            Return result
        End Function

        <Fact>
        Public Sub UnlicensedSaveIsRefused()
            Dim journals = Api(New LicenceDataDTO() With {.IsLicenced = False})
            Dim ex = Assert.ThrowsAny(Of Exception)(Sub() journals.Save(Batch(1)))
            ' The refusal message is the checked product code followed by the reason.
            Assert.Equal("E1000TSTSTPR Error: Product not licenced", ex.Message)
            Assert.Equal(0, journals.SavedBatches)
            ' Outside Excel the enterprise product code is checked.
            Dim server As New JournalAPI() With {.LicenceCheck = New FakeLicenceCheck() With {.Summary = New LicenceDataDTO()}}
            Assert.StartsWith("E1000TSTENPR", Assert.ThrowsAny(Of Exception)(Sub() server.Save(Batch(1))).Message)
        End Sub

        <Fact>
        Public Sub DemoLicenceSavesAtMostFiveLinesPerLevel()
            Dim exceeded As Integer = 0
            Dim journals = Api(New LicenceDataDTO() With {.IsLicenced = True, .LicenceType = LicenceType.Demo})
            ' The callback runs once for each save refused over the demo limit.
            journals.DemoLicenceExceeded = Sub() exceeded += 1

            ' The limit is inclusive: 5 lines save.
            journals.Save(Batch(5))
            Assert.Equal(1, journals.SavedBatches)

            ' A 6th line throws the licence exception and fires the callback once.
            Dim ex = Assert.Throws(Of PrileliaLicenceException)(Sub() journals.Save(Batch(6)))
            Assert.Equal("E1000TSTSTPR Error: Demo licences are limited to a maximum of 5 lines", ex.Message)
            Assert.Equal(1, exceeded)

            ' The limit holds on every level: 2 lines, one of them with 6 lines of its own.
            Dim nested = Batch(2)
            For i = 1 To 6
                nested.Lines(0).Lines.Add(New JournalLineDTO())
            Next
            Assert.Throws(Of PrileliaLicenceException)(Sub() journals.Save(nested))
            Assert.Equal(1, journals.SavedBatches)
        End Sub

        <Fact>
        Public Sub FullLicenceHasNoLineLimitAndReportsTheCheck()
            Dim checkedData As LicenceDataDTO = Nothing
            Dim journals = Api(New LicenceDataDTO() With {.IsLicenced = True, .LicenceType = LicenceType.Standard})
            ' LicenceChecked passes on the summary the check returned.
            AddHandler journals.LicenceChecked, Sub(api, data) checkedData = data
            ' 50 lines would break the demo limit. A standard licence applies no limit.
            journals.Save(Batch(50))
            Assert.Equal(1, journals.SavedBatches)
            Assert.True(checkedData.IsLicenced)
            ' IsDemoLicence follows the summary's LicenceType.
            Assert.False(journals.IsDemoLicence)
        End Sub

    End Class
End Namespace
