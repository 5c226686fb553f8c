''' <summary>
''' Holds one journal page as 228 separate properties: 11 page-level values, plus seven numbered
''' groups of 31 slots each (7 × 31 = 217). Every member is a plain field with a getter and setter
''' that pass the value straight through. Nothing is validated, trimmed, defaulted or cross-checked,
''' so whoever fills or reads the object must keep the fields consistent.
''' </summary>
Public Class NLjrnlkDDTO

    ''' <summary>
    ''' Visual Basic names are case-insensitive. A new field or property that differs from an
    ''' existing one only in letter case, such as _journalno next to _JournalNo, is a duplicate
    ''' declaration, not a second member.
    ''' </summary>
    Private _JournalNo As String
    ''' <summary>
    ''' The journal number is text, so leading zeros and padding are kept as given. "0042" and "42"
    ''' are different values, and ordinal ordering puts "100" before "99".
    ''' </summary>
    Public Property JournalNo() As String
        Get
            ' The getter returns the field exactly as stored. The class declares no constructor
            ' and no field initializers, so on a new instance this yields Nothing until something
            ' assigns JournalNo. Reading the property never creates, trims or pads a value, and
            ' reading it any number of times leaves the field untouched.
            Return _JournalNo
        End Get
        Set(ByVal value As String)
            ' The setter stores the string reference it receives. Strings are immutable, so the
            ' caller cannot later alter the stored value through that string.
            _JournalNo = value
        End Set
    End Property

    ''' <summary>
    ''' PageNo is the only member that is not a string. It defaults to 0 and accepts any Int32,
    ''' including zero and negatives, so a page number of 0 cannot be told apart from one that was
    ''' never set.
    ''' </summary>
    Private _PageNo As Integer
    ''' <summary>
    ''' PageNo is an Int32 whose range runs from -2147483648 to 2147483647. Arithmetic done by
    ''' callers is not guarded here. For example, PageNo + 1 when PageNo is 2147483647 raises
    ''' OverflowException in Visual Basic unless the project removes integer overflow checks. With
    ''' Option Strict On, assigning text such as "12" needs an explicit CInt or Integer.Parse, and
    ''' Integer.Parse("") fails with FormatException before the setter is ever reached.
    ''' </summary>
    Public Property PageNo() As Integer
        Get
            ' Integer is a value type, so the getter hands back a copy. Incrementing that copy in
            ' a local variable leaves _PageNo unchanged until the new number is passed back
            ' through the setter.
            Return _PageNo
        End Get
        Set(ByVal value As Integer)
            ' Every Int32 is stored as given, so 0, -3 and 2147483647 are all kept. Assigning
            ' Nothing to PageNo in Visual Basic stores 0, because Nothing converts to a value
            ' type's default. After PageNo = Nothing the getter returns 0, the same result as on a
            ' fresh instance.
            _PageNo = value
        End Set
    End Property

    ''' <summary>
    ''' Each backing field in the class is its property's name with a leading underscore, and a new
    ''' member can keep that pairing. Turning one of these properties into an auto-implemented
    ''' property while leaving its field in place does not compile. Visual Basic generates a hidden
    ''' backing field named with the same leading underscore, which clashes with the explicit one.
    ''' </summary>
    Private _JournalTypelk As String
    ''' <summary>
    ''' The property is named JournalTypelk, with the lk ending, so Type.GetProperty("JournalType")
    ''' returns Nothing. Reflection lookups are also case-sensitive unless BindingFlags.IgnoreCase
    ''' is passed, so "JournalTypeLK" misses too. Visual Basic source code can still reach it under
    ''' any casing, because the language ignores case in identifiers.
    ''' </summary>
    Public Property JournalTypelk() As String
        Get
            ' The getter returns the stored text untouched. A value set as "AB " comes back with
            ' its trailing space, and "ab" and "AB" remain two different stored values.
            Return _JournalTypelk
        End Get
        Set(ByVal value As String)
            ' The setter replaces the previous value outright, with no history kept. Assigning
            ' Nothing returns the field to the same state as a field that was never set, so a
            ' reader cannot tell a cleared value from one never assigned.
            _JournalTypelk = value
        End Set
    End Property

    ''' <summary>
    ''' Like every string member here, an unset value is Nothing, not an empty string. The Visual
    ''' Basic = operator treats Nothing and "" as equal, but String.Equals and ordinal comparers do
    ''' not, so the comparison used decides whether the two count as the same.
    ''' </summary>
    Private _originalJournal As String
    ''' <summary>
    ''' OriginalJournal is independent of JournalNo. The class does not require it to differ from
    ''' JournalNo or to be set together with it, and it does not require it to have any particular
    ''' form. Setting either one leaves the other as it was.
    ''' </summary>
    Public Property OriginalJournal() As String
        Get
            ' For an unset value this returns Nothing, so calling a member such as .Trim() or
            ' .Length directly on the result throws NullReferenceException. Readers guard with
            ' String.IsNullOrEmpty, an If(value, "") fallback or the ?. operator before using the
            ' text.
            Return _originalJournal
        End Get
        Set(ByVal value As String)
            _originalJournal = value
        End Set
    End Property
    Private _SourceCompany As String
    ''' <summary>
    ''' SourceCompany and SourceLedger sit side by side, but no check ties them together. A ledger
    ''' can be set while the company is Nothing, and the two can hold any combination of strings.
    ''' </summary>
    Public Property SourceCompany() As String
        Get
            Return _SourceCompany
        End Get
        Set(ByVal value As String)
            ' Assigning SourceCompany resets no other member. When one instance is reused for a
            ' second page, every value from the first page stays in place until it is overwritten,
            ' and this includes the 217 numbered slots.
            _SourceCompany = value
        End Set
    End Property
    Private _SourceLedger As String
    ''' <summary>
    ''' SourceLedger follows the same pass-through rule. Text is kept with its original case and
    ''' spacing, and nothing restricts which characters or lengths are accepted.
    ''' </summary>
    Public Property SourceLedger() As String
        Get
            Return _SourceLedger
        End Get
        Set(ByVal value As String)
            ' Comparisons of the stored ledger text depend on the comparer the caller picks.
            ' StringComparer.OrdinalIgnoreCase treats "ab" and "AB" as equal, while the default
            ' ordinal comparison does not. Neither comparer treats "ab" and "ab " as equal.
            _SourceLedger = value
        End Set
    End Property
    ''' <summary>
    ''' The five H-prefixed members are page-level values, and this class ties them to no numbered
    ''' slot. The numbered groups have same-named counterparts for the suffix, transaction type,
    ''' transaction code and project status, but none for the document number.
    ''' </summary>
    Private _hdocumentnumber As String
    ''' <summary>
    ''' Hdocumentnumber capitalises only its first letter. GetProperty("HDocumentNumber") therefore
    ''' returns Nothing under the default case-sensitive binding, while
    ''' GetProperty("Hdocumentnumber") and any lookup with BindingFlags.IgnoreCase find it.
    ''' </summary>
    Public Property Hdocumentnumber() As String
        Get
            Return _hdocumentnumber
        End Get
        Set(ByVal value As String)
            ' The stored page-level document number is not copied into any DocumentNumSuf slot,
            ' and no slot is checked against it. The page value and the slot values can disagree
            ' without any error.
            _hdocumentnumber = value
        End Set
    End Property

    Private _hdocumentsuffix As String
    ''' <summary>
    ''' Hdocumentsuffix and the numbered suffix group use different stems. Removing the H and
    ''' appending a slot number gives "documentsuffix07", which matches no property. The numbered
    ''' group is named DocumentNumSuf, so name-building code must map the suffix field to that stem
    ''' explicitly.
    ''' </summary>
    Public Property Hdocumentsuffix() As String
        Get
            Return _hdocumentsuffix
        End Get
        Set(ByVal value As String)
            _hdocumentsuffix = value
        End Set
    End Property

    Private _htransactiontype As String
    ''' <summary>
    ''' The H-prefixed transaction type does line up with its numbered group by name. Dropping the H
    ''' gives "transactiontype", and appending "05" gives "transactiontype05". That string matches
    ''' TransactionType05 only with a case-insensitive lookup such as BindingFlags.IgnoreCase,
    ''' because the slot property is spelled with capital T letters.
    ''' </summary>
    Public Property Htransactiontype() As String
        Get
            Return _htransactiontype
        End Get
        Set(ByVal value As String)
            _htransactiontype = value
        End Set
    End Property

    Private _htransactioncode As String
    ''' <summary>
    ''' The same name mapping holds for codes. "Htransactioncode" minus the H, plus "12", yields
    ''' "transactioncode12", which matches TransactionCode12 only when case is ignored.
    ''' </summary>
    Public Property Htransactioncode() As String
        Get
            Return _htransactioncode
        End Get
        Set(ByVal value As String)
            _htransactioncode = value
        End Set
    End Property

    Private _hprojectstatus As String
    ''' <summary>
    ''' Hprojectstatus is the last H-prefixed member. The 11 page-level values are JournalNo,
    ''' PageNo, JournalTypelk, OriginalJournal, SourceCompany, SourceLedger and these five H
    ''' members. Every member declared after this one belongs to a numbered group.
    ''' </summary>
    Public Property Hprojectstatus() As String
        Get
            ' The getter returns only the page-level status. It never looks at any ProjectStatus
            ' slot, so an unset Hprojectstatus reads as Nothing even when every numbered status
            ' slot is filled.
            Return _hprojectstatus
        End Get
        Set(ByVal value As String)
            _hprojectstatus = value
        End Set
    End Property

    ''' <summary>
    ''' This is the first of seven parallel groups, each declared as separate properties for slots
    ''' 01 to 31 rather than as an array. A slot's name carries its number as two digits: slot 7 is
    ''' DocumentNumSuf07 and slot 31 is DocumentNumSuf31. Code that builds these names from an index
    ''' must pad single digits, or "DocumentNumSuf7" will match nothing.
    ''' </summary>
    Private _DocumentNumSuf01 As String
    ''' <summary>
    ''' Slots are numbered from 1, and there is no slot 00. A zero-based loop index i maps to the
    ''' name suffix (i + 1).ToString("00"), so i = 0 reaches DocumentNumSuf01 and i = 30 reaches
    ''' DocumentNumSuf31.
    ''' </summary>
    Public Property DocumentNumSuf01() As String
        Get
            Return _DocumentNumSuf01
        End Get
        Set(ByVal value As String)
            ' Each slot setter writes only its own field, and the class keeps no count of used
            ' slots. Take a reader that counts slots until the first Nothing. If slots 01 and 02
            ' are set, 03 is Nothing and 04 is set, it reports 2 slots in use and skips slot 04. A
            ' reader that checks all 31 slots reports 3.
            _DocumentNumSuf01 = value
        End Set
    End Property

    Private _DocumentNumSuf02 As String
    Public Property DocumentNumSuf02() As String
        Get
            Return _DocumentNumSuf02
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf02 = value
        End Set
    End Property

    Private _DocumentNumSuf03 As String
    Public Property DocumentNumSuf03() As String
        Get
            Return _DocumentNumSuf03
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf03 = value
        End Set
    End Property

    Private _DocumentNumSuf04 As String
    Public Property DocumentNumSuf04() As String
        Get
            Return _DocumentNumSuf04
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf04 = value
        End Set
    End Property

    Private _DocumentNumSuf05 As String
    Public Property DocumentNumSuf05() As String
        Get
            Return _DocumentNumSuf05
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf05 = value
        End Set
    End Property

    Private _DocumentNumSuf06 As String
    ''' <summary>
    ''' Type.GetProperties does not guarantee that properties come back in declaration order. Code
    ''' that walks slots 01 to 31 in sequence builds each name from its number rather than relying
    ''' on the order of the returned array.
    ''' </summary>
    Public Property DocumentNumSuf06() As String
        Get
            Return _DocumentNumSuf06
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf06 = value
        End Set
    End Property

    Private _DocumentNumSuf07 As String
    Public Property DocumentNumSuf07() As String
        Get
            Return _DocumentNumSuf07
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf07 = value
        End Set
    End Property

    Private _DocumentNumSuf08 As String
    Public Property DocumentNumSuf08() As String
        Get
            Return _DocumentNumSuf08
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf08 = value
        End Set
    End Property

    Private _DocumentNumSuf09 As String
    Public Property DocumentNumSuf09() As String
        Get
            Return _DocumentNumSuf09
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf09 = value
        End Set
    End Property

    Private _DocumentNumSuf10 As String
    Public Property DocumentNumSuf10() As String
        Get
            Return _DocumentNumSuf10
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf10 = value
        End Set
    End Property

    Private _DocumentNumSuf11 As String
    ''' <summary>
    ''' Nothing here synchronises access, so no getter or setter takes a lock. Two threads writing
    ''' different slots touch different fields, but a thread reading the object while another fills
    ''' it can see a mix of old and new slot values.
    ''' </summary>
    Public Property DocumentNumSuf11() As String
        Get
            Return _DocumentNumSuf11
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf11 = value
        End Set
    End Property

    Private _DocumentNumSuf12 As String
    Public Property DocumentNumSuf12() As String
        Get
            Return _DocumentNumSuf12
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf12 = value
        End Set
    End Property

    Private _DocumentNumSuf13 As String
    Public Property DocumentNumSuf13() As String
        Get
            Return _DocumentNumSuf13
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf13 = value
        End Set
    End Property

    Private _DocumentNumSuf14 As String
    Public Property DocumentNumSuf14() As String
        Get
            Return _DocumentNumSuf14
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf14 = value
        End Set
    End Property

    Private _DocumentNumSuf15 As String
    Public Property DocumentNumSuf15() As String
        Get
            Return _DocumentNumSuf15
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf15 = value
        End Set
    End Property

    Private _DocumentNumSuf16 As String
    ''' <summary>
    ''' The class does not override Equals or GetHashCode, so Object.Equals compares references. Two
    ''' instances holding the same 228 values are not equal, and using instances as dictionary keys
    ''' matches only the very same object.
    ''' </summary>
    Public Property DocumentNumSuf16() As String
        Get
            Return _DocumentNumSuf16
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf16 = value
        End Set
    End Property

    Private _DocumentNumSuf17 As String
    Public Property DocumentNumSuf17() As String
        Get
            Return _DocumentNumSuf17
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf17 = value
        End Set
    End Property

    Private _DocumentNumSuf18 As String
    Public Property DocumentNumSuf18() As String
        Get
            Return _DocumentNumSuf18
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf18 = value
        End Set
    End Property

    Private _DocumentNumSuf19 As String
    Public Property DocumentNumSuf19() As String
        Get
            Return _DocumentNumSuf19
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf19 = value
        End Set
    End Property

    Private _DocumentNumSuf20 As String
    Public Property DocumentNumSuf20() As String
        Get
            Return _DocumentNumSuf20
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf20 = value
        End Set
    End Property

    Private _DocumentNumSuf21 As String
    ''' <summary>
    ''' The setters raise no change notification, and the class does not implement
    ''' INotifyPropertyChanged. A data-bound control showing DocumentNumSuf21 does not refresh by
    ''' itself when code assigns the property.
    ''' </summary>
    Public Property DocumentNumSuf21() As String
        Get
            Return _DocumentNumSuf21
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf21 = value
        End Set
    End Property

    Private _DocumentNumSuf22 As String
    Public Property DocumentNumSuf22() As String
        Get
            Return _DocumentNumSuf22
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf22 = value
        End Set
    End Property

    Private _DocumentNumSuf23 As String
    Public Property DocumentNumSuf23() As String
        Get
            Return _DocumentNumSuf23
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf23 = value
        End Set
    End Property

    Private _DocumentNumSuf24 As String
    Public Property DocumentNumSuf24() As String
        Get
            Return _DocumentNumSuf24
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf24 = value
        End Set
    End Property

    Private _DocumentNumSuf25 As String
    Public Property DocumentNumSuf25() As String
        Get
            Return _DocumentNumSuf25
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf25 = value
        End Set
    End Property

    Private _DocumentNumSuf26 As String
    Public Property DocumentNumSuf26() As String
        Get
            Return _DocumentNumSuf26
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf26 = value
        End Set
    End Property

    Private _DocumentNumSuf27 As String
    Public Property DocumentNumSuf27() As String
        Get
            Return _DocumentNumSuf27
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf27 = value
        End Set
    End Property

    Private _DocumentNumSuf28 As String
    Public Property DocumentNumSuf28() As String
        Get
            Return _DocumentNumSuf28
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf28 = value
        End Set
    End Property

    Private _DocumentNumSuf29 As String
    Public Property DocumentNumSuf29() As String
        Get
            Return _DocumentNumSuf29
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf29 = value
        End Set
    End Property

    Private _DocumentNumSuf30 As String
    Public Property DocumentNumSuf30() As String
        Get
            Return _DocumentNumSuf30
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf30 = value
        End Set
    End Property

    Private _DocumentNumSuf31 As String
    ''' <summary>
    ''' Slot 31 is the highest suffix slot. A name built for slot 32 gives "DocumentNumSuf32", for
    ''' which Type.GetProperty returns Nothing. Calling GetValue or SetValue on that result then
    ''' throws NullReferenceException, so index loops stop at 31.
    ''' </summary>
    Public Property DocumentNumSuf31() As String
        Get
            Return _DocumentNumSuf31
        End Get
        Set(ByVal value As String)
            _DocumentNumSuf31 = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing in the class links slots across groups. Keeping TransactionType05 aligned with
    ''' DocumentNumSuf05, TransactionCode05 and the other 05 slots is up to the code that fills
    ''' them, and setting one slot never clears or updates another.
    ''' </summary>
    Private _TransactionType01 As String
    ''' <summary>
    ''' Whether a slot counts as in use depends on which group a reader checks. Suppose
    ''' TransactionType05 holds "X" and DocumentNumSuf05 is Nothing. Slot 05 then appears used to a
    ''' reader testing the type group and unused to one testing the suffix group.
    ''' </summary>
    Public Property TransactionType01() As String
        Get
            Return _TransactionType01
        End Get
        Set(ByVal value As String)
            _TransactionType01 = value
        End Set
    End Property

    Private _TransactionType02 As String
    Public Property TransactionType02() As String
        Get
            Return _TransactionType02
        End Get
        Set(ByVal value As String)
            _TransactionType02 = value
        End Set
    End Property

    Private _TransactionType03 As String
    Public Property TransactionType03() As String
        Get
            Return _TransactionType03
        End Get
        Set(ByVal value As String)
            _TransactionType03 = value
        End Set
    End Property

    Private _TransactionType04 As String
    Public Property TransactionType04() As String
        Get
            Return _TransactionType04
        End Get
        Set(ByVal value As String)
            _TransactionType04 = value
        End Set
    End Property

    Private _TransactionType05 As String
    Public Property TransactionType05() As String
        Get
            Return _TransactionType05
        End Get
        Set(ByVal value As String)
            _TransactionType05 = value
        End Set
    End Property

    Private _TransactionType06 As String
    Public Property TransactionType06() As String
        Get
            Return _TransactionType06
        End Get
        Set(ByVal value As String)
            _TransactionType06 = value
        End Set
    End Property

    Private _TransactionType07 As String
    Public Property TransactionType07() As String
        Get
            Return _TransactionType07
        End Get
        Set(ByVal value As String)
            _TransactionType07 = value
        End Set
    End Property

    Private _TransactionType08 As String
    Public Property TransactionType08() As String
        Get
            Return _TransactionType08
        End Get
        Set(ByVal value As String)
            _TransactionType08 = value
        End Set
    End Property

    Private _TransactionType09 As String
    Public Property TransactionType09() As String
        Get
            Return _TransactionType09
        End Get
        Set(ByVal value As String)
            _TransactionType09 = value
        End Set
    End Property

    Private _TransactionType10 As String
    Public Property TransactionType10() As String
        Get
            Return _TransactionType10
        End Get
        Set(ByVal value As String)
            ' The class has no copy method, so duplicating a page means copying all 228 members
            ' one by one, or calling MemberwiseClone, which is only reachable from inside the
            ' class or a class derived from it. A shallow copy shares the string instances, but
            ' strings cannot be changed in place. Each copy's setters therefore affect only that
            ' copy.
            _TransactionType10 = value
        End Set
    End Property

    Private _TransactionType11 As String
    Public Property TransactionType11() As String
        Get
            Return _TransactionType11
        End Get
        Set(ByVal value As String)
            _TransactionType11 = value
        End Set
    End Property

    Private _TransactionType12 As String
    Public Property TransactionType12() As String
        Get
            Return _TransactionType12
        End Get
        Set(ByVal value As String)
            _TransactionType12 = value
        End Set
    End Property

    Private _TransactionType13 As String
    Public Property TransactionType13() As String
        Get
            Return _TransactionType13
        End Get
        Set(ByVal value As String)
            _TransactionType13 = value
        End Set
    End Property

    Private _TransactionType14 As String
    Public Property TransactionType14() As String
        Get
            Return _TransactionType14
        End Get
        Set(ByVal value As String)
            _TransactionType14 = value
        End Set
    End Property

    Private _TransactionType15 As String
    Public Property TransactionType15() As String
        Get
            Return _TransactionType15
        End Get
        Set(ByVal value As String)
            _TransactionType15 = value
        End Set
    End Property

    Private _TransactionType16 As String
    Public Property TransactionType16() As String
        Get
            Return _TransactionType16
        End Get
        Set(ByVal value As String)
            _TransactionType16 = value
        End Set
    End Property

    Private _TransactionType17 As String
    Public Property TransactionType17() As String
        Get
            Return _TransactionType17
        End Get
        Set(ByVal value As String)
            _TransactionType17 = value
        End Set
    End Property

    Private _TransactionType18 As String
    Public Property TransactionType18() As String
        Get
            Return _TransactionType18
        End Get
        Set(ByVal value As String)
            _TransactionType18 = value
        End Set
    End Property

    Private _TransactionType19 As String
    Public Property TransactionType19() As String
        Get
            Return _TransactionType19
        End Get
        Set(ByVal value As String)
            _TransactionType19 = value
        End Set
    End Property

    Private _TransactionType20 As String
    Public Property TransactionType20() As String
        Get
            Return _TransactionType20
        End Get
        Set(ByVal value As String)
            _TransactionType20 = value
        End Set
    End Property

    Private _TransactionType21 As String
    ''' <summary>
    ''' Setting TransactionType21 stores text only. No list of allowed types exists here, so a
    ''' misspelt value is kept exactly as given.
    ''' </summary>
    Public Property TransactionType21() As String
        Get
            Return _TransactionType21
        End Get
        Set(ByVal value As String)
            _TransactionType21 = value
        End Set
    End Property

    Private _TransactionType22 As String
    Public Property TransactionType22() As String
        Get
            Return _TransactionType22
        End Get
        Set(ByVal value As String)
            _TransactionType22 = value
        End Set
    End Property

    Private _TransactionType23 As String
    Public Property TransactionType23() As String
        Get
            Return _TransactionType23
        End Get
        Set(ByVal value As String)
            _TransactionType23 = value
        End Set
    End Property

    Private _TransactionType24 As String
    Public Property TransactionType24() As String
        Get
            Return _TransactionType24
        End Get
        Set(ByVal value As String)
            _TransactionType24 = value
        End Set
    End Property

    Private _TransactionType25 As String
    Public Property TransactionType25() As String
        Get
            Return _TransactionType25
        End Get
        Set(ByVal value As String)
            _TransactionType25 = value
        End Set
    End Property

    Private _TransactionType26 As String
    Public Property TransactionType26() As String
        Get
            Return _TransactionType26
        End Get
        Set(ByVal value As String)
            _TransactionType26 = value
        End Set
    End Property

    Private _TransactionType27 As String
    Public Property TransactionType27() As String
        Get
            Return _TransactionType27
        End Get
        Set(ByVal value As String)
            _TransactionType27 = value
        End Set
    End Property

    Private _TransactionType28 As String
    Public Property TransactionType28() As String
        Get
            Return _TransactionType28
        End Get
        Set(ByVal value As String)
            _TransactionType28 = value
        End Set
    End Property

    Private _TransactionType29 As String
    Public Property TransactionType29() As String
        Get
            Return _TransactionType29
        End Get
        Set(ByVal value As String)
            _TransactionType29 = value
        End Set
    End Property

    Private _TransactionType30 As String
    Public Property TransactionType30() As String
        Get
            Return _TransactionType30
        End Get
        Set(ByVal value As String)
            _TransactionType30 = value
        End Set
    End Property

    Private _TransactionType31 As String
    ''' <summary>
    ''' TransactionType31 closes the type group. As with every group, slots above the number of
    ''' entries actually on a page keep whatever they last held, which is Nothing on a new instance.
    ''' </summary>
    Public Property TransactionType31() As String
        Get
            Return _TransactionType31
        End Get
        Set(ByVal value As String)
            _TransactionType31 = value
        End Set
    End Property

    ''' <summary>
    ''' Transaction codes are held as free text with no length or character rule. A code written
    ''' with different case or surrounding spaces is a different string to any ordinal comparison.
    ''' </summary>
    Private _TransactionCode01 As String
    ''' <summary>
    ''' Codes can be matched loosely by choosing a comparison rule. String.Equals(a, b,
    ''' StringComparison.OrdinalIgnoreCase) treats "ab" and "AB" as equal, but a padded value such
    ''' as " ab" matches only after both sides are trimmed.
    ''' </summary>
    Public Property TransactionCode01() As String
        Get
            Return _TransactionCode01
        End Get
        Set(ByVal value As String)
            _TransactionCode01 = value
        End Set
    End Property

    Private _TransactionCode02 As String
    Public Property TransactionCode02() As String
        Get
            Return _TransactionCode02
        End Get
        Set(ByVal value As String)
            _TransactionCode02 = value
        End Set
    End Property

    Private _TransactionCode03 As String
    Public Property TransactionCode03() As String
        Get
            Return _TransactionCode03
        End Get
        Set(ByVal value As String)
            _TransactionCode03 = value
        End Set
    End Property

    Private _TransactionCode04 As String
    Public Property TransactionCode04() As String
        Get
            Return _TransactionCode04
        End Get
        Set(ByVal value As String)
            _TransactionCode04 = value
        End Set
    End Property

    Private _TransactionCode05 As String
    Public Property TransactionCode05() As String
        Get
            Return _TransactionCode05
        End Get
        Set(ByVal value As String)
            _TransactionCode05 = value
        End Set
    End Property

    Private _TransactionCode06 As String
    Public Property TransactionCode06() As String
        Get
            Return _TransactionCode06
        End Get
        Set(ByVal value As String)
            _TransactionCode06 = value
        End Set
    End Property

    Private _TransactionCode07 As String
    Public Property TransactionCode07() As String
        Get
            Return _TransactionCode07
        End Get
        Set(ByVal value As String)
            _TransactionCode07 = value
        End Set
    End Property

    Private _TransactionCode08 As String
    Public Property TransactionCode08() As String
        Get
            Return _TransactionCode08
        End Get
        Set(ByVal value As String)
            _TransactionCode08 = value
        End Set
    End Property

    Private _TransactionCode09 As String
    Public Property TransactionCode09() As String
        Get
            Return _TransactionCode09
        End Get
        Set(ByVal value As String)
            _TransactionCode09 = value
        End Set
    End Property

    Private _TransactionCode10 As String
    Public Property TransactionCode10() As String
        Get
            Return _TransactionCode10
        End Get
        Set(ByVal value As String)
            ' Inside Visual Basic source, the result of the = operator on two codes also depends
            ' on Option Compare. Under the default Option Compare Binary, "ab" = "AB" is False.
            ' Under Option Compare Text, the same expression is True, so the module's setting
            ' changes matching results.
            _TransactionCode10 = value
        End Set
    End Property

    Private _TransactionCode11 As String
    Public Property TransactionCode11() As String
        Get
            Return _TransactionCode11
        End Get
        Set(ByVal value As String)
            _TransactionCode11 = value
        End Set
    End Property

    Private _TransactionCode12 As String
    Public Property TransactionCode12() As String
        Get
            Return _TransactionCode12
        End Get
        Set(ByVal value As String)
            _TransactionCode12 = value
        End Set
    End Property

    Private _TransactionCode13 As String
    Public Property TransactionCode13() As String
        Get
            Return _TransactionCode13
        End Get
        Set(ByVal value As String)
            _TransactionCode13 = value
        End Set
    End Property

    Private _TransactionCode14 As String
    Public Property TransactionCode14() As String
        Get
            Return _TransactionCode14
        End Get
        Set(ByVal value As String)
            _TransactionCode14 = value
        End Set
    End Property

    Private _TransactionCode15 As String
    Public Property TransactionCode15() As String
        Get
            Return _TransactionCode15
        End Get
        Set(ByVal value As String)
            _TransactionCode15 = value
        End Set
    End Property

    Private _TransactionCode16 As String
    Public Property TransactionCode16() As String
        Get
            Return _TransactionCode16
        End Get
        Set(ByVal value As String)
            _TransactionCode16 = value
        End Set
    End Property

    Private _TransactionCode17 As String
    Public Property TransactionCode17() As String
        Get
            Return _TransactionCode17
        End Get
        Set(ByVal value As String)
            _TransactionCode17 = value
        End Set
    End Property

    Private _TransactionCode18 As String
    Public Property TransactionCode18() As String
        Get
            Return _TransactionCode18
        End Get
        Set(ByVal value As String)
            _TransactionCode18 = value
        End Set
    End Property

    Private _TransactionCode19 As String
    Public Property TransactionCode19() As String
        Get
            Return _TransactionCode19
        End Get
        Set(ByVal value As String)
            _TransactionCode19 = value
        End Set
    End Property

    Private _TransactionCode20 As String
    Public Property TransactionCode20() As String
        Get
            Return _TransactionCode20
        End Get
        Set(ByVal value As String)
            _TransactionCode20 = value
        End Set
    End Property

    Private _TransactionCode21 As String
    Public Property TransactionCode21() As String
        Get
            Return _TransactionCode21
        End Get
        Set(ByVal value As String)
            _TransactionCode21 = value
        End Set
    End Property

    Private _TransactionCode22 As String
    Public Property TransactionCode22() As String
        Get
            Return _TransactionCode22
        End Get
        Set(ByVal value As String)
            _TransactionCode22 = value
        End Set
    End Property

    Private _TransactionCode23 As String
    Public Property TransactionCode23() As String
        Get
            Return _TransactionCode23
        End Get
        Set(ByVal value As String)
            _TransactionCode23 = value
        End Set
    End Property

    Private _TransactionCode24 As String
    Public Property TransactionCode24() As String
        Get
            Return _TransactionCode24
        End Get
        Set(ByVal value As String)
            _TransactionCode24 = value
        End Set
    End Property

    Private _TransactionCode25 As String
    Public Property TransactionCode25() As String
        Get
            Return _TransactionCode25
        End Get
        Set(ByVal value As String)
            _TransactionCode25 = value
        End Set
    End Property

    Private _TransactionCode26 As String
    Public Property TransactionCode26() As String
        Get
            Return _TransactionCode26
        End Get
        Set(ByVal value As String)
            _TransactionCode26 = value
        End Set
    End Property

    Private _TransactionCode27 As String
    Public Property TransactionCode27() As String
        Get
            Return _TransactionCode27
        End Get
        Set(ByVal value As String)
            _TransactionCode27 = value
        End Set
    End Property

    Private _TransactionCode28 As String
    Public Property TransactionCode28() As String
        Get
            Return _TransactionCode28
        End Get
        Set(ByVal value As String)
            _TransactionCode28 = value
        End Set
    End Property

    Private _TransactionCode29 As String
    Public Property TransactionCode29() As String
        Get
            Return _TransactionCode29
        End Get
        Set(ByVal value As String)
            _TransactionCode29 = value
        End Set
    End Property

    Private _TransactionCode30 As String
    Public Property TransactionCode30() As String
        Get
            Return _TransactionCode30
        End Get
        Set(ByVal value As String)
            _TransactionCode30 = value
        End Set
    End Property

    Private _TransactionCode31 As String
    ''' <summary>
    ''' TransactionCode31 is the last code slot. Its field is set and read only through this
    ''' property, and nothing clears it when lower slots change.
    ''' </summary>
    Public Property TransactionCode31() As String
        Get
            Return _TransactionCode31
        End Get
        Set(ByVal value As String)
            _TransactionCode31 = value
        End Set
    End Property

    ''' <summary>
    ''' Sequence values are stored as strings, so numeric order is not preserved. Ordinal comparison
    ''' places "10" before "9", and "007" differs from "7". Parse them before sorting or matching
    ''' them as numbers.
    ''' </summary>
    Private _PrevPrSequence01 As String
    ''' <summary>
    ''' Sequence text converts to a number with Integer.TryParse, which returns False rather than
    ''' throwing. With the default number style, " 7" parses to 7 because surrounding white space is
    ''' allowed. "7a", "" and Nothing all return False and leave the result at 0.
    ''' </summary>
    Public Property PrevPrSequence01() As String
        Get
            Return _PrevPrSequence01
        End Get
        Set(ByVal value As String)
            _PrevPrSequence01 = value
        End Set
    End Property

    Private _PrevPrSequence02 As String
    Public Property PrevPrSequence02() As String
        Get
            Return _PrevPrSequence02
        End Get
        Set(ByVal value As String)
            _PrevPrSequence02 = value
        End Set
    End Property

    Private _PrevPrSequence03 As String
    Public Property PrevPrSequence03() As String
        Get
            Return _PrevPrSequence03
        End Get
        Set(ByVal value As String)
            _PrevPrSequence03 = value
        End Set
    End Property

    Private _PrevPrSequence04 As String
    Public Property PrevPrSequence04() As String
        Get
            Return _PrevPrSequence04
        End Get
        Set(ByVal value As String)
            _PrevPrSequence04 = value
        End Set
    End Property

    Private _PrevPrSequence05 As String
    Public Property PrevPrSequence05() As String
        Get
            Return _PrevPrSequence05
        End Get
        Set(ByVal value As String)
            _PrevPrSequence05 = value
        End Set
    End Property

    Private _PrevPrSequence06 As String
    Public Property PrevPrSequence06() As String
        Get
            Return _PrevPrSequence06
        End Get
        Set(ByVal value As String)
            _PrevPrSequence06 = value
        End Set
    End Property

    Private _PrevPrSequence07 As String
    Public Property PrevPrSequence07() As String
        Get
            Return _PrevPrSequence07
        End Get
        Set(ByVal value As String)
            _PrevPrSequence07 = value
        End Set
    End Property

    Private _PrevPrSequence08 As String
    Public Property PrevPrSequence08() As String
        Get
            Return _PrevPrSequence08
        End Get
        Set(ByVal value As String)
            _PrevPrSequence08 = value
        End Set
    End Property

    Private _PrevPrSequence09 As String
    Public Property PrevPrSequence09() As String
        Get
            Return _PrevPrSequence09
        End Get
        Set(ByVal value As String)
            _PrevPrSequence09 = value
        End Set
    End Property

    Private _PrevPrSequence10 As String
    Public Property PrevPrSequence10() As String
        Get
            Return _PrevPrSequence10
        End Get
        Set(ByVal value As String)
            ' Integer.Parse is stricter than TryParse. Parse(Nothing) throws ArgumentNullException
            ' and Parse("") throws FormatException. Sorting slots with OrderBy(Function(s)
            ' Integer.Parse(s)) therefore fails as soon as it reaches an unset PrevPrSequence
            ' slot.
            _PrevPrSequence10 = value
        End Set
    End Property

    Private _PrevPrSequence11 As String
    Public Property PrevPrSequence11() As String
        Get
            Return _PrevPrSequence11
        End Get
        Set(ByVal value As String)
            _PrevPrSequence11 = value
        End Set
    End Property

    Private _PrevPrSequence12 As String
    Public Property PrevPrSequence12() As String
        Get
            Return _PrevPrSequence12
        End Get
        Set(ByVal value As String)
            _PrevPrSequence12 = value
        End Set
    End Property

    Private _PrevPrSequence13 As String
    Public Property PrevPrSequence13() As String
        Get
            Return _PrevPrSequence13
        End Get
        Set(ByVal value As String)
            _PrevPrSequence13 = value
        End Set
    End Property

    Private _PrevPrSequence14 As String
    Public Property PrevPrSequence14() As String
        Get
            Return _PrevPrSequence14
        End Get
        Set(ByVal value As String)
            _PrevPrSequence14 = value
        End Set
    End Property

    Private _PrevPrSequence15 As String
    Public Property PrevPrSequence15() As String
        Get
            Return _PrevPrSequence15
        End Get
        Set(ByVal value As String)
            _PrevPrSequence15 = value
        End Set
    End Property

    Private _PrevPrSequence16 As String
    Public Property PrevPrSequence16() As String
        Get
            Return _PrevPrSequence16
        End Get
        Set(ByVal value As String)
            _PrevPrSequence16 = value
        End Set
    End Property

    Private _PrevPrSequence17 As String
    Public Property PrevPrSequence17() As String
        Get
            Return _PrevPrSequence17
        End Get
        Set(ByVal value As String)
            _PrevPrSequence17 = value
        End Set
    End Property

    Private _PrevPrSequence18 As String
    Public Property PrevPrSequence18() As String
        Get
            Return _PrevPrSequence18
        End Get
        Set(ByVal value As String)
            _PrevPrSequence18 = value
        End Set
    End Property

    Private _PrevPrSequence19 As String
    Public Property PrevPrSequence19() As String
        Get
            Return _PrevPrSequence19
        End Get
        Set(ByVal value As String)
            _PrevPrSequence19 = value
        End Set
    End Property

    Private _PrevPrSequence20 As String
    Public Property PrevPrSequence20() As String
        Get
            Return _PrevPrSequence20
        End Get
        Set(ByVal value As String)
            _PrevPrSequence20 = value
        End Set
    End Property

    Private _PrevPrSequence21 As String
    Public Property PrevPrSequence21() As String
        Get
            Return _PrevPrSequence21
        End Get
        Set(ByVal value As String)
            _PrevPrSequence21 = value
        End Set
    End Property

    Private _PrevPrSequence22 As String
    Public Property PrevPrSequence22() As String
        Get
            Return _PrevPrSequence22
        End Get
        Set(ByVal value As String)
            _PrevPrSequence22 = value
        End Set
    End Property

    Private _PrevPrSequence23 As String
    Public Property PrevPrSequence23() As String
        Get
            Return _PrevPrSequence23
        End Get
        Set(ByVal value As String)
            _PrevPrSequence23 = value
        End Set
    End Property

    Private _PrevPrSequence24 As String
    Public Property PrevPrSequence24() As String
        Get
            Return _PrevPrSequence24
        End Get
        Set(ByVal value As String)
            _PrevPrSequence24 = value
        End Set
    End Property

    Private _PrevPrSequence25 As String
    Public Property PrevPrSequence25() As String
        Get
            Return _PrevPrSequence25
        End Get
        Set(ByVal value As String)
            _PrevPrSequence25 = value
        End Set
    End Property

    Private _PrevPrSequence26 As String
    Public Property PrevPrSequence26() As String
        Get
            Return _PrevPrSequence26
        End Get
        Set(ByVal value As String)
            _PrevPrSequence26 = value
        End Set
    End Property

    Private _PrevPrSequence27 As String
    Public Property PrevPrSequence27() As String
        Get
            Return _PrevPrSequence27
        End Get
        Set(ByVal value As String)
            _PrevPrSequence27 = value
        End Set
    End Property

    Private _PrevPrSequence28 As String
    Public Property PrevPrSequence28() As String
        Get
            Return _PrevPrSequence28
        End Get
        Set(ByVal value As String)
            _PrevPrSequence28 = value
        End Set
    End Property

    Private _PrevPrSequence29 As String
    Public Property PrevPrSequence29() As String
        Get
            Return _PrevPrSequence29
        End Get
        Set(ByVal value As String)
            _PrevPrSequence29 = value
        End Set
    End Property

    Private _PrevPrSequence30 As String
    Public Property PrevPrSequence30() As String
        Get
            Return _PrevPrSequence30
        End Get
        Set(ByVal value As String)
            _PrevPrSequence30 = value
        End Set
    End Property

    Private _PrevPrSequence31 As String
    Public Property PrevPrSequence31() As String
        Get
            Return _PrevPrSequence31
        End Get
        Set(ByVal value As String)
            ' PrevPrSequence31 ends the group. The stored value keeps any zero padding as given,
            ' so "031" and "31" remain different strings until parsed.
            _PrevPrSequence31 = value
        End Set
    End Property

    ''' <summary>
    ''' OrigPrSequence slots are independent of the PrevPrSequence slots with the same number.
    ''' Nothing here requires the two to match, to differ or to be set together.
    ''' </summary>
    Private _OrigPrSequence01 As String
    ''' <summary>
    ''' To compare a slot's previous and original sequences by number, parse both values first. For
    ''' slot 05 holding "7" in PrevPrSequence05 and "07" in OrigPrSequence05, String.Equals returns
    ''' False, while the parsed values 7 and 7 are equal.
    ''' </summary>
    Public Property OrigPrSequence01() As String
        Get
            Return _OrigPrSequence01
        End Get
        Set(ByVal value As String)
            _OrigPrSequence01 = value
        End Set
    End Property

    Private _OrigPrSequence02 As String
    Public Property OrigPrSequence02() As String
        Get
            Return _OrigPrSequence02
        End Get
        Set(ByVal value As String)
            _OrigPrSequence02 = value
        End Set
    End Property

    Private _OrigPrSequence03 As String
    Public Property OrigPrSequence03() As String
        Get
            Return _OrigPrSequence03
        End Get
        Set(ByVal value As String)
            _OrigPrSequence03 = value
        End Set
    End Property

    Private _OrigPrSequence04 As String
    Public Property OrigPrSequence04() As String
        Get
            Return _OrigPrSequence04
        End Get
        Set(ByVal value As String)
            _OrigPrSequence04 = value
        End Set
    End Property

    Private _OrigPrSequence05 As String
    Public Property OrigPrSequence05() As String
        Get
            Return _OrigPrSequence05
        End Get
        Set(ByVal value As String)
            _OrigPrSequence05 = value
        End Set
    End Property

    Private _OrigPrSequence06 As String
    Public Property OrigPrSequence06() As String
        Get
            Return _OrigPrSequence06
        End Get
        Set(ByVal value As String)
            _OrigPrSequence06 = value
        End Set
    End Property

    Private _OrigPrSequence07 As String
    Public Property OrigPrSequence07() As String
        Get
            Return _OrigPrSequence07
        End Get
        Set(ByVal value As String)
            _OrigPrSequence07 = value
        End Set
    End Property

    Private _OrigPrSequence08 As String
    Public Property OrigPrSequence08() As String
        Get
            Return _OrigPrSequence08
        End Get
        Set(ByVal value As String)
            _OrigPrSequence08 = value
        End Set
    End Property

    Private _OrigPrSequence09 As String
    Public Property OrigPrSequence09() As String
        Get
            Return _OrigPrSequence09
        End Get
        Set(ByVal value As String)
            _OrigPrSequence09 = value
        End Set
    End Property

    Private _OrigPrSequence10 As String
    Public Property OrigPrSequence10() As String
        Get
            Return _OrigPrSequence10
        End Get
        Set(ByVal value As String)
            ' OrigPrSequence10 accepts any text, including values that are not numbers at all.
            ' Code that treats the group as numbers must handle a failed parse for each slot on
            ' its own.
            _OrigPrSequence10 = value
        End Set
    End Property

    Private _OrigPrSequence11 As String
    Public Property OrigPrSequence11() As String
        Get
            Return _OrigPrSequence11
        End Get
        Set(ByVal value As String)
            _OrigPrSequence11 = value
        End Set
    End Property

    Private _OrigPrSequence12 As String
    Public Property OrigPrSequence12() As String
        Get
            Return _OrigPrSequence12
        End Get
        Set(ByVal value As String)
            _OrigPrSequence12 = value
        End Set
    End Property

    Private _OrigPrSequence13 As String
    Public Property OrigPrSequence13() As String
        Get
            Return _OrigPrSequence13
        End Get
        Set(ByVal value As String)
            _OrigPrSequence13 = value
        End Set
    End Property

    Private _OrigPrSequence14 As String
    Public Property OrigPrSequence14() As String
        Get
            Return _OrigPrSequence14
        End Get
        Set(ByVal value As String)
            _OrigPrSequence14 = value
        End Set
    End Property

    Private _OrigPrSequence15 As String
    Public Property OrigPrSequence15() As String
        Get
            Return _OrigPrSequence15
        End Get
        Set(ByVal value As String)
            _OrigPrSequence15 = value
        End Set
    End Property

    Private _OrigPrSequence16 As String
    Public Property OrigPrSequence16() As String
        Get
            Return _OrigPrSequence16
        End Get
        Set(ByVal value As String)
            _OrigPrSequence16 = value
        End Set
    End Property

    Private _OrigPrSequence17 As String
    Public Property OrigPrSequence17() As String
        Get
            Return _OrigPrSequence17
        End Get
        Set(ByVal value As String)
            _OrigPrSequence17 = value
        End Set
    End Property

    Private _OrigPrSequence18 As String
    Public Property OrigPrSequence18() As String
        Get
            Return _OrigPrSequence18
        End Get
        Set(ByVal value As String)
            _OrigPrSequence18 = value
        End Set
    End Property

    Private _OrigPrSequence19 As String
    Public Property OrigPrSequence19() As String
        Get
            Return _OrigPrSequence19
        End Get
        Set(ByVal value As String)
            _OrigPrSequence19 = value
        End Set
    End Property

    Private _OrigPrSequence20 As String
    Public Property OrigPrSequence20() As String
        Get
            Return _OrigPrSequence20
        End Get
        Set(ByVal value As String)
            _OrigPrSequence20 = value
        End Set
    End Property

    Private _OrigPrSequence21 As String
    Public Property OrigPrSequence21() As String
        Get
            Return _OrigPrSequence21
        End Get
        Set(ByVal value As String)
            _OrigPrSequence21 = value
        End Set
    End Property

    Private _OrigPrSequence22 As String
    Public Property OrigPrSequence22() As String
        Get
            Return _OrigPrSequence22
        End Get
        Set(ByVal value As String)
            _OrigPrSequence22 = value
        End Set
    End Property

    Private _OrigPrSequence23 As String
    Public Property OrigPrSequence23() As String
        Get
            Return _OrigPrSequence23
        End Get
        Set(ByVal value As String)
            _OrigPrSequence23 = value
        End Set
    End Property

    Private _OrigPrSequence24 As String
    Public Property OrigPrSequence24() As String
        Get
            Return _OrigPrSequence24
        End Get
        Set(ByVal value As String)
            _OrigPrSequence24 = value
        End Set
    End Property

    Private _OrigPrSequence25 As String
    Public Property OrigPrSequence25() As String
        Get
            Return _OrigPrSequence25
        End Get
        Set(ByVal value As String)
            _OrigPrSequence25 = value
        End Set
    End Property

    Private _OrigPrSequence26 As String
    Public Property OrigPrSequence26() As String
        Get
            Return _OrigPrSequence26
        End Get
        Set(ByVal value As String)
            _OrigPrSequence26 = value
        End Set
    End Property

    Private _OrigPrSequence27 As String
    Public Property OrigPrSequence27() As String
        Get
            Return _OrigPrSequence27
        End Get
        Set(ByVal value As String)
            _OrigPrSequence27 = value
        End Set
    End Property

    Private _OrigPrSequence28 As String
    Public Property OrigPrSequence28() As String
        Get
            Return _OrigPrSequence28
        End Get
        Set(ByVal value As String)
            _OrigPrSequence28 = value
        End Set
    End Property

    Private _OrigPrSequence29 As String
    Public Property OrigPrSequence29() As String
        Get
            Return _OrigPrSequence29
        End Get
        Set(ByVal value As String)
            _OrigPrSequence29 = value
        End Set
    End Property

    Private _OrigPrSequence30 As String
    Public Property OrigPrSequence30() As String
        Get
            Return _OrigPrSequence30
        End Get
        Set(ByVal value As String)
            _OrigPrSequence30 = value
        End Set
    End Property

    Private _OrigPrSequence31 As String
    Public Property OrigPrSequence31() As String
        Get
            Return _OrigPrSequence31
        End Get
        Set(ByVal value As String)
            ' OrigPrSequence31 is the last original-sequence slot, and it follows the same rules
            ' as the previous-sequence group.
            _OrigPrSequence31 = value
        End Set
    End Property

    ''' <summary>
    ''' ProjectStatus slots and Hprojectstatus are separate fields. Setting Hprojectstatus does not
    ''' carry over to any numbered slot, and setting a numbered slot does not change Hprojectstatus.
    ''' </summary>
    Private _ProjectStatus01 As String
    ''' <summary>
    ''' The getter returns Nothing for an unset ProjectStatus01 and does not fall back to
    ''' Hprojectstatus. A reader that wants the page value as a default must apply that fallback
    ''' itself, for example If(ProjectStatus01, Hprojectstatus).
    ''' </summary>
    Public Property ProjectStatus01() As String
        Get
            Return _ProjectStatus01
        End Get
        Set(ByVal value As String)
            _ProjectStatus01 = value
        End Set
    End Property

    Private _ProjectStatus02 As String
    Public Property ProjectStatus02() As String
        Get
            Return _ProjectStatus02
        End Get
        Set(ByVal value As String)
            _ProjectStatus02 = value
        End Set
    End Property

    Private _ProjectStatus03 As String
    Public Property ProjectStatus03() As String
        Get
            Return _ProjectStatus03
        End Get
        Set(ByVal value As String)
            _ProjectStatus03 = value
        End Set
    End Property

    Private _ProjectStatus04 As String
    Public Property ProjectStatus04() As String
        Get
            Return _ProjectStatus04
        End Get
        Set(ByVal value As String)
            _ProjectStatus04 = value
        End Set
    End Property

    Private _ProjectStatus05 As String
    Public Property ProjectStatus05() As String
        Get
            Return _ProjectStatus05
        End Get
        Set(ByVal value As String)
            _ProjectStatus05 = value
        End Set
    End Property

    Private _ProjectStatus06 As String
    Public Property ProjectStatus06() As String
        Get
            Return _ProjectStatus06
        End Get
        Set(ByVal value As String)
            _ProjectStatus06 = value
        End Set
    End Property

    Private _ProjectStatus07 As String
    Public Property ProjectStatus07() As String
        Get
            Return _ProjectStatus07
        End Get
        Set(ByVal value As String)
            _ProjectStatus07 = value
        End Set
    End Property

    Private _ProjectStatus08 As String
    Public Property ProjectStatus08() As String
        Get
            Return _ProjectStatus08
        End Get
        Set(ByVal value As String)
            _ProjectStatus08 = value
        End Set
    End Property

    Private _ProjectStatus09 As String
    Public Property ProjectStatus09() As String
        Get
            Return _ProjectStatus09
        End Get
        Set(ByVal value As String)
            _ProjectStatus09 = value
        End Set
    End Property

    Private _ProjectStatus10 As String
    Public Property ProjectStatus10() As String
        Get
            Return _ProjectStatus10
        End Get
        Set(ByVal value As String)
            _ProjectStatus10 = value
        End Set
    End Property

    Private _ProjectStatus11 As String
    Public Property ProjectStatus11() As String
        Get
            Return _ProjectStatus11
        End Get
        Set(ByVal value As String)
            ' ProjectStatus11 stores status text verbatim. No list of allowed statuses and no case
            ' rule applies, so "open" and "Open" are kept as two different values.
            _ProjectStatus11 = value
        End Set
    End Property

    Private _ProjectStatus12 As String
    Public Property ProjectStatus12() As String
        Get
            Return _ProjectStatus12
        End Get
        Set(ByVal value As String)
            _ProjectStatus12 = value
        End Set
    End Property

    Private _ProjectStatus13 As String
    Public Property ProjectStatus13() As String
        Get
            Return _ProjectStatus13
        End Get
        Set(ByVal value As String)
            _ProjectStatus13 = value
        End Set
    End Property

    Private _ProjectStatus14 As String
    Public Property ProjectStatus14() As String
        Get
            Return _ProjectStatus14
        End Get
        Set(ByVal value As String)
            _ProjectStatus14 = value
        End Set
    End Property

    Private _ProjectStatus15 As String
    Public Property ProjectStatus15() As String
        Get
            Return _ProjectStatus15
        End Get
        Set(ByVal value As String)
            _ProjectStatus15 = value
        End Set
    End Property

    Private _ProjectStatus16 As String
    Public Property ProjectStatus16() As String
        Get
            Return _ProjectStatus16
        End Get
        Set(ByVal value As String)
            _ProjectStatus16 = value
        End Set
    End Property

    Private _ProjectStatus17 As String
    Public Property ProjectStatus17() As String
        Get
            Return _ProjectStatus17
        End Get
        Set(ByVal value As String)
            _ProjectStatus17 = value
        End Set
    End Property

    Private _ProjectStatus18 As String
    Public Property ProjectStatus18() As String
        Get
            Return _ProjectStatus18
        End Get
        Set(ByVal value As String)
            _ProjectStatus18 = value
        End Set
    End Property

    Private _ProjectStatus19 As String
    Public Property ProjectStatus19() As String
        Get
            Return _ProjectStatus19
        End Get
        Set(ByVal value As String)
            _ProjectStatus19 = value
        End Set
    End Property

    Private _ProjectStatus20 As String
    Public Property ProjectStatus20() As String
        Get
            Return _ProjectStatus20
        End Get
        Set(ByVal value As String)
            _ProjectStatus20 = value
        End Set
    End Property

    Private _ProjectStatus21 As String
    Public Property ProjectStatus21() As String
        Get
            Return _ProjectStatus21
        End Get
        Set(ByVal value As String)
            _ProjectStatus21 = value
        End Set
    End Property

    Private _ProjectStatus22 As String
    Public Property ProjectStatus22() As String
        Get
            Return _ProjectStatus22
        End Get
        Set(ByVal value As String)
            _ProjectStatus22 = value
        End Set
    End Property

    Private _ProjectStatus23 As String
    Public Property ProjectStatus23() As String
        Get
            Return _ProjectStatus23
        End Get
        Set(ByVal value As String)
            _ProjectStatus23 = value
        End Set
    End Property

    Private _ProjectStatus24 As String
    Public Property ProjectStatus24() As String
        Get
            Return _ProjectStatus24
        End Get
        Set(ByVal value As String)
            _ProjectStatus24 = value
        End Set
    End Property

    Private _ProjectStatus25 As String
    Public Property ProjectStatus25() As String
        Get
            Return _ProjectStatus25
        End Get
        Set(ByVal value As String)
            _ProjectStatus25 = value
        End Set
    End Property

    Private _ProjectStatus26 As String
    Public Property ProjectStatus26() As String
        Get
            Return _ProjectStatus26
        End Get
        Set(ByVal value As String)
            _ProjectStatus26 = value
        End Set
    End Property

    Private _ProjectStatus27 As String
    Public Property ProjectStatus27() As String
        Get
            Return _ProjectStatus27
        End Get
        Set(ByVal value As String)
            _ProjectStatus27 = value
        End Set
    End Property

    Private _ProjectStatus28 As String
    Public Property ProjectStatus28() As String
        Get
            Return _ProjectStatus28
        End Get
        Set(ByVal value As String)
            _ProjectStatus28 = value
        End Set
    End Property

    Private _ProjectStatus29 As String
    Public Property ProjectStatus29() As String
        Get
            Return _ProjectStatus29
        End Get
        Set(ByVal value As String)
            _ProjectStatus29 = value
        End Set
    End Property

    Private _ProjectStatus30 As String
    Public Property ProjectStatus30() As String
        Get
            Return _ProjectStatus30
        End Get
        Set(ByVal value As String)
            _ProjectStatus30 = value
        End Set
    End Property

    Private _ProjectStatus31 As String
    Public Property ProjectStatus31() As String
        Get
            Return _ProjectStatus31
        End Get
        Set(ByVal value As String)
            ' ProjectStatus31 ends the status group. Because the slots are separate fields,
            ' changing the page-level status afterwards leaves all 31 stored slot statuses as they
            ' were.
            _ProjectStatus31 = value
        End Set
    End Property

    ''' <summary>
    ''' This is the last numbered group, and PostingType31 is its highest slot. As in the other
    ''' groups, a slot left as Nothing is indistinguishable from one that was never part of the
    ''' page.
    ''' </summary>
    Private _PostingType01 As String
    ''' <summary>
    ''' A single emptiness rule keeps the seven groups consistent. String.IsNullOrEmpty treats
    ''' Nothing and "" as empty but counts "   " as a value, while String.IsNullOrWhiteSpace treats
    ''' all three as empty. Mixing the two rules across groups makes slots disagree about whether
    ''' they are in use.
    ''' </summary>
    Public Property PostingType01() As String
        Get
            Return _PostingType01
        End Get
        Set(ByVal value As String)
            _PostingType01 = value
        End Set
    End Property

    Private _PostingType02 As String
    Public Property PostingType02() As String
        Get
            Return _PostingType02
        End Get
        Set(ByVal value As String)
            _PostingType02 = value
        End Set
    End Property

    Private _PostingType03 As String
    Public Property PostingType03() As String
        Get
            Return _PostingType03
        End Get
        Set(ByVal value As String)
            _PostingType03 = value
        End Set
    End Property

    Private _PostingType04 As String
    Public Property PostingType04() As String
        Get
            Return _PostingType04
        End Get
        Set(ByVal value As String)
            _PostingType04 = value
        End Set
    End Property

    Private _PostingType05 As String
    Public Property PostingType05() As String
        Get
            Return _PostingType05
        End Get
        Set(ByVal value As String)
            _PostingType05 = value
        End Set
    End Property

    Private _PostingType06 As String
    Public Property PostingType06() As String
        Get
            Return _PostingType06
        End Get
        Set(ByVal value As String)
            _PostingType06 = value
        End Set
    End Property

    Private _PostingType07 As String
    Public Property PostingType07() As String
        Get
            Return _PostingType07
        End Get
        Set(ByVal value As String)
            _PostingType07 = value
        End Set
    End Property

    Private _PostingType08 As String
    Public Property PostingType08() As String
        Get
            Return _PostingType08
        End Get
        Set(ByVal value As String)
            _PostingType08 = value
        End Set
    End Property

    Private _PostingType09 As String
    Public Property PostingType09() As String
        Get
            Return _PostingType09
        End Get
        Set(ByVal value As String)
            _PostingType09 = value
        End Set
    End Property

    Private _PostingType10 As String
    Public Property PostingType10() As String
        Get
            Return _PostingType10
        End Get
        Set(ByVal value As String)
            ' PostingType10 holds free text with no check against TransactionType10 or any other
            ' slot 10 member.
            _PostingType10 = value
        End Set
    End Property

    Private _PostingType11 As String
    Public Property PostingType11() As String
        Get
            Return _PostingType11
        End Get
        Set(ByVal value As String)
            _PostingType11 = value
        End Set
    End Property

    Private _PostingType12 As String
    Public Property PostingType12() As String
        Get
            Return _PostingType12
        End Get
        Set(ByVal value As String)
            _PostingType12 = value
        End Set
    End Property

    Private _PostingType13 As String
    Public Property PostingType13() As String
        Get
            Return _PostingType13
        End Get
        Set(ByVal value As String)
            _PostingType13 = value
        End Set
    End Property

    Private _PostingType14 As String
    Public Property PostingType14() As String
        Get
            Return _PostingType14
        End Get
        Set(ByVal value As String)
            _PostingType14 = value
        End Set
    End Property

    Private _PostingType15 As String
    Public Property PostingType15() As String
        Get
            Return _PostingType15
        End Get
        Set(ByVal value As String)
            _PostingType15 = value
        End Set
    End Property

    Private _PostingType16 As String
    Public Property PostingType16() As String
        Get
            Return _PostingType16
        End Get
        Set(ByVal value As String)
            _PostingType16 = value
        End Set
    End Property

    Private _PostingType17 As String
    Public Property PostingType17() As String
        Get
            Return _PostingType17
        End Get
        Set(ByVal value As String)
            _PostingType17 = value
        End Set
    End Property

    Private _PostingType18 As String
    Public Property PostingType18() As String
        Get
            Return _PostingType18
        End Get
        Set(ByVal value As String)
            _PostingType18 = value
        End Set
    End Property

    Private _PostingType19 As String
    Public Property PostingType19() As String
        Get
            Return _PostingType19
        End Get
        Set(ByVal value As String)
            _PostingType19 = value
        End Set
    End Property

    Private _PostingType20 As String
    Public Property PostingType20() As String
        Get
            Return _PostingType20
        End Get
        Set(ByVal value As String)
            _PostingType20 = value
        End Set
    End Property

    Private _PostingType21 As String
    Public Property PostingType21() As String
        Get
            Return _PostingType21
        End Get
        Set(ByVal value As String)
            _PostingType21 = value
        End Set
    End Property

    Private _PostingType22 As String
    Public Property PostingType22() As String
        Get
            Return _PostingType22
        End Get
        Set(ByVal value As String)
            _PostingType22 = value
        End Set
    End Property

    Private _PostingType23 As String
    Public Property PostingType23() As String
        Get
            Return _PostingType23
        End Get
        Set(ByVal value As String)
            _PostingType23 = value
        End Set
    End Property

    Private _PostingType24 As String
    Public Property PostingType24() As String
        Get
            Return _PostingType24
        End Get
        Set(ByVal value As String)
            _PostingType24 = value
        End Set
    End Property

    Private _PostingType25 As String
    Public Property PostingType25() As String
        Get
            Return _PostingType25
        End Get
        Set(ByVal value As String)
            _PostingType25 = value
        End Set
    End Property

    Private _PostingType26 As String
    Public Property PostingType26() As String
        Get
            Return _PostingType26
        End Get
        Set(ByVal value As String)
            _PostingType26 = value
        End Set
    End Property

    Private _PostingType27 As String
    Public Property PostingType27() As String
        Get
            Return _PostingType27
        End Get
        Set(ByVal value As String)
            _PostingType27 = value
        End Set
    End Property

    Private _PostingType28 As String
    Public Property PostingType28() As String
        Get
            Return _PostingType28
        End Get
        Set(ByVal value As String)
            _PostingType28 = value
        End Set
    End Property

    Private _PostingType29 As String
    Public Property PostingType29() As String
        Get
            Return _PostingType29
        End Get
        Set(ByVal value As String)
            _PostingType29 = value
        End Set
    End Property

    Private _PostingType30 As String
    Public Property PostingType30() As String
        Get
            Return _PostingType30
        End Get
        Set(ByVal value As String)
            _PostingType30 = value
        End Set
    End Property

    Private _PostingType31 As String
    ''' <summary>
    ''' PostingType31 is the final member of the class. Adding a 32nd slot means declaring a field
    ''' and a property in each of the seven groups, 14 declarations in all, because no array or
    ''' indexer backs the slots. Any name-building loop must also raise its upper bound from 31 to
    ''' 32.
    ''' </summary>
    Public Property PostingType31() As String
        Get
            Return _PostingType31
        End Get
        Set(ByVal value As String)
            ' The last setter, like all the others, stores the value with no side effects. Setting
            ' properties in any order gives the same final object.
            _PostingType31 = value
        End Set
    End Property

End Class
