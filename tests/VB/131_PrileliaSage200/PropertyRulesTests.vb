Imports Prilelia.API.Common.MetaData
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.API.Types.MetaData
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base.Core
Imports Prilelia.Sage200.Server.Types
Imports Xunit

Namespace Sage200

    ' A batch of accounts as the Enterprise modules' DTOs are built, checked against its metadata
    ' by 131's property validator.
    Public Class AccountRow
        Inherits CompanyBusinessDTO

        ''' <summary>
        ''' Reference is mandatory with a length of 8. An AccountRow with no reference fails as
        ''' missing, and ABBEYRETAIL, at 11 characters, fails on length.
        ''' </summary>
        <DTOField("Account Reference", 8, SpecialProperties.Mandatory)>
        Public Property Reference As String

        <DTOField("Name", 20)>
        Public Property Name As String
    End Class

    Public Class AccountRows
        Inherits BusinessListBase(Of AccountRow)
    End Class

    Public Class AccountBatch
        Inherits MainBusinessDTO

        <DTOField("Accounts", SpecialProperties.ChildList)>
        Public ReadOnly Property Rows As New AccountRows

        ''' <summary>
        ''' Children always returns Rows, and the setter discards any value.
        ''' </summary>
        Public Overrides Property Children As IChildrenList
            Get
                Return Rows
            End Get
            Set(value As IChildrenList)
            End Set
        End Property

        ''' <summary>
        ''' SetParent runs before the rows are added. The test finds each row's errors on the
        ''' batch's ErrorList.
        ''' </summary>
        Public Sub New(ParamArray accounts As AccountRow())
            Rows.SetParent(Me)
            For i = 0 To accounts.Length - 1
                ' SourceId is the row's 1-based position: ok is 1, missing is 2 and tooLong is 3.
                ' This is why the errors come back with source ids 2 and 3.
                accounts(i).SourceId = i + 1
                Rows.Add(accounts(i))
            Next
        End Sub
    End Class

    Public Class AccountMetaData
        Implements IMetaDataSource

        Public Function GetMetaData() As MetaDataDefinition Implements IMetaDataSource.GetMetaData
            ' The metadata is read from the attributes on AccountBatch and its child AccountRow.
            Return DTOUtils.GetDTOInformation(GetType(AccountBatch))
        End Function
    End Class

    Public Class PropertyRulesTests

        <Fact>
        Public Sub MissingAndTooLongValuesComeBackOnTheirRows()
            Dim validator As New Prilelia.Sage200.DTOPropertyValidatorBase(Of AccountRow) With {.MetaDataSource = New AccountMetaData()}
            Dim ok As New AccountRow With {.Reference = "ABB001", .Name = "Abbey Retail Ltd"}
            Dim missing As New AccountRow With {.Name = "No Reference Ltd"}
            Dim tooLong As New AccountRow With {.Reference = "ABBEYRETAIL", .Name = "Abbey"}
            Dim batch As New AccountBatch(ok, missing, tooLong)

            Assert.True(validator.Validate(ok))
            Assert.False(validator.Validate(missing))
            Assert.False(validator.Validate(tooLong))

            ' Only the two failing rows add errors, and they appear in the order Validate was
            ' called.
            Assert.Equal({"MandatoryDataMissing", "InvalidLengthString"}, batch.ErrorList.Select(Function(e) e.MessageId))
            Assert.Equal({2, 3}, batch.ErrorList.Select(Function(e) CInt(e.SourceId)))
            ' The second error's parameters include the value that was too long.
            Assert.Contains("ABBEYRETAIL", batch.ErrorList(1).Parameters)
        End Sub
    End Class
End Namespace
