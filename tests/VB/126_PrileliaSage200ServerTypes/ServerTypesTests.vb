Imports Newtonsoft.Json
Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Server.Types
Imports Xunit

Namespace Sage200ServerTypes

    Public Class ServerTypesTests

        ' The add-in sends the job as JSON and the printing program reads Operation and Message
        ' from it; the module type has to become the printing program's job name.
        <Fact>
        Public Sub PrintJobReachesThePrintingProgramAsItsJob()
            ' ModuleType SalesReturns is the value expected to come back as the Operation
            ' "PrintSalesReturn". The top-level Layout is left empty, and only the print object's
            ' own Layout is checked on the far side.
            Dim sent As New PrintingProcessParameter With {
                .Company = "Demo",
                .ModuleType = ModuleTypeEnum.SalesReturns,
                .Layout = "",
                .PrintObject = New CommonPrintObject With {.DocumentNos = New List(Of String) From {"0000012", "0000013"}, .Layout = "SOP Return"}}

            ' A Json.NET round trip stands for the hop between the add-in and the printing
            ' program, so only what survives as JSON text is asserted.
            Dim received = JsonConvert.DeserializeObject(Of PrintingProcessParameter)(JsonConvert.SerializeObject(sent))

            Assert.Equal("PrintSalesReturn", received.Operation)
            Assert.Null(received.CloseProcess)
            ' Message holds the print object as JSON of its own, so it is deserialized a second
            ' time to reach the document numbers and layout.
            Dim job = JsonConvert.DeserializeObject(Of CommonPrintObject)(received.Message)
            ' Type was never set on the sent print object, so it arrives null.
            Assert.Null(job.Type)
            Assert.Equal({"0000012", "0000013"}, job.DocumentNos)
            Assert.Equal("SOP Return", job.Layout)
            ' A second module type, Customers, is checked to give "PrintCustomers" directly, with
            ' no round trip.
            Assert.Equal("PrintCustomers", New PrintingProcessParameter With {.ModuleType = ModuleTypeEnum.Customers}.Operation)
        End Sub

        <Fact>
        Public Sub SaveResultsAreCountedAndDescribed()
            Dim results As New ResultList From {
                New ResultDTO With {.IsNew = True},
                New ResultDTO With {.IsNew = False},
                New ResultDTO With {.IsNew = True, .IsDelete = False},
                New ResultDTO With {.IsDelete = True}}
            ' Updated counts every result that is not new, including the deleted one, which is why
            ' it is 2 and not 1.
            Assert.Equal(2, results.NoOfNewCustomers)
            Assert.Equal(2, results.NoOfUpdatedCustomers)
            Assert.Equal(1, results.NoOfItemsDeleted)
            ' The third result is new yet reads "Not deleted", so once IsDelete is given either
            ' way it decides the wording ahead of IsNew.
            Assert.Equal({"New", "Updated", "Not deleted", "Deleted"}, results.Select(Function(r) r.Description))
        End Sub

        <Fact>
        Public Sub AccessRefusalPointsAtTheSetUpHelp()
            Dim refusal As New Sage200AccessException("You cannot view account details..")
            Assert.Equal("You cannot view account details..", refusal.Message)
            ' The message passes through unchanged, and a help-page reference travels separately
            ' under the "HelpPage" key of the exception's Data.
            Assert.Contains("configure-sage-200-product", CStr(refusal.Data("HelpPage")))
        End Sub

    End Class

End Namespace
