' Defines an account master record, list containers for supplier and customer records, and a plain
' class with a subset of the account fields. AccountBaseDTO keeps each value in a private field
' behind a pass-through property. Attributes on each property tell the data contract serializer,
' the XML serializer and the DTOFieldAttribute metadata how to expose that value. SupplierBaseDTO
' and CustomerBaseDTO pass incoming items through SetItems into a newly built SupplierList or
' CustomerList. Those lists get a parent link only when constructed with one. Apart from AddNote,
' which builds NotesDTO entries from the account's current values, and Key and SetItems, the
' members only store and return values.
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Finance.Types.DTO
Imports Prilelia.IxleVo.Common.Types.Data.Master
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

Namespace Account


    '''<summary>
    '''Account dto
    '''</summary>
    <DataContract(Namespace:="http://www.prilelia.example/IxleVo")> Public Class AccountBaseDTO
        Inherits MasterRecordDTO
        Implements IAddressArray
        ''' <summary>
        ''' Each field backs the property of the matching name, except _Address6, which backs
        ''' PostCode. The accessors neither validate nor trim, so the lengths given to
        ''' DTOFieldAttribute are not enforced by this class.
        ''' </summary>
        Private _AccountCode As String
        Private _Name As String
        Private _Alpha As String
        Private _Address1 As String
        Private _Address2 As String
        Private _Address3 As String
        Private _Address4 As String
        ''' <summary>
        ''' There is no _Address5; the postcode is kept in this sixth address slot and exposed
        ''' through PostCode.
        ''' </summary>
        Private _Address6 As String
        Private _TownCity As String
        Private _StateRegion As String
        Private _ISOCountryCode As String
        Private _Country As String
        Private _County As String
        ''' <summary>
        ''' Unlike the other fields, this one carries DataMember itself, is Friend rather than
        ''' Private, and has an initializer. An object built with New therefore starts with an
        ''' analysis code instance. The data contract serializer does not run field initializers, so
        ''' after deserialization the value comes only from the payload, under this field's own
        ''' name.
        ''' </summary>
        <DataMember>Friend _analysisCodes As AnalysisCodesDTO = New AnalysisCodesDTO
        Private _Telephone As String
        Private _Fax As String
        Private _Telex As String
        Private _Website As String
        Private _Email As String
        Private _BankBranch As String
        Private _BankAccountNo As String
        Private _BankName As String
        Private _SortCode As String
        Private _PriceList As String
        Private _CurrencyCode As String
        Private _SettlementCategory As String
        Private _AccountType As String
        Private _VATRegister As String
        Private _VATType As String
        Private _BalanceBroughtForward As String
        Private _VatRegistrationNumber As String
        Private _DelTerms As String
        Private _Nature As String
        Private _TransportMode As String
        ''' <summary>
        ''' Contacts and Notes start as Nothing, and nothing in this class creates them, so a list
        ''' must be assigned before items are added.
        ''' </summary>
        Private _Contacts As List(Of ContactDTO)
        Private _Notes As List(Of NotesDTO)
        Private _DateCreated As Date?
        Private _Bic As String
        Private _IBAN As String
        Private _TransactionEmail As String
        Private _SingleNoteText As String
        Private _SpecialPrice As String
        Private _DiscountCode As String
        Private _YTDSales As Double?
        Private _CumulativeSales As Double?
        Private _SsdState As String

        ''' <summary>
        ''' SpecialProperties.Key marks this as the record key. The Key override at the end of the
        ''' class returns this same value, so assigning AccountCode also changes Key.
        ''' </summary>
        <XmlElement(IsNullable:=False), DataMember(), DTOFieldAttribute("Account Code",8,SpecialProperties.Key)> Public Property AccountCode As String
            Get
                Return _AccountCode
            End Get
            Set(value As String)
                _AccountCode = value
            End Set
        End Property
        <XmlElement(IsNullable:=False), DataMember(), DTOFieldAttribute("Name",32)> Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                _Name = value
            End Set
        End Property
        <XmlElement(IsNullable:=False), DataMember(), DTOFieldAttribute("Alpha",8)> Public Property Alpha As String
            Get
                Return _Alpha
            End Get
            Set(value As String)
                _Alpha = value
            End Set
        End Property
        <XmlElement(IsNullable:=False), DataMember(), DTOFieldAttribute("Address 1",32)> Public Property Address1 As String
            Get
                Return _Address1
            End Get
            Set(value As String)
                _Address1 = value
            End Set
        End Property
        <XmlElement(IsNullable:=False), DataMember(), DTOFieldAttribute("Address 2",32)> Public Property Address2 As String
            Get
                Return _Address2
            End Get
            Set(value As String)
                _Address2 = value
            End Set
        End Property
        <XmlElement(IsNullable:=False), DataMember(), DTOFieldAttribute("Address 3",32)> Public Property Address3 As String
            Get
                Return _Address3
            End Get
            Set(value As String)
                _Address3 = value
            End Set
        End Property
        ''' <summary>
        ''' Also reached through IAddressArray.County; the customer and supplier sheets read and write
        ''' it as Address 4. It holds a separate value from the public County property.
        ''' </summary>
        <XmlElement(IsNullable:=False), DataMember(), DTOFieldAttribute("Address 4",32)> Public Property Address4 As String Implements IAddressArray.County
            Get
                Return _Address4
            End Get
            Set(value As String)
                _Address4 = value
            End Set
        End Property
        ''' <summary>
        ''' Uses the fully qualified Xml.Serialization.XmlElement, which is the same attribute as
        ''' the imported XmlElement. It also implements IAddressArray.PostCode, so code working
        ''' through that interface reads and writes _Address6.
        ''' </summary>
        <Xml.Serialization.XmlElement(IsNullable:=False), DataMember(), DTOFieldAttribute("Postcode",32)>  Public Property PostCode As String Implements IAddressArray.PostCode
            Get
                Return _Address6
            End Get
            Set(value As String)
                _Address6 = value
            End Set
        End Property
        <XmlElement(IsNullable:=False), DataMember(), DTOFieldAttribute("Town city",64)> Public Property TownCity As String
            Get
                Return _TownCity
            End Get
            Set(value As String)
                _TownCity = value
            End Set
        End Property
        <XmlElement(IsNullable:=False), DataMember(), DTOFieldAttribute("State region",64)> Public Property StateRegion As String
            Get
                Return _StateRegion
            End Get
            Set(value As String)
                _StateRegion = value
            End Set
        End Property
        ''' <summary>
        ''' Declared with length 2, while Country allows 64; the two properties are independent, and
        ''' nothing here keeps the code and the country name in step.
        ''' </summary>
        <XmlElement(IsNullable:=False), DataMember(), DTOFieldAttribute("ISO Country Code",2)> Public Property ISOCountryCode As String
            Get
                Return _ISOCountryCode
            End Get
            Set(value As String)
                _ISOCountryCode = value
            End Set
        End Property
        <XmlElement(IsNullable:=False), DataMember(), DTOFieldAttribute("Country",64)> Public Property Country As String
            Get
                Return _Country
            End Get
            Set(value As String)
                _Country = value
            End Set
        End Property
        <XmlElement(IsNullable:=False), DataMember(), DTOFieldAttribute("County",64)> Public Property County As String
            Get
                Return _County
            End Get
            Set(value As String)
                _County = value
            End Set
        End Property
        ''' <summary>
        ''' Has no setter and no DataMember, so the serialized state lives in _analysisCodes.
        ''' Callers change analysis codes by modifying the returned object.
        ''' SpecialProperties.Embedded is passed where most other properties pass a length.
        ''' </summary>
        <DTOFieldAttribute("Analysis Code", SpecialProperties.Embedded)> Public ReadOnly Property AnalysisCodes As AnalysisCodesDTO
            Get
                Return _analysisCodes
            End Get
        End Property

        <DataMember(), DTOFieldAttribute("Telephone",30)> Public Property Telephone As String
            Get
                Return _Telephone
            End Get
            Set(value As String)
                _Telephone = value
            End Set
        End Property

        <DataMember(), DTOFieldAttribute("Fax", 30)> Public Property Fax As String
            Get
                Return _Fax
            End Get
            Set(value As String)
                _Fax = value
            End Set
        End Property

        <DataMember(), DTOFieldAttribute("Telex", 30)> Public Property Telex As String
            Get
                Return _Telex
            End Get
            Set(value As String)
                _Telex = value
            End Set
        End Property

        <DataMember(), DTOFieldAttribute("Website", 30)> Public Property Website As String
            Get
                Return _Website
            End Get
            Set(value As String)
                _Website = value
            End Set
        End Property

        <DataMember(), DTOFieldAttribute("Email", 200)> Public Property Email As String
            Get
                Return _Email
            End Get
            Set(value As String)
                _Email = value
            End Set
        End Property

        <DataMember(), DTOFieldAttribute("Bank Branch No", 8)> Public Property BankBranch As String
            Get
                Return _BankBranch
            End Get
            Set(value As String)
                _BankBranch = value
            End Set
        End Property

        <DataMember(), DTOFieldAttribute("Bank Account", 20)> Public Property BankAccountNo As String
            Get
                Return _BankAccountNo
            End Get
            Set(value As String)
                _BankAccountNo = value
            End Set
        End Property

        <DataMember(), DTOFieldAttribute("Bank Name", 20)> Public Property BankName As String
            Get
                Return _BankName
            End Get
            Set(value As String)
                _BankName = value
            End Set
        End Property

        <DataMember(), DTOFieldAttribute("Sort Code", 8)> Public Property SortCode As String
            Get
                Return _SortCode
            End Get
            Set(value As String)
                _SortCode = value
            End Set
        End Property

        <DataMember(), DTOFieldAttribute("Price List", 3)> Public Property PriceList As String
            Get
                Return _PriceList
            End Get
            Set(value As String)
                _PriceList = value
            End Set
        End Property

        <DataMember(), DTOFieldAttribute("Currency", 3)> Public Property CurrencyCode As String
            Get
                Return _CurrencyCode
            End Get
            Set(value As String)
                _CurrencyCode = value
            End Set
        End Property

        ''' <summary>
        ''' The only string property whose DTOFieldAttribute has no length argument.
        ''' </summary>
        <DataMember(), DTOFieldAttribute("Settlement Category")> Public Property SettlementCategory As String
            Get
                Return _SettlementCategory
            End Get
            Set(value As String)
                _SettlementCategory = value
            End Set
        End Property

        <DataMember(), DTOFieldAttribute("Account Type", 3)> Public Property AccountType As String
            Get
                Return _AccountType
            End Get
            Set(value As String)
                _AccountType = value
            End Set
        End Property

        <DataMember(), DTOFieldAttribute("VAT Register", 16)> Public Property VATRegister As String
            Get
                Return _VATRegister
            End Get
            Set(value As String)
                _VATRegister = value
            End Set
        End Property

        <DataMember(), DTOFieldAttribute("VAT Type", 10)> Public Property VATType As String
            Get
                Return _VATType
            End Get
            Set(value As String)
                _VATType = value
            End Set
        End Property

        <DataMember(), DTOFieldAttribute("Balance Brought Forward Indicator", 1)> Public Property BalanceBroughtForward As String
            Get
                Return _BalanceBroughtForward
            End Get
            Set(value As String)
                _BalanceBroughtForward = value
            End Set
        End Property

        <DataMember(), DTOFieldAttribute("VAT Registration Number", 16)> Public Property VatRegistrationNumber As String
            Get
                Return _VatRegistrationNumber
            End Get
            Set(value As String)
                _VatRegistrationNumber = value
            End Set
        End Property

        <DataMember(), DTOFieldAttribute("Delivery Terms", 3)> Public Property DelTerms As String
            Get
                Return _DelTerms
            End Get
            Set(value As String)
                _DelTerms = value
            End Set
        End Property

        <DataMember(), DTOFieldAttribute("Nature of Transaction", 2)> Public Property Nature As String
            Get
                Return _Nature
            End Get
            Set(value As String)
                _Nature = value
            End Set
        End Property

        <DataMember(), DTOFieldAttribute("Mode of Transport", 1)> Public Property TransportMode As String
            Get
                Return _TransportMode
            End Get
            Set(value As String)
                _TransportMode = value
            End Set
        End Property

        ''' <summary>
        ''' Declared with DTOFieldArrayAttribute rather than DTOFieldAttribute, as is Notes. The
        ''' List itself has no size limit, so Add calls on it are not bounded by the numbers passed
        ''' to the attribute.
        ''' </summary>
        <DataMember(), DTOFieldArrayAttribute("Contacts", 5, SpecialProperties.Embedded, 5)>  Public Property Contacts As List(Of ContactDTO)
            Get
                Return _Contacts
            End Get
            Set(value As List(Of ContactDTO))
                _Contacts = value
            End Set
        End Property

        <DataMember(), DTOFieldArrayAttribute("Notes", 10, SpecialProperties.Embedded, 5)> Public Property Notes As List(Of NotesDTO)
            Get
                Return _Notes
            End Get
            Set(value As List(Of NotesDTO))
                _Notes = value
            End Set
        End Property

        ''' <summary>
        ''' Flagged SpecialProperties.ReadOnly in the field metadata, as are YTDSales and
        ''' CumulativeSales, yet it keeps a public setter. The flag therefore does not stop code or
        ''' serializers from assigning it. Being nullable, an unset date can be told apart from a
        ''' real one.
        ''' </summary>
        <DataMember(), DTOFieldAttribute("Date Created", SpecialProperties.ReadOnly)> Public Property DateCreated As Date?
            Get
                Return _DateCreated
            End Get
            Set(value As Date?)
                _DateCreated = value
            End Set
        End Property

        <DataMember(), DTOFieldAttribute("Bic", 11)> Public Property Bic As String
            Get
                Return _Bic
            End Get
            Set(value As String)
                _Bic = value
            End Set
        End Property

        <DataMember(), DTOFieldAttribute("Internation Banking Number", 40)> Public Property IBAN As String
            Get
                Return _IBAN
            End Get
            Set(value As String)
                _IBAN = value
            End Set
        End Property

        <DataMember(), DTOFieldAttribute("Transaction Email", 1)> Public Property TransactionEmail As String
            Get
                Return _TransactionEmail
            End Get
            Set(value As String)
                _TransactionEmail = value
            End Set
        End Property

        ''' <summary>
        ''' Held as one string, separate from the Notes list; AddNote neither reads nor writes it.
        ''' </summary>
        <DataMember(), DTOFieldAttribute("Single Note text", 10000)> Public Property SingleNoteText As String
            Get
                Return _SingleNoteText
            End Get
            Set(value As String)
                _SingleNoteText = value
            End Set
        End Property

        <DataMember(), DTOFieldAttribute("Special Price", 3)> Public Property SpecialPrice As String
            Get
                Return _SpecialPrice
            End Get
            Set(value As String)
                _SpecialPrice = value
            End Set
        End Property

        <DataMember(), DTOFieldAttribute("Discount Code", 4)> Public Property DiscountCode As String
            Get
                Return _DiscountCode
            End Get
            Set(value As String)
                _DiscountCode = value
            End Set
        End Property

        ''' <summary>
        ''' Nullable, so Nothing, meaning no figure supplied, is distinct from a value of 0.
        ''' </summary>
        <DataMember(), DTOFieldAttribute("YTD Sales", SpecialProperties.ReadOnly)> Public Property YTDSales As Double?
            Get
                Return _YTDSales
            End Get
            Set(value As Double?)
                _YTDSales = value
            End Set
        End Property

        <DataMember(), DTOFieldAttribute("Cumulative Sales", SpecialProperties.ReadOnly)> Public Property CumulativeSales As Double?
            Get
                Return _CumulativeSales
            End Get
            Set(value As Double?)
                _CumulativeSales = value
            End Set
        End Property

        <DataMember(), DTOFieldAttribute("Arrival State", 3)> Public Property SsdState As String
            Get
                Return _SsdState
            End Get
            Set(value As String)
                _SsdState = value
            End Set
        End Property

        ''' <summary>
        ''' Appends a note tied to this account. Notes must already hold a list, because its Count
        ''' is read before the new note is added.
        ''' </summary>
        Public Sub AddNote(noteText As String, isStatement As Boolean)
            Dim newNote As NotesDTO = New NotesDTO
            newNote.NoteText = noteText
            ' Offsets are one-based and come from the current count: with two notes present, the
            ' new note gets 3. Because the count is used rather than the highest offset in use,
            ' removing a note and then adding one can repeat an offset. For example, with offsets
            ' 1, 2 and 3, removing offset 1 leaves a count of 2, so the next note also gets 3.
            newNote.ArrayOffset = Notes.Count + 1
            ' True becomes the lowercase string "y", and False becomes "n".
            newNote.StatementPos = If (isStatement = True, "y", "n")
            ' Copies the account code at the moment of the call, so a later change to AccountCode
            ' does not update notes already added.
            newNote.AccountCode = AccountCode
            Notes.Add(newNote)
        End Sub

        ''' <summary>
        ''' Returns AccountCode directly, so Key is Nothing until AccountCode is set and follows
        ''' every later change to it.
        ''' </summary>
        Public ReadOnly Overrides Property Key As String
            Get
                Return AccountCode
            End Get
        End Property
    End Class


    ''' <summary>
    ''' Holds supplier records. The generic base is given SupplierDTO and SupplierList, and SetItems
    ''' fills its InternalChildList. KnownType lets the data contract serializer accept
    ''' MainBusinessDTO instances where a base type is declared.
    ''' </summary>
    <DataContract(Namespace:="http://www.prilelia.example/IxleVo"), KnownType(GetType(Prilelia.DTO.Base.MainBusinessDTO))> Public Class SupplierBaseDTO
        Inherits MasterRecordBaseDTO(Of SupplierDTO, SupplierList)


        ''' <summary>
        ''' Replaces the whole child list rather than adding to it, so any items already held are
        ''' dropped. The new SupplierList is built with the one-argument constructor, so SetParent
        ''' is not called and the list has no link back to this container.
        ''' </summary>
        Public Overrides Sub SetItems(value As IList(Of SupplierDTO))
            InternalChildList = New SupplierList(value)
        End Sub

    End Class

    ''' <summary>
    ''' CollectionDataContract makes the data contract serializer write this list as a collection of
    ''' SupplierDTO in the shared contract namespace.
    ''' </summary>
    <CollectionDataContract(Namespace:="http://www.prilelia.example/IxleVo")>
    Public Class SupplierList
        Inherits Prilelia.DTO.Base.Core.BusinessListBase(Of SupplierDTO)

        ''' <summary>
        ''' The constructors come in pairs: those taking a parent call SetParent after the base
        ''' constructor, and those without one leave the parent unset.
        ''' </summary>
        Public Sub New(parent As SupplierBaseDTO)
            MyBase.New()
            SetParent(parent)
        End Sub
        ''' <summary>
        ''' MyBase.New(list) runs first, so the base list receives the items before the parent link
        ''' is made.
        ''' </summary>
        Public Sub New(list As IList(Of SupplierDTO), parent As SupplierBaseDTO)
            MyBase.New(list)
            SetParent(parent)
        End Sub

        Public Sub New(list As IList(Of SupplierDTO))
            MyBase.New(list)
        End Sub
        ''' <summary>
        ''' The data contract serializer needs a parameterless constructor to create the collection
        ''' when reading a payload.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub
    End Class

    ''' <summary>
    ''' Same shape as SupplierBaseDTO, but for customer records, with CustomerDTO named in full from
    ''' the Data namespace.
    ''' </summary>
    <DataContract(Namespace:="http://www.prilelia.example/IxleVo"),KnownType(GetType(Prilelia.DTO.Base.MainBusinessDTO))> Public Class CustomerBaseDTO
        Inherits MasterRecordBaseDTO(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO, CustomerList)

        ''' <summary>
        ''' As with suppliers, the incoming items replace the current child list, and the new
        ''' CustomerList is created without a parent.
        ''' </summary>
        Public Overrides Sub SetItems(value As IList(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO))
            InternalChildList = New CustomerList(value)
        End Sub

    End Class

    ''' <summary>
    ''' Carries an account's code, names, address lines and telephone. It has no base class, no
    ''' DataContract and no DTOFieldAttribute metadata, so none of the key, length or read-only
    ''' marking of AccountBaseDTO applies to it.
    ''' </summary>
    Public Class AccountDownloadDTO
        Private _AccountCode As String
        Public Property AccountCode As String
            Get
                Return _AccountCode
            End Get
            Set(value As String)
                _AccountCode = value
            End Set
        End Property

        Private _Name As String
        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                _Name = value
            End Set
        End Property

        Private _Alpha As String
        Public Property Alpha As String
            Get
                Return _Alpha
            End Get
            Set(value As String)
                _Alpha = value
            End Set
        End Property


        Private _Address1 As String
        Public Property Address1 As String
            Get
                Return _Address1
            End Get
            Set(value As String)
                _Address1 = value
            End Set
        End Property

        Private _Address2 As String
        Public Property Address2 As String
            Get
                Return _Address2
            End Get
            Set(value As String)
                _Address2 = value
            End Set
        End Property

        Private _Address3 As String
        Public Property Address3 As String
            Get
                Return _Address3
            End Get
            Set(value As String)
                _Address3 = value
            End Set
        End Property

        ''' <summary>
        ''' Here Address4 is an ordinary property and implements no interface member.
        ''' </summary>
        Private _Address4 As String
        Public Property Address4 As String
            Get
                Return _Address4
            End Get
            Set(value As String)
                _Address4 = value
            End Set
        End Property

        ''' <summary>
        ''' PostCode has its own field here, instead of sharing a numbered address slot as in
        ''' AccountBaseDTO.
        ''' </summary>
        Private _PostCode As String
        Public Property PostCode As String
            Get
                Return _PostCode
            End Get
            Set(value As String)
                _PostCode = value
            End Set
        End Property

        Private _Telephone As String
        Public Property Telephone As String
            Get
                Return _Telephone
            End Get
            Set(value As String)
                _Telephone = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Customer counterpart of SupplierList, with the same four constructors and the same rule that
    ''' only those taking a parent call SetParent.
    ''' </summary>
    <CollectionDataContract(Namespace:="http://www.prilelia.example/IxleVo")>
    Public Class CustomerList
        Inherits Prilelia.DTO.Base.Core.BusinessListBase(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)

        Public Sub New(parent As CustomerBaseDTO)
            MyBase.New()
            SetParent(parent)
        End Sub
        ''' <summary>
        ''' The base list receives the items before SetParent links the list to its CustomerBaseDTO.
        ''' </summary>
        Public Sub New(list As IList(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO), parent As CustomerBaseDTO)
            MyBase.New(list)
            SetParent(parent)
        End Sub

        Public Sub New(list As IList(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO))
            MyBase.New(list)
        End Sub
        Public Sub New()
            MyBase.New()
        End Sub
    End Class


End Namespace
