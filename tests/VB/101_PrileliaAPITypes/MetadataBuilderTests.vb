Imports Prilelia.API.Types.MetaData
Imports Prilelia.DTO.Base.Attributes
Imports Xunit

Namespace APITypes

    ''' <summary>
    ''' Base DTO for the metadata tests: Account is mandatory with length 8, Name has length 30, and
    ''' Balance is read-only. Account and Name are Overridable, so a derived type can re-declare
    ''' them with override attributes.
    ''' </summary>
    Public Class AccountDTO
        <DTOField("Account", 8, SpecialProperties.Mandatory)>
        Public Overridable Property Account As String
        <DTOField("Name", 30)>
        Public Overridable Property Name As String
        <DTOField("Balance", 0, SpecialProperties.ReadOnly)>
        Public Property Balance As Decimal
    End Class

    ''' <summary>
    ''' Re-declares the inherited properties only to carry overrides: Account loses its mandatory
    ''' flag and Name is hidden. A hidden field is left out of this type's definition entirely.
    ''' </summary>
    Public Class SupplierAccountDTO
        Inherits AccountDTO
        <DTOFieldOverride(OverrideType.IsMandatory, False)>
        Public Overrides Property Account As String
        <DTOFieldOverride(OverrideType.IsHidden, True)>
        Public Overrides Property Name As String
    End Class

    ''' <summary>
    ''' Puts the SubList flag on an Integer, which is not a collection, so building its metadata
    ''' throws SubListTypeException.
    ''' </summary>
    Public Class BadSubListDTO
        <DTOField("Lines", SpecialProperties.SubList)>
        Public Property Lines As Integer
    End Class

    ''' <summary>
    ''' Shadows the decimal Balance with a String of length 10 and adds a nullable enum. The builder
    ''' must look through Nullable to report Status as PropertyType.Enum.
    ''' </summary>
    Public Class StatusAccountDTO
        Inherits AccountDTO
        <DTOField("Balance", 10)>
        Public Shadows Property Balance As String
        <DTOField("Status", 1)>
        Public Property Status As DayOfWeek?
    End Class

    ''' <summary>
    ''' An array field whose third attribute argument gives the default ArrayLength of 3, unless the
    ''' caller passes another size.
    ''' </summary>
    Public Class OrderDTO
        <DTOFieldArray("Lines", 0, 3)>
        Public Property Lines As List(Of AccountDTO)
    End Class

    Public Class MetadataBuilderTests

        ''' <summary>
        ''' Looks a field up by name. SingleOrDefault gives Nothing when no field has that name,
        ''' which the hidden-field and other-namespace checks rely on. It throws if two fields share
        ''' the name.
        ''' </summary>
        Private Shared Function Field(definition As MetaDataDefinition, name As String) As MetaDataField
            Return definition.Cast(Of MetaDataField).SingleOrDefault(Function(f) f.Name = name)
        End Function

        <Fact>
        Public Sub FieldFlagsBecomeMetadata()
            Dim definition = New AttributeBasedMetadataBuilder().GetDTOInformation(GetType(AccountDTO))
            Assert.True(Field(definition, "Account").IsMandatory)
            Assert.Equal(8, Field(definition, "Account").DataLength)
            Assert.False(Field(definition, "Name").IsMandatory)
            Assert.True(Field(definition, "Balance").IsReadonly)
        End Sub

        <Fact>
        Public Sub OverridesOnADerivedTypeChangeOnlyThatType()
            Dim builder As New AttributeBasedMetadataBuilder()
            Dim supplier = builder.GetDTOInformation(GetType(SupplierAccountDTO))
            Assert.False(Field(supplier, "Account").IsMandatory)
            ' Name is hidden on this type, so the definition has no field for it at all; it is not
            ' merely flagged.
            Assert.Null(Field(supplier, "Name"))
            ' The base type is built after the derived one on the same builder. Its Account still
            ' comes back mandatory, so the override did not leak into the base definition.
            Dim account = builder.GetDTOInformation(GetType(AccountDTO))
            Assert.True(Field(account, "Account").IsMandatory)
        End Sub

        <Fact>
        Public Sub SubListOnANonCollectionIsRefused()
            Dim builder As New AttributeBasedMetadataBuilder()
            Assert.Throws(Of SubListTypeException)(Sub() builder.GetDTOInformation(GetType(BadSubListDTO)))
        End Sub

        ' Metadata is built per type: a same-named DTO of another namespace, a shadowed property
        ' and a nullable enum each get their own field.
        <Fact>
        Public Sub EachTypeGetsItsOwnFields()
            Dim builder As New AttributeBasedMetadataBuilder()
            Assert.NotNull(Field(builder.GetDTOInformation(GetType(AccountDTO)), "Balance"))
            ' This type shares the short name AccountDTO with the type above. It has Currency and
            ' no Balance, so definitions are kept by full type and not by short name.
            Dim ledgerAccount = builder.GetDTOInformation(GetType(Ledger.AccountDTO))
            Assert.NotNull(Field(ledgerAccount, "Currency"))
            Assert.Null(Field(ledgerAccount, "Balance"))
            Dim status = builder.GetDTOInformation(GetType(StatusAccountDTO))
            Assert.Equal(PropertyType.Enum, Field(status, "Status").PropertyType)
        End Sub

        <Fact>
        Public Sub AChangedArraySizeIsUsedAndLeavesTheCachedDefinitionAlone()
            Dim builder As New AttributeBasedMetadataBuilder()
            Assert.Equal(3, Field(builder.GetDTOInformation(GetType(OrderDTO)), "Lines").ArrayLength)
            ' Size overrides are keyed "TypeName.PropertyName". Here "OrderDTO.Lines" maps to 5,
            ' which replaces the attribute's 3 for this call only.
            Dim changed = builder.GetDTOInformation(GetType(OrderDTO), New Dictionary(Of String, Integer) From {{"OrderDTO.Lines", 5}})
            Assert.Equal(5, Field(changed, "Lines").ArrayLength)
            ' A later call without overrides gets 3 again, so the override produced a separate
            ' definition and did not change the cached one.
            Assert.Equal(3, Field(builder.GetDTOInformation(GetType(OrderDTO)), "Lines").ArrayLength)
        End Sub

    End Class
End Namespace

Namespace APITypes.Ledger

    ''' <summary>
    ''' Same short name as APITypes.AccountDTO, declared in another namespace with a single Currency
    ''' field of length 3.
    ''' </summary>
    Public Class AccountDTO
        <DTOField("Currency", 3)>
        Public Property Currency As String
    End Class

End Namespace
