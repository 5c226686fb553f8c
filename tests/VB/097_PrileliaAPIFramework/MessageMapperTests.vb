Imports System.Globalization
Imports Prilelia.API.Framework
Imports Prilelia.API.Framework.Validation
Imports Prilelia.DTO.Base
Imports Spring.Context.Support
Imports Xunit

Namespace APIFramework

    Public Class MessageMapperTests

        ''' <summary>
        ''' Builds a mapper whose message texts are registered under the invariant culture. "{0}" is
        ''' filled from the message's parameters.
        ''' </summary>
        Private Shared Function Mapper() As MessageMapper
            Dim messages As New StaticMessageSource()
            messages.AddMessage("AccountMissing", CultureInfo.InvariantCulture, "Account {0} is not on file")
            messages.AddMessage("JournalLine", CultureInfo.InvariantCulture, "Journal line {0}")
            messages.AddMessage("BatchExists", CultureInfo.InvariantCulture, "Batch {0} exists")
            Return New MessageMapper() With {.MessageSource = messages}
        End Function

        <Fact>
        Public Sub ErrorGetsItsTextContextAndParameters()
            ' The arguments are the message ID, the source ID 7 and the base parameter "A100".
            Dim dtoError As New DTOErrorMessage("AccountMissing", 7, "A100") With {
                .ErroneousProperties = New List(Of String) From {"AccountCode"},
                .GroupMessageID = "JournalLine", .GroupBaseParameters = {"3"}, .Company = "DEMO"}
            Dim mapped = Mapper().CreateErrorDTO(dtoError)
            Assert.IsNotType(Of WarningMessageDTO)(mapped)
            Assert.Equal("Account A100 is not on file", mapped.Description)
            Assert.True(mapped.IdMappedOK)
            Assert.Equal("Journal line 3", mapped.Context)
            Assert.Equal(7, mapped.SourceId)
            Assert.Equal("DEMO", mapped.Company)
            ' Parameters holds the base parameters followed by the erroneous property names.
            Assert.Equal({"A100", "AccountCode"}, mapped.Parameters)
        End Sub

        <Fact>
        Public Sub UnknownIdsAreReportedNotThrown()
            ' An unknown ID yields a marked description and IdMappedOK = False instead of an
            ' exception. An unknown group yields a fixed placeholder context.
            Dim mapped = Mapper().CreateErrorDTO(New DTOErrorMessage("NoSuchId", 1) With {.GroupMessageID = "NoSuchGroup"})
            Assert.Equal("NoSuchId (message ID not mapped)", mapped.Description)
            Assert.False(mapped.IdMappedOK)
            Assert.Equal("(GroupMessageNotFound)", mapped.Context)

            Dim fromServer As New ErrorMessageDTO() With {.MessageId = "NoSuchId", .Description = "kept", .GroupMessageID = "NoSuchGroup"}
            ' MapErrorMessage fills an existing DTO in place. When the ID is unknown, the
            ' description it already holds is kept and only the context reports the unmapped
            ' group.
            Mapper().MapErrorMessage(fromServer)
            Assert.Equal("kept", fromServer.Description)
            Assert.Equal("Context id NoSuchGroup not mapped", fromServer.Context)
        End Sub

        <Fact>
        Public Sub WarningsKeepTheirOptions()
            Dim options As New List(Of WarningOption) From {New WarningOption() With {.Id = "Ignore"}}
            ' A warning message is mapped to WarningMessageDTO, which keeps its options and its
            ' global-ignore flag.
            Dim mapped = Mapper().CreateErrorDTO(New DTOWarningMessage("BatchExists", 2, "B1") With {.OptionList = options, .AcceptsGlobalIgnore = True})
            Dim warning = Assert.IsType(Of WarningMessageDTO)(mapped)
            Assert.Equal("Batch B1 exists", warning.Description)
            ' The option list is passed on as the same instance.
            Assert.Same(options, warning.OptionList)
            Assert.True(warning.AcceptsGlobalIgnore)
        End Sub

    End Class
End Namespace
