Imports System.Globalization
Imports System.IO
Imports Prilelia.API.Framework
Imports Prilelia.API.Framework.Validation
Imports Prilelia.DTO.Base
Imports Spring.Context.Support
Imports Spring.Objects.Factory.Xml
Imports Xunit

Namespace APIFramework

    ''' <summary>
    ''' The DTO that both validators check. The SourceId it inherits is copied onto each message.
    ''' </summary>
    Public Class PostingLineDTO
        Inherits BusinessDTO
        Public Property Account As String
        Public Property Amount As Double
    End Class

    ''' <summary>A validator written as the IxleVo modules write theirs.</summary>
    Public Class AccountRequiredValidator
        Inherits DTOValidator(Of PostingLineDTO)

        ''' <summary>
        ''' Overridden to False, so a failure here does not count as critical.
        ''' PositiveAmountValidator keeps the default, which the test shows is critical.
        ''' </summary>
        Protected Overrides ReadOnly Property InternalIsCritical As Boolean = False

        Protected Overrides Function Validate(line As PostingLineDTO) As Boolean
            If String.IsNullOrWhiteSpace(line.Account) Then
                ' The message names the property whose value fills "{0}". With Amount = -3 the
                ' text becomes "No account for amount -3".
                AddMessage("AccountMissing", "Amount")
                Return False
            End If
            Return True
        End Function
    End Class

    Public Class PositiveAmountValidator
        Inherits DTOValidator(Of PostingLineDTO)

        Protected Overrides Function Validate(line As PostingLineDTO) As Boolean
            ' Zero fails as well as negatives.
            If line.Amount <= 0 Then
                AddMessage("AmountNotPositive", "Amount")
                Return False
            End If
            Return True
        End Function
    End Class

    Public Class ValidationTests

        ''' <summary>
        ''' The group's messages get the context "PostingLine" with parameter 2. Validators run in
        ''' listed order: the referenced account check, then the inline amount check. The error
        ''' order asserted below depends on this. Type names must match this namespace and assembly.
        ''' </summary>
        Private Const Configuration As String =
            "<objects xmlns='http://www.springframework.net' xmlns:p='http://www.prilelia.co.uk/schema/validation' xmlns:v='http://www.springframework.net/validation'>" &
            "  <object id='AccountRequired' type='Tests.APIFramework.AccountRequiredValidator, Prilelia.Tests.VB'/>" &
            "  <p:prileliaGroup id='LineValidator' group-message-id='PostingLine' group-base-parameters='2'>" &
            "    <v:ref name='AccountRequired'/>" &
            "    <object type='Tests.APIFramework.PositiveAmountValidator, Prilelia.Tests.VB'/>" &
            "  </p:prileliaGroup>" &
            "  <object id='messageSource' type='Spring.Context.Support.StaticMessageSource, Spring.Core'/>" &
            "</objects>"

        Private Shared Function Context() As XmlApplicationContext
            ' The parser for the p: elements must be registered before the XML is read.
            NamespaceParserRegistry.RegisterParser(GetType(PrileliaValidationParser))
            ' Each call writes a temp file with its own unique name. The file is deleted in
            ' Finally once the context has loaded or failed.
            Dim file As String = Path.Combine(Path.GetTempPath(), "097-validation-" & Guid.NewGuid().ToString("N") & ".xml")
            System.IO.File.WriteAllText(file, Configuration)
            Try
                Return New XmlApplicationContext(file)
            Finally
                System.IO.File.Delete(file)
            End Try
        End Function

        <Fact>
        Public Sub ConfiguredGroupCollectsMappedMessagesUntilACriticalFailure()
            Dim ctx = Context()
            ' This object is the context's message source, so texts added to it after loading are
            ' still found through ctx.
            Dim messages = DirectCast(ctx.GetObject("messageSource"), StaticMessageSource)
            messages.AddMessage("AccountMissing", CultureInfo.InvariantCulture, "No account for amount {0}")
            messages.AddMessage("AmountNotPositive", CultureInfo.InvariantCulture, "Amount {0} must be positive")
            messages.AddMessage("PostingLine", CultureInfo.InvariantCulture, "Line {0}")
            Dim group = DirectCast(ctx.GetObject("LineValidator"), PrileliaValidatorGroup)
            ' The API only supplies the error collection and its mapper here.
            Dim api As New JournalAPI() With {.MessageMapper = New MessageMapper() With {.MessageSource = ctx}}

            Assert.True(group.Validate(New PostingLineDTO() With {.Account = "A1", .Amount = 5}, api.ValidationErrors))
            ' A valid line adds nothing, so no errors are mapped.
            Assert.Empty(api.Validate(Nothing))

            ' The account check is not critical, so the amount check still runs; the amount check is.
            Dim line As New PostingLineDTO() With {.SourceId = 4, .Amount = -3}
            ' Both validators run. The account check is not critical, so its failure does not stop
            ' the amount check.
            Assert.False(group.Validate(line, api.ValidationErrors))
            Assert.True(group.CriticalValidatorFailed)
            Dim errors = api.Validate(Nothing)
            Assert.Equal({"No account for amount -3", "Amount -3 must be positive"}, errors.Select(Function(e) e.Description))
            Assert.All(errors, Sub(e) Assert.Equal("Line 2", e.Context))
            Assert.All(errors, Sub(e) Assert.Equal(4, e.SourceId))

            ' Only the account check fails: the critical amount check passes, so no critical failure.
            Assert.False(group.Validate(New PostingLineDTO() With {.Amount = 5}, api.ValidationErrors))
            ' CriticalValidatorFailed reflects the last Validate call, so it is reset here.
            Assert.False(group.CriticalValidatorFailed)
        End Sub

    End Class
End Namespace
