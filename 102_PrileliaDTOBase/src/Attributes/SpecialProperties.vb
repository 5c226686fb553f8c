Namespace Attributes
    ''' <summary>
    ''' The values are powers of two, so they can be combined. For example, ChildList Or Parent is
    ''' 6.
    ''' </summary>
    Public Enum SpecialProperties As Long
        ''' <summary>
        ''' Zero has no bit, so (value And None) is always 0 and HasFlag(None) is always True. To
        ''' check that no markers are set, compare the whole value with None.
        ''' </summary>
        None = 0
        MandatoryData = 1
        ChildList = 2
        Parent = 4
        ComplexType = 8
        [Array] = 16
        IsReadOnly = 32
        NotDBField = 64
        SimpleSubList = 128

        ' The same meanings under the names that the DTOs and the metadata code use.
        Mandatory = MandatoryData
        ''' <summary>
        ''' An alias has the same value as the member it names, so a stored number cannot show which
        ''' alias was written. ToString or Enum.GetName may return any of the equal names.
        ''' </summary>
        IsMandatory = MandatoryData
        ''' <summary>
        ''' AlwaysRequired is 1 Or 8 = 9, so a ComplexType test is also true on it. The plain
        ''' Mandatory aliases do not pass that test.
        ''' </summary>
        AlwaysRequired = MandatoryData Or ComplexType
        List = ChildList
        IsList = ChildList
        ListProperty = ChildList
        IsListProperty = ChildList
        IsBusinessList = ChildList
        IsCollection = ChildList
        Children = ChildList
        ChildrenList = ChildList
        CollectionList = ChildList
        Child = ChildList
        ChildDTOProperty = ChildList
        OneToManyChild = ChildList
        ChildSequenced = ChildList
        IsComplexDTO = ChildList
        ListPropertyAttribute = ChildList
        ''' <summary>
        ''' Parent Or NotDBField is 4 Or 64 = 68, so these four names also pass any NotDBField test.
        ''' A bare Parent (4) does not.
        ''' </summary>
        ParentProperty = Parent Or NotDBField
        ParentDTOProperty = Parent Or NotDBField
        ParentList = Parent Or NotDBField
        IsParentReference = Parent Or NotDBField
        IsComplexType = ComplexType
        IsComplex = ComplexType
        [Class] = ComplexType
        [Object] = ComplexType
        SubObject = ComplexType
        DTOObject = ComplexType
        ChildObject = ComplexType
        OneToOneChild = ComplexType
        Embedded = ComplexType
        TreatAsOneItem = ComplexType
        ChildObjectEvenIfEmpty = ComplexType
        ''' <summary>
        ''' IsArray is 16 Or 2 = 18, so it counts as a ChildList. ArrayProperty is 16 alone and does
        ''' not.
        ''' </summary>
        IsArray = [Array] Or ChildList
        ArrayProperty = [Array]
        [ReadOnly] = IsReadOnly
        ReadOnlyDTO = IsReadOnly Or ComplexType
        DisplayOnly = IsReadOnly
        NotEditable = IsReadOnly
        NotPersisted = NotDBField
        SubList = SimpleSubList
        IsSubList = SimpleSubList

        ' Further markers; each has a bit of its own. Those that the DTOs set on child lists, related
        ' objects or back-references also carry ChildList, ComplexType or NotDBField, which the
        ' metadata readers go by.
        Key = 256L
        KeyField = Key
        IsKey = Key
        PrimaryKey = Key
        MainKey = Key
        AdditionalKeyPart = Key
        ''' <summary>
        ''' PrimaryKeyOnly is ComplexType (8) and carries no Key bit, so a Key test on it is false.
        ''' </summary>
        PrimaryKeyOnly = ComplexType
        Calculated = 512L
        IsCalculated = Calculated
        ''' <summary>
        ''' Hidden is 1024 Or 64 = 1088, and (value And Hidden) &lt;&gt; 0 is already true for any
        ''' NotDBField value. To test for Hidden itself, use (value And Hidden) = Hidden.
        ''' </summary>
        Hidden = 1024L Or NotDBField
        HiddenProperty = Hidden
        Ignore = 2048L
        IgnoreProperty = Ignore
        SkipProperty = Ignore
        Exclude = Ignore
        LookUp = 4096L
        SourceLookup = LookUp
        LookupDTOProperty = LookUp
        Searchable = 8192L
        OnlySearch = Searchable Or ComplexType
        CriteriaField = Searchable
        DoNotUpdate = 16384L
        DoNotExport = 32768L
        DoNotImport = 65536L
        Deleted = 131072L
        Id = 262144L
        IsArrayElement = 524288L
        IsNonFixedLengthString = 1048576L
        FixedLengthString = 2097152L
        MultipleProperty = 4194304L
        NoChange = 8388608L
        NotInUse = 16777216L
        RuntimeList = 33554432L
        UpdateOnly = 67108864L
        HasList = 134217728L
        MonthEnd = 268435456L
        Balance = 536870912L
        Command = 1073741824L
        ''' <summary>
        ''' 2147483648 is 2^31, past the Integer range, so this member and every one after it need
        ''' the Long base type.
        ''' </summary>
        CustomSubResult = 2147483648L
        DbField = 4294967296L
        DbRelationship = 8589934592L Or ComplexType
        ForeignKey = 17179869184L Or NotDBField
        Link = 34359738368L Or ChildList
        SideBySide = 68719476736L Or ComplexType
        TableData = 137438953472L Or ChildList
        Transaction = 274877906944L
        PurchaseLedger = 549755813888L
        RightPaddingOnly = 1099511627776L
        PromptOnNewRec = 2199023255552L
        InitialiseAllItem = 4398046511104L
        InitialiseAllowNewItems = 8796093022208L
        AutoCreateOnLoad = 17592186044416L
        NewInstanceOnInit = 35184372088832L
        IgnoreProblemsIfFetchJoinedRecordIsAbsent = 70368744177664L
        IgnoreInBatchModification = 140737488355328L
        Internal = 281474976710656L Or ComplexType
        ExtendedProperty = 562949953421312L Or ChildList
        ProtectFromColumnChooser = 1125899906842624L Or ChildList
        AllowSubFormExtraColumns = 2251799813685248L Or ChildList
        LineData = 4503599627370496L
        Details = 9007199254740992L
        SubResultSectionDisplay = 18014398509481984L
        INCLUDED = 36028797018963968L
        CollectionObject = 72057594037927936L
        LocalCollection = 144115188075855872L
        ''' <summary>
        ''' All is bit 2^58 plus ComplexType, not the union of the markers. So (value And All) = All
        ''' holds only where those two bits are set.
        ''' </summary>
        All = 288230376151711744L Or ComplexType
        SecretField = 576460752303423488L Or ChildList
        ''' <summary>
        ''' NoCreate uses bit 2^60, the highest bit taken. Bits 2^61 and 2^62 are free, and 2^63 is
        ''' the Long sign bit.
        ''' </summary>
        NoCreate = 1152921504606846976L Or ComplexType
    End Enum
End Namespace
