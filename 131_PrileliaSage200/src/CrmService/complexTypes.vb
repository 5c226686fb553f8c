Namespace CrmService

    ''' <summary>
    ''' Contact record sent to and read from the CRM service. Each property maps to an element of
    ''' the same name, so renaming a property changes the element name on the wire. The serializer
    ''' writes elements in declaration order, so moving a property changes the element order.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>
    Public Class person : Inherits ewarebase

        ''' <summary>
        ''' Held by reference and sent as given. Null becomes an explicit nil element rather than an
        ''' absent one; see the property attribute below.
        ''' </summary>
        Private addressField As ewarebaselist

        ''' <summary>
        ''' Behaves like addressField: whatever list object is assigned is kept as that same
        ''' reference, and a Nothing here reaches the XML as a nil element because the email
        ''' property carries IsNullable.
        ''' </summary>
        Private emailField As ewarebaselist

        ''' <summary>
        ''' Among the person members, only address, email and phone are marked IsNullable, so only
        ''' these three can ever appear in the XML as nil elements.
        ''' </summary>
        Private phoneField As ewarebaselist

        ''' <summary>
        ''' Every Integer and Date field here is paired with a Boolean flag that follows it. The
        ''' flag, not the value, decides whether the element is written.
        ''' </summary>
        Private accountidField As Integer

        ''' <summary>
        ''' False by default, so a new instance sends none of the flagged values. Deserialization
        ''' sets it to True only when the element was present in the response.
        ''' </summary>
        Private accountidFieldSpecified As Boolean

        ''' <summary>
        ''' A channelidField value stays in memory when its flag is False. It is simply never
        ''' written, so reading it back locally still returns the last assignment.
        ''' </summary>
        Private channelidField As Integer

        ''' <summary>
        ''' This flag has no link to any other flag. Setting it True sends channelid alone and
        ''' leaves accountid and the rest governed by their own flags.
        ''' </summary>
        Private channelidFieldSpecified As Boolean

        ''' <summary>
        ''' The setter does no range or sign check, so any Integer from -2147483648 to 2147483647,
        ''' negatives included, can be stored and sent.
        ''' </summary>
        Private companyidField As Integer

        ''' <summary>
        ''' On reading, a companyid element holding 0 sets this True, while a missing element leaves
        ''' it False. That makes this flag the only record of which case occurred.
        ''' </summary>
        Private companyidFieldSpecified As Boolean

        ''' <summary>
        ''' This field stays at Date.MinValue until it is assigned. A response that omits the
        ''' element leaves it there and leaves conflictresdateFieldSpecified False.
        ''' </summary>
        Private conflictresdateField As Date

        ''' <summary>
        ''' Code reading a response should check this flag before using conflictresdateField, since
        ''' the date alone cannot show whether the service sent it.
        ''' </summary>
        Private conflictresdateFieldSpecified As Boolean

        ''' <summary>
        ''' Because this is held as an Integer, a response value outside the Integer range, or one
        ''' written with a decimal point such as 12.0, makes deserialization throw an exception
        ''' instead of storing a value.
        ''' </summary>
        Private createdbyField As Integer

        ''' <summary>
        ''' If a deserialized person is sent back unchanged, createdby is resent exactly when it was
        ''' present in the response, because the reader set this flag and the writer obeys it.
        ''' </summary>
        Private createdbyFieldSpecified As Boolean

        ''' <summary>
        ''' With no DataType on the property, this is written as a full xs:dateTime that includes
        ''' the time of day. It is not trimmed to a date only.
        ''' </summary>
        Private createddateField As Date

        ''' <summary>
        ''' Clearing this flag before sending drops createddate from the request but keeps the value
        ''' in memory for local use.
        ''' </summary>
        Private createddateFieldSpecified As Boolean

        ''' <summary>
        ''' String fields carry no flag. A null string is left out of the XML, while an empty string
        ''' is sent as an empty element, so the two are not interchangeable.
        ''' </summary>
        Private departmentField As String

        ''' <summary>
        ''' When reading, an element that is present but empty comes back as "", while a missing
        ''' element leaves this Nothing. Callers can therefore see which of the two the service
        ''' returned.
        ''' </summary>
        Private firstnameField As String

        ''' <summary>
        ''' Nothing here limits genderField to particular values. Any text assigned is written as it
        ''' stands.
        ''' </summary>
        Private genderField As String

        ''' <summary>
        ''' Because this is held as text, leading zeros and letters survive the round trip exactly.
        ''' The Integer intidField that follows would reject letters and would drop leading zeros.
        ''' </summary>
        Private intforeignidField As String

        ''' <summary>
        ''' Response text such as "A12" cannot be read into this Integer field, and deserialization
        ''' fails rather than leaving it at 0.
        ''' </summary>
        Private intidField As Integer

        ''' <summary>
        ''' The flag for intidField follows the same pairing rule as accountidFieldSpecified, and
        ''' the name link applies in the same way.
        ''' </summary>
        Private intidFieldSpecified As Boolean

        ''' <summary>
        ''' The DateTimeKind of the value assigned here decides the zone marker that is written. The
        ''' intlastsyncdate property comment gives the three cases.
        ''' </summary>
        Private intlastsyncdateField As Date

        Private intlastsyncdateFieldSpecified As Boolean

        ''' <summary>
        ''' As with the other strings, lastnameField being Nothing removes the element entirely, so
        ''' the service cannot tell a Nothing from a field it never sent.
        ''' </summary>
        Private lastnameField As String

        Private librarydirField As String

        Private mailrestrictionField As String

        Private middlenameField As String

        Private optoutField As String

        ''' <summary>
        ''' Because the class is Serializable, runtime binary serialization stores private fields
        ''' such as personidField by name. Renaming a field, and not only the property, changes that
        ''' stored form.
        ''' </summary>
        Private personidField As Integer

        ''' <summary>
        ''' The reader sets this flag only when a personid element is present. A fresh instance
        ''' therefore sends no personid until both the value and this flag are assigned.
        ''' </summary>
        Private personidFieldSpecified As Boolean

        Private primaryaddressidField As Integer

        Private primaryaddressidFieldSpecified As Boolean

        Private primaryuseridField As Integer

        Private primaryuseridFieldSpecified As Boolean

        ''' <summary>
        ''' promoteField is plain text here, so nothing converts it to or from a Boolean, even if
        ''' the service treats it as one.
        ''' </summary>
        Private promoteField As String

        Private salutationField As String

        Private secterrField As String

        ''' <summary>
        ''' segmentidField and segmentidFieldSpecified work as a pair. For example, segmentid 7 with
        ''' the flag True writes one element containing 7, and with the flag False writes none.
        ''' </summary>
        Private segmentidField As Integer

        Private segmentidFieldSpecified As Boolean

        Private sourceField As String

        Private statusField As String

        Private suffixField As String

        Private territoryField As String

        ''' <summary>
        ''' The timestamp value is written only under timestampFieldSpecified. This field itself
        ''' carries no logic and is never updated automatically by this class.
        ''' </summary>
        Private timestampField As Date

        Private timestampFieldSpecified As Boolean

        Private titleField As String

        Private titlecodeField As String

        ''' <summary>
        ''' Nothing in this class fills in the updatedbyField value or the updateddateField value.
        ''' Each keeps exactly what the caller or the deserializer last stored.
        ''' </summary>
        Private updatedbyField As Integer

        Private updatedbyFieldSpecified As Boolean

        Private updateddateField As Date

        Private updateddateFieldSpecified As Boolean

        ''' <summary>
        ''' Like every Date field here, uploaddateField defaults to Date.MinValue. Its flag is what
        ''' separates a real value from that default.
        ''' </summary>
        Private uploaddateField As Date

        Private uploaddateFieldSpecified As Boolean

        ''' <summary>
        ''' websiteField is stored and sent as given. No format check is made on its content.
        ''' </summary>
        Private websiteField As String

        ''' <summary>
        ''' workflowidField is the last flagged member of person. Because the serializer writes in
        ''' declaration order, it is also the last of this class's own elements written.
        ''' </summary>
        Private workflowidField As Integer

        ''' <summary>
        ''' The last flag field of person follows the same rules as accountidFieldSpecified. It
        ''' starts False and is switched on only by the caller or by the reader.
        ''' </summary>
        Private workflowidFieldSpecified As Boolean

        ''' <summary>
        ''' With IsNullable set, a null list is still written as an element marked nil. Without it
        ''' the element would be omitted, and the service would see "not sent" rather than "empty".
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public Property address() As ewarebaselist
            Get
                ' This returns the stored reference itself rather than a copy. Anything the caller
                ' then does to that object is reflected in what this person later serializes.
                Return Me.addressField
            End Get
            Set(ByVal value As ewarebaselist)
                ' The setter stores the reference with no check. Assigning Nothing is accepted and
                ' produces the nil element described for this property.
                Me.addressField = value
            End Set
        End Property

        ''' <summary>
        ''' IsNullable also affects reading. An email element marked nil comes back as Nothing,
        ''' while a missing email element also leaves the property Nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public Property email() As ewarebaselist
            Get
                Return Me.emailField
            End Get
            Set(ByVal value As ewarebaselist)
                ' As with address, this stores the caller's object directly. Sharing one list
                ' between two person instances means both serialize the same contents.
                Me.emailField = value
            End Set
        End Property

        ''' <summary>
        ''' phone carries the same IsNullable setting as address and email, so a Nothing list is
        ''' sent explicitly rather than omitted.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public Property phone() As ewarebaselist
            Get
                Return Me.phoneField
            End Get
            Set(ByVal value As ewarebaselist)
                Me.phoneField = value
            End Set
        End Property

        ''' <summary>
        ''' Assigning this alone sends nothing. For example, accountid = 42 with accountidSpecified
        ''' left False produces no accountid element. accountid left at 0 with the flag True sends
        ''' 0.
        ''' </summary>
        Public Property accountid() As Integer
            Get
                ' The getter ignores accountidSpecified and returns the stored number either way.
                ' After reading a response, a 0 here may mean the element was missing.
                Return Me.accountidField
            End Get
            Set(ByVal value As Integer)
                ' Assigning the value does not touch accountidSpecified. Callers must set both,
                ' and in either order, before serializing.
                Me.accountidField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps the flag from being written as an element of its own. The serializer
        ''' still reads it by its name suffix, so the name must stay exactly the property name plus
        ''' "Specified".
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property accountidSpecified() As Boolean
            Get
                ' The reader sets this property when it finds an accountid element. Code that
                ' builds requests from scratch must set it themselves.
                Return Me.accountidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                ' Setting this False after a value was assigned is how a caller withholds
                ' accountid from a request without losing the number in memory.
                Me.accountidFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' channelid follows the accountid pattern. The number written is whatever is stored at the
        ''' moment of serialization, not at the moment the flag was set.
        ''' </summary>
        Public Property channelid() As Integer
            Get
                Return Me.channelidField
            End Get
            Set(ByVal value As Integer)
                Me.channelidField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps channelidSpecified out of the XML. The serializer still links it to
        ''' channelid by name, so both names must change together.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property channelidSpecified() As Boolean
            Get
                Return Me.channelidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.channelidFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' As an example, companyid 0 with companyidSpecified True writes an element containing 0,
        ''' while the same 0 with the flag False writes nothing.
        ''' </summary>
        Public Property companyid() As Integer
            Get
                Return Me.companyidField
            End Get
            Set(ByVal value As Integer)
                Me.companyidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property companyidSpecified() As Boolean
            Get
                Return Me.companyidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.companyidFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' An unset Date is 0001-01-01 00:00:00. If the flag is True without a real value, that
        ''' date is what gets sent.
        ''' </summary>
        Public Property conflictresdate() As Date
            Get
                ' The getter returns the stored Date unchanged. No time-zone conversion happens on
                ' reading the property, only during serialization.
                Return Me.conflictresdateField
            End Get
            Set(ByVal value As Date)
                ' The whole Date is kept, including its DateTimeKind. Two values for the same
                ' instant but of different kinds are therefore written differently.
                Me.conflictresdateField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property conflictresdateSpecified() As Boolean
            Get
                Return Me.conflictresdateFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.conflictresdateFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' createdby is a plain Integer with its own flag. The earlier comment on the createdby
        ''' field covers what happens when the response text cannot be parsed into it.
        ''' </summary>
        Public Property createdby() As Integer
            Get
                Return Me.createdbyField
            End Get
            Set(ByVal value As Integer)
                Me.createdbyField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property createdbySpecified() As Boolean
            Get
                Return Me.createdbyFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.createdbyFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' The date and time are written together. Callers that mean a calendar day still send a
        ''' time of midnight in whatever kind the value carries.
        ''' </summary>
        Public Property createddate() As Date
            Get
                Return Me.createddateField
            End Get
            Set(ByVal value As Date)
                Me.createddateField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property createddateSpecified() As Boolean
            Get
                Return Me.createddateFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.createddateFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' department has no flag and is written whenever it is not Nothing. Setting it to "" sends
        ''' an empty element, which the service receives as a present but blank value.
        ''' </summary>
        Public Property department() As String
            Get
                Return Me.departmentField
            End Get
            Set(ByVal value As String)
                Me.departmentField = value
            End Set
        End Property

        ''' <summary>
        ''' The name parts firstname, middlename and lastname are independent strings. No combined
        ''' form is built or checked here.
        ''' </summary>
        Public Property firstname() As String
            Get
                Return Me.firstnameField
            End Get
            Set(ByVal value As String)
                Me.firstnameField = value
            End Set
        End Property

        Public Property gender() As String
            Get
                Return Me.genderField
            End Get
            Set(ByVal value As String)
                Me.genderField = value
            End Set
        End Property

        ''' <summary>
        ''' This is a string with no flag, unlike intid below. It is omitted only when null, never
        ''' because a flag is False.
        ''' </summary>
        Public Property intforeignid() As String
            Get
                ' The getter returns exactly what was stored, whitespace included. No trimming
                ' happens in this class.
                Return Me.intforeignidField
            End Get
            Set(ByVal value As String)
                Me.intforeignidField = value
            End Set
        End Property

        ''' <summary>
        ''' When deserializing, the value stays 0 both when the element is absent and when 0 was
        ''' actually sent. Read intidSpecified to tell the two apart.
        ''' </summary>
        Public Property intid() As Integer
            Get
                ' The getter returns the stored Integer regardless of intidSpecified, so callers
                ' must consult the flag themselves.
                Return Me.intidField
            End Get
            Set(ByVal value As Integer)
                Me.intidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property intidSpecified() As Boolean
            Get
                Return Me.intidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.intidFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' The serializer writes a Date with an offset for Local kind, "Z" for Utc kind and no zone
        ''' for Unspecified kind. The same instant can therefore be sent in different forms
        ''' depending on how the value was built.
        ''' </summary>
        Public Property intlastsyncdate() As Date
            Get
                ' When reading, the serializer turns a value with "Z" into a Utc-kind Date and one
                ' with an offset into a Local-kind Date converted to this machine's time zone. A
                ' value with no zone becomes Unspecified kind.
                Return Me.intlastsyncdateField
            End Get
            Set(ByVal value As Date)
                Me.intlastsyncdateField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property intlastsyncdateSpecified() As Boolean
            Get
                Return Me.intlastsyncdateFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.intlastsyncdateFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' lastname is written in the XML only if it is not Nothing. No default value is supplied
        ''' when it is missing.
        ''' </summary>
        Public Property lastname() As String
            Get
                Return Me.lastnameField
            End Get
            Set(ByVal value As String)
                Me.lastnameField = value
            End Set
        End Property

        Public Property librarydir() As String
            Get
                Return Me.librarydirField
            End Get
            Set(ByVal value As String)
                Me.librarydirField = value
            End Set
        End Property

        Public Property mailrestriction() As String
            Get
                Return Me.mailrestrictionField
            End Get
            Set(ByVal value As String)
                Me.mailrestrictionField = value
            End Set
        End Property

        Public Property middlename() As String
            Get
                Return Me.middlenameField
            End Get
            Set(ByVal value As String)
                Me.middlenameField = value
            End Set
        End Property

        Public Property optout() As String
            Get
                Return Me.optoutField
            End Get
            Set(ByVal value As String)
                Me.optoutField = value
            End Set
        End Property

        ''' <summary>
        ''' personid is written only under personidSpecified. After a response is read, check that
        ''' flag before treating a 0 here as a real value.
        ''' </summary>
        Public Property personid() As Integer
            Get
                Return Me.personidField
            End Get
            Set(ByVal value As Integer)
                Me.personidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property personidSpecified() As Boolean
            Get
                Return Me.personidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.personidFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' As an example, setting primaryaddressid to 15 and primaryaddressidSpecified to True
        ''' writes one primaryaddressid element containing 15. No check is made that an address with
        ''' that number exists in the address list.
        ''' </summary>
        Public Property primaryaddressid() As Integer
            Get
                Return Me.primaryaddressidField
            End Get
            Set(ByVal value As Integer)
                Me.primaryaddressidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property primaryaddressidSpecified() As Boolean
            Get
                Return Me.primaryaddressidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.primaryaddressidFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' primaryuserid follows the flagged Integer pattern. Its value is not linked to createdby
        ''' or updatedby in any way here.
        ''' </summary>
        Public Property primaryuserid() As Integer
            Get
                Return Me.primaryuseridField
            End Get
            Set(ByVal value As Integer)
                Me.primaryuseridField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property primaryuseridSpecified() As Boolean
            Get
                Return Me.primaryuseridFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.primaryuseridFieldSpecified = value
            End Set
        End Property

        Public Property promote() As String
            Get
                Return Me.promoteField
            End Get
            Set(ByVal value As String)
                Me.promoteField = value
            End Set
        End Property

        Public Property salutation() As String
            Get
                Return Me.salutationField
            End Get
            Set(ByVal value As String)
                Me.salutationField = value
            End Set
        End Property

        Public Property secterr() As String
            Get
                Return Me.secterrField
            End Get
            Set(ByVal value As String)
                Me.secterrField = value
            End Set
        End Property

        ''' <summary>
        ''' This value has no defined set of allowed numbers in this class. Any Integer assigned is
        ''' sent when segmentidSpecified is True.
        ''' </summary>
        Public Property segmentid() As Integer
            Get
                Return Me.segmentidField
            End Get
            Set(ByVal value As Integer)
                Me.segmentidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property segmentidSpecified() As Boolean
            Get
                Return Me.segmentidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.segmentidFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' These string properties, from source to territory, all follow one rule: Nothing is
        ''' omitted and anything else, even "", is written.
        ''' </summary>
        Public Property source() As String
            Get
                Return Me.sourceField
            End Get
            Set(ByVal value As String)
                Me.sourceField = value
            End Set
        End Property

        Public Property status() As String
            Get
                Return Me.statusField
            End Get
            Set(ByVal value As String)
                Me.statusField = value
            End Set
        End Property

        Public Property suffix() As String
            Get
                Return Me.suffixField
            End Get
            Set(ByVal value As String)
                Me.suffixField = value
            End Set
        End Property

        Public Property territory() As String
            Get
                Return Me.territoryField
            End Get
            Set(ByVal value As String)
                Me.territoryField = value
            End Set
        End Property

        ''' <summary>
        ''' This follows the same rule as the other flagged dates: set timestampSpecified as well,
        ''' or the element is dropped.
        ''' </summary>
        Public Property timestamp() As Date
            Get
                ' The getter returns Date.MinValue for an instance that never had a timestamp
                ' assigned or read.
                Return Me.timestampField
            End Get
            Set(ByVal value As Date)
                Me.timestampField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property timestampSpecified() As Boolean
            Get
                Return Me.timestampFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.timestampFieldSpecified = value
            End Set
        End Property

        Public Property title() As String
            Get
                Return Me.titleField
            End Get
            Set(ByVal value As String)
                Me.titleField = value
            End Set
        End Property

        Public Property titlecode() As String
            Get
                Return Me.titlecodeField
            End Get
            Set(ByVal value As String)
                Me.titlecodeField = value
            End Set
        End Property

        ''' <summary>
        ''' updatedby and updateddate are flagged separately. Sending one does not cause the other
        ''' to be sent.
        ''' </summary>
        Public Property updatedby() As Integer
            Get
                Return Me.updatedbyField
            End Get
            Set(ByVal value As Integer)
                Me.updatedbyField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property updatedbySpecified() As Boolean
            Get
                Return Me.updatedbyFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.updatedbyFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' updateddate is written only under updateddateSpecified. A response that omits it leaves
        ''' Date.MinValue here.
        ''' </summary>
        Public Property updateddate() As Date
            Get
                Return Me.updateddateField
            End Get
            Set(ByVal value As Date)
                Me.updateddateField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property updateddateSpecified() As Boolean
            Get
                Return Me.updateddateFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.updateddateFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' uploaddate follows the Date pattern, and the DateTimeKind of the assigned value decides
        ''' its zone marker on the wire.
        ''' </summary>
        Public Property uploaddate() As Date
            Get
                Return Me.uploaddateField
            End Get
            Set(ByVal value As Date)
                Me.uploaddateField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property uploaddateSpecified() As Boolean
            Get
                Return Me.uploaddateFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.uploaddateFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' website is the last string member of person. Like the others, it is sent whenever it is
        ''' not Nothing.
        ''' </summary>
        Public Property website() As String
            Get
                Return Me.websiteField
            End Get
            Set(ByVal value As String)
                Me.websiteField = value
            End Set
        End Property

        ''' <summary>
        ''' workflowid is a flagged Integer. Leaving workflowidSpecified False withholds it even
        ''' when a nonzero number is stored.
        ''' </summary>
        Public Property workflowid() As Integer
            Get
                Return Me.workflowidField
            End Get
            Set(ByVal value As Integer)
                Me.workflowidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property workflowidSpecified() As Boolean
            Get
                Return Me.workflowidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                ' An XmlSerializer only handles public properties that can be both read and
                ' written. Making this setter non-public would stop the flag from being honored.
                Me.workflowidFieldSpecified = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Sales order or quote record exchanged with the CRM service. It uses the same pattern as
    ''' person: value types are sent only when their matching Specified flag is True, and strings
    ''' are sent only when they are not null.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>
    Public Class orders : Inherits ewarebase

        ''' <summary>
        ''' Line items travel as a nested list. Null is sent as a nil element because of IsNullable
        ''' on the property.
        ''' </summary>
        Private orderitemsField As ewarebaselist

        ''' <summary>
        ''' Like every class here, orders relies on its implicit parameterless constructor. The XML
        ''' serializer needs that constructor, and declaring only a constructor with parameters
        ''' would remove it.
        ''' </summary>
        Private associatedidField As Integer

        Private associatedidFieldSpecified As Boolean

        ''' <summary>
        ''' billaddressField, shipaddressField and the deliveryaddress strings are independent text
        ''' fields. Nothing here copies one into another.
        ''' </summary>
        Private billaddressField As String

        Private conflictresdateField As Date

        Private conflictresdateFieldSpecified As Boolean

        Private consigneeField As String

        Private contactidField As Integer

        Private contactidFieldSpecified As Boolean

        Private createdbyField As Integer

        Private createdbyFieldSpecified As Boolean

        Private createddateField As Date

        Private createddateFieldSpecified As Boolean

        ''' <summary>
        ''' currencyField is plain text. No amount field is converted or checked against it.
        ''' </summary>
        Private currencyField As String

        Private deliveryaddresscontactField As String

        Private deliveryaddressemailaddressField As String

        Private deliveryaddressfaxnumberField As String

        Private deliveryaddresspostalnameField As String

        Private deliveryaddresstelephonenumberField As String

        Private deliverydateField As Date

        Private deliverydateFieldSpecified As Boolean

        Private descriptionField As String

        ''' <summary>
        ''' Doubles are written with the invariant culture, so 12.5 always appears as "12.5"
        ''' regardless of the machine's regional settings. A response value such as "12,5" fails to
        ''' parse.
        ''' </summary>
        Private discountamtField As Double

        Private discountamtFieldSpecified As Boolean

        ''' <summary>
        ''' No range check is made on discountpcField. Values below 0 or above 100 are stored and
        ''' sent as given.
        ''' </summary>
        Private discountpcField As Double

        Private discountpcFieldSpecified As Boolean

        Private discounttypeField As String

        Private donotrepriceField As String

        Private erpreferenceField As String

        Private expiredeliveryField As Date

        Private expiredeliveryFieldSpecified As Boolean

        Private externalreferenceField As Integer

        Private externalreferenceFieldSpecified As Boolean

        ''' <summary>
        ''' grossamtField is not computed from nettamtField or taxField. For example, nettamt 100,
        ''' tax 20 and grossamt 90 are all sent exactly as assigned.
        ''' </summary>
        Private grossamtField As Double

        Private grossamtFieldSpecified As Boolean

        Private intforeignidField As String

        Private intidField As Integer

        Private intidFieldSpecified As Boolean

        Private intlastsyncdateField As Date

        Private intlastsyncdateFieldSpecified As Boolean

        Private invoiceaddresspostalnameField As String

        ''' <summary>
        ''' isquoteField is an Integer, not a Boolean. Any number, not just 0 or 1, can be stored
        ''' and sent.
        ''' </summary>
        Private isquoteField As Integer

        Private isquoteFieldSpecified As Boolean

        Private lineitemdiscField As Double

        Private lineitemdiscFieldSpecified As Boolean

        ''' <summary>
        ''' Special Double values are written in XML form. For example, NaN becomes "NaN" and
        ''' positive infinity becomes "INF", and the reader accepts those spellings back.
        ''' </summary>
        Private nettamtField As Double

        Private nettamtFieldSpecified As Boolean

        Private nodiscamtField As Double

        Private nodiscamtFieldSpecified As Boolean

        ''' <summary>
        ''' openedField defaults to Date.MinValue, and only openedFieldSpecified shows whether a
        ''' real value is present.
        ''' </summary>
        Private openedField As Date

        Private openedFieldSpecified As Boolean

        Private opportunityidField As Integer

        Private opportunityidFieldSpecified As Boolean

        Private orderquoteidField As Integer

        Private orderquoteidFieldSpecified As Boolean

        Private paytermsField As String

        Private porefField As String

        ''' <summary>
        ''' Although the name ends in id, this field is held as a String. It therefore has no flag
        ''' and is omitted only when Nothing.
        ''' </summary>
        Private pricinglistidField As String

        Private promoteField As String

        Private referenceField As String

        Private repricenotifyField As String

        Private repricingstatusField As String

        Private rollupField As String

        Private salesreprField As String

        Private secterrField As String

        ''' <summary>
        ''' settdiscdaysField is an Integer, so the service's value must be a whole number or
        ''' reading the response fails.
        ''' </summary>
        Private settdiscdaysField As Integer

        Private settdiscdaysFieldSpecified As Boolean

        Private settdiscpercField As Double

        Private settdiscpercFieldSpecified As Boolean

        Private shipaddressField As String

        Private shipmethodField As String

        Private statusField As String

        ''' <summary>
        ''' synchmessageField and synchstatusField are plain text that this class neither sets nor
        ''' interprets.
        ''' </summary>
        Private synchmessageField As String

        Private synchstatusField As String

        ''' <summary>
        ''' taxField is a Double with a flag, while taxrateField below is a String. Only the former
        ''' goes through numeric parsing when read.
        ''' </summary>
        Private taxField As Double

        Private taxFieldSpecified As Boolean

        Private tax_cidField As Integer

        Private tax_cidFieldSpecified As Boolean

        ''' <summary>
        ''' Because it is text, taxrate passes through unchanged in any format, such as "17.5" or
        ''' "17,5". No parsing occurs here.
        ''' </summary>
        Private taxrateField As String

        Private termsagreedField As String

        Private timestampField As Date

        Private timestampFieldSpecified As Boolean

        Private updatedbyField As Integer

        Private updatedbyFieldSpecified As Boolean

        Private updateddateField As Date

        Private updateddateFieldSpecified As Boolean

        ''' <summary>
        ''' workflowidField is the last flagged Integer of orders, following the same pairing as the
        ''' other Integer fields.
        ''' </summary>
        Private workflowidField As Integer

        Private workflowidFieldSpecified As Boolean

        ''' <summary>
        ''' An order with no line items sent as null still produces this element, marked nil, rather
        ''' than leaving it out.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public Property orderitems() As ewarebaselist
            Get
                ' This returns the stored list object itself. Editing it changes the line items
                ' this order will serialize.
                Return Me.orderitemsField
            End Get
            Set(ByVal value As ewarebaselist)
                ' The setter does no copy or check. Assigning the same list to two orders makes
                ' both send identical items.
                Me.orderitemsField = value
            End Set
        End Property

        ''' <summary>
        ''' The receiving side sees this only when associatedidSpecified is True. Set the value and
        ''' the flag together.
        ''' </summary>
        Public Property associatedid() As Integer
            Get
                ' The getter returns the stored number even when associatedidSpecified is False,
                ' so a 0 may simply mean nothing was read.
                Return Me.associatedidField
            End Get
            Set(ByVal value As Integer)
                Me.associatedidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property associatedidSpecified() As Boolean
            Get
                Return Me.associatedidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.associatedidFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' A billaddress that is Nothing is omitted. An empty string is written as an empty
        ''' element.
        ''' </summary>
        Public Property billaddress() As String
            Get
                Return Me.billaddressField
            End Get
            Set(ByVal value As String)
                Me.billaddressField = value
            End Set
        End Property

        Public Property conflictresdate() As Date
            Get
                Return Me.conflictresdateField
            End Get
            Set(ByVal value As Date)
                Me.conflictresdateField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property conflictresdateSpecified() As Boolean
            Get
                Return Me.conflictresdateFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.conflictresdateFieldSpecified = value
            End Set
        End Property

        Public Property consignee() As String
            Get
                Return Me.consigneeField
            End Get
            Set(ByVal value As String)
                Me.consigneeField = value
            End Set
        End Property

        ''' <summary>
        ''' contactid is written only under contactidSpecified. No link to any person record is
        ''' checked here.
        ''' </summary>
        Public Property contactid() As Integer
            Get
                Return Me.contactidField
            End Get
            Set(ByVal value As Integer)
                Me.contactidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property contactidSpecified() As Boolean
            Get
                Return Me.contactidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.contactidFieldSpecified = value
            End Set
        End Property

        Public Property createdby() As Integer
            Get
                Return Me.createdbyField
            End Get
            Set(ByVal value As Integer)
                Me.createdbyField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property createdbySpecified() As Boolean
            Get
                Return Me.createdbyFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.createdbyFieldSpecified = value
            End Set
        End Property

        Public Property createddate() As Date
            Get
                Return Me.createddateField
            End Get
            Set(ByVal value As Date)
                Me.createddateField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property createddateSpecified() As Boolean
            Get
                Return Me.createddateFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.createddateFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' currency is written whenever it is not Nothing, with no validation of its content.
        ''' </summary>
        Public Property currency() As String
            Get
                Return Me.currencyField
            End Get
            Set(ByVal value As String)
                Me.currencyField = value
            End Set
        End Property

        Public Property deliveryaddresscontact() As String
            Get
                Return Me.deliveryaddresscontactField
            End Get
            Set(ByVal value As String)
                Me.deliveryaddresscontactField = value
            End Set
        End Property

        Public Property deliveryaddressemailaddress() As String
            Get
                Return Me.deliveryaddressemailaddressField
            End Get
            Set(ByVal value As String)
                Me.deliveryaddressemailaddressField = value
            End Set
        End Property

        Public Property deliveryaddressfaxnumber() As String
            Get
                Return Me.deliveryaddressfaxnumberField
            End Get
            Set(ByVal value As String)
                Me.deliveryaddressfaxnumberField = value
            End Set
        End Property

        Public Property deliveryaddresspostalname() As String
            Get
                Return Me.deliveryaddresspostalnameField
            End Get
            Set(ByVal value As String)
                Me.deliveryaddresspostalnameField = value
            End Set
        End Property

        Public Property deliveryaddresstelephonenumber() As String
            Get
                Return Me.deliveryaddresstelephonenumberField
            End Get
            Set(ByVal value As String)
                Me.deliveryaddresstelephonenumberField = value
            End Set
        End Property

        ''' <summary>
        ''' deliverydate uses the dateTime form, so the time of day and the zone marker from its
        ''' DateTimeKind are written along with the date.
        ''' </summary>
        Public Property deliverydate() As Date
            Get
                Return Me.deliverydateField
            End Get
            Set(ByVal value As Date)
                Me.deliverydateField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property deliverydateSpecified() As Boolean
            Get
                Return Me.deliverydateFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.deliverydateFieldSpecified = value
            End Set
        End Property

        Public Property description() As String
            Get
                Return Me.descriptionField
            End Get
            Set(ByVal value As String)
                Me.descriptionField = value
            End Set
        End Property

        ''' <summary>
        ''' The amount fields are Double, and each has its own flag. Sending discountamt = 0 with
        ''' the flag True tells the service the discount is zero, while leaving the flag False sends
        ''' nothing for it.
        ''' </summary>
        Public Property discountamt() As Double
            Get
                ' The getter returns the stored Double as it is. No rounding to currency precision
                ' happens anywhere in this class.
                Return Me.discountamtField
            End Get
            Set(ByVal value As Double)
                ' The full Double precision is kept. For example, 0.1 + 0.2 is stored as
                ' 0.30000000000000004 and written in round-trip form, not as 0.3.
                Me.discountamtField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property discountamtSpecified() As Boolean
            Get
                Return Me.discountamtFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.discountamtFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' This value is independent of discountamt. Each has its own Specified flag, so sending
        ''' one does not send the other.
        ''' </summary>
        Public Property discountpc() As Double
            Get
                ' The getter returns the stored percentage unchanged. Nothing here applies it to
                ' any amount.
                Return Me.discountpcField
            End Get
            Set(ByVal value As Double)
                Me.discountpcField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property discountpcSpecified() As Boolean
            Get
                Return Me.discountpcFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.discountpcFieldSpecified = value
            End Set
        End Property

        Public Property discounttype() As String
            Get
                Return Me.discounttypeField
            End Get
            Set(ByVal value As String)
                Me.discounttypeField = value
            End Set
        End Property

        Public Property donotreprice() As String
            Get
                Return Me.donotrepriceField
            End Get
            Set(ByVal value As String)
                Me.donotrepriceField = value
            End Set
        End Property

        Public Property erpreference() As String
            Get
                Return Me.erpreferenceField
            End Get
            Set(ByVal value As String)
                Me.erpreferenceField = value
            End Set
        End Property

        ''' <summary>
        ''' If expiredeliverySpecified is True with this unset, 0001-01-01 is sent as the expiry.
        ''' </summary>
        Public Property expiredelivery() As Date
            Get
                Return Me.expiredeliveryField
            End Get
            Set(ByVal value As Date)
                Me.expiredeliveryField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property expiredeliverySpecified() As Boolean
            Get
                Return Me.expiredeliveryFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.expiredeliveryFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' This reference is an Integer with a flag, while erpreference above is a String with
        ''' none. A value of 0 is sent only when the flag is True.
        ''' </summary>
        Public Property externalreference() As Integer
            Get
                Return Me.externalreferenceField
            End Get
            Set(ByVal value As Integer)
                Me.externalreferenceField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property externalreferenceSpecified() As Boolean
            Get
                Return Me.externalreferenceFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.externalreferenceFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' grossamt is written only under grossamtSpecified. A response without it leaves 0 here
        ''' and the flag False.
        ''' </summary>
        Public Property grossamt() As Double
            Get
                Return Me.grossamtField
            End Get
            Set(ByVal value As Double)
                Me.grossamtField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property grossamtSpecified() As Boolean
            Get
                Return Me.grossamtFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.grossamtFieldSpecified = value
            End Set
        End Property

        Public Property intforeignid() As String
            Get
                Return Me.intforeignidField
            End Get
            Set(ByVal value As String)
                Me.intforeignidField = value
            End Set
        End Property

        ''' <summary>
        ''' intid in orders works as in person: a 0 here is ambiguous until intidSpecified is
        ''' checked.
        ''' </summary>
        Public Property intid() As Integer
            Get
                Return Me.intidField
            End Get
            Set(ByVal value As Integer)
                Me.intidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property intidSpecified() As Boolean
            Get
                Return Me.intidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.intidFieldSpecified = value
            End Set
        End Property

        Public Property intlastsyncdate() As Date
            Get
                Return Me.intlastsyncdateField
            End Get
            Set(ByVal value As Date)
                Me.intlastsyncdateField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property intlastsyncdateSpecified() As Boolean
            Get
                Return Me.intlastsyncdateFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.intlastsyncdateFieldSpecified = value
            End Set
        End Property

        Public Property invoiceaddresspostalname() As String
            Get
                Return Me.invoiceaddresspostalnameField
            End Get
            Set(ByVal value As String)
                Me.invoiceaddresspostalnameField = value
            End Set
        End Property

        ''' <summary>
        ''' Integer with a flag. Leaving isquoteSpecified False omits the element entirely, which
        ''' differs from sending 0.
        ''' </summary>
        Public Property isquote() As Integer
            Get
                ' As an example, isquote 1 with the flag True writes "1", isquote 0 with the flag
                ' True writes "0", and either value with the flag False writes nothing.
                Return Me.isquoteField
            End Get
            Set(ByVal value As Integer)
                Me.isquoteField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property isquoteSpecified() As Boolean
            Get
                Return Me.isquoteFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.isquoteFieldSpecified = value
            End Set
        End Property

        Public Property lineitemdisc() As Double
            Get
                Return Me.lineitemdiscField
            End Get
            Set(ByVal value As Double)
                Me.lineitemdiscField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property lineitemdiscSpecified() As Boolean
            Get
                Return Me.lineitemdiscFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.lineitemdiscFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' nettamt is another independent Double. Setting it does not update grossamt or tax.
        ''' </summary>
        Public Property nettamt() As Double
            Get
                Return Me.nettamtField
            End Get
            Set(ByVal value As Double)
                Me.nettamtField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property nettamtSpecified() As Boolean
            Get
                Return Me.nettamtFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.nettamtFieldSpecified = value
            End Set
        End Property

        Public Property nodiscamt() As Double
            Get
                Return Me.nodiscamtField
            End Get
            Set(ByVal value As Double)
                Me.nodiscamtField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property nodiscamtSpecified() As Boolean
            Get
                Return Me.nodiscamtFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.nodiscamtFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' opened is a flagged Date. Its DateTimeKind after reading depends on the zone marker in
        ''' the response.
        ''' </summary>
        Public Property opened() As Date
            Get
                Return Me.openedField
            End Get
            Set(ByVal value As Date)
                Me.openedField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property openedSpecified() As Boolean
            Get
                Return Me.openedFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.openedFieldSpecified = value
            End Set
        End Property

        Public Property opportunityid() As Integer
            Get
                Return Me.opportunityidField
            End Get
            Set(ByVal value As Integer)
                Me.opportunityidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property opportunityidSpecified() As Boolean
            Get
                Return Me.opportunityidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.opportunityidFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' orderquoteid is a flagged Integer with no relation enforced to intid or
        ''' externalreference.
        ''' </summary>
        Public Property orderquoteid() As Integer
            Get
                Return Me.orderquoteidField
            End Get
            Set(ByVal value As Integer)
                Me.orderquoteidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property orderquoteidSpecified() As Boolean
            Get
                Return Me.orderquoteidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.orderquoteidFieldSpecified = value
            End Set
        End Property

        Public Property payterms() As String
            Get
                Return Me.paytermsField
            End Get
            Set(ByVal value As String)
                Me.paytermsField = value
            End Set
        End Property

        Public Property poref() As String
            Get
                Return Me.porefField
            End Get
            Set(ByVal value As String)
                Me.porefField = value
            End Set
        End Property

        ''' <summary>
        ''' The getter returns the stored text. Any id-like content is not parsed or checked here.
        ''' </summary>
        Public Property pricinglistid() As String
            Get
                Return Me.pricinglistidField
            End Get
            Set(ByVal value As String)
                Me.pricinglistidField = value
            End Set
        End Property

        Public Property promote() As String
            Get
                Return Me.promoteField
            End Get
            Set(ByVal value As String)
                Me.promoteField = value
            End Set
        End Property

        Public Property reference() As String
            Get
                Return Me.referenceField
            End Get
            Set(ByVal value As String)
                Me.referenceField = value
            End Set
        End Property

        Public Property repricenotify() As String
            Get
                Return Me.repricenotifyField
            End Get
            Set(ByVal value As String)
                Me.repricenotifyField = value
            End Set
        End Property

        Public Property repricingstatus() As String
            Get
                Return Me.repricingstatusField
            End Get
            Set(ByVal value As String)
                Me.repricingstatusField = value
            End Set
        End Property

        Public Property rollup() As String
            Get
                Return Me.rollupField
            End Get
            Set(ByVal value As String)
                Me.rollupField = value
            End Set
        End Property

        Public Property salesrepr() As String
            Get
                Return Me.salesreprField
            End Get
            Set(ByVal value As String)
                Me.salesreprField = value
            End Set
        End Property

        Public Property secterr() As String
            Get
                Return Me.secterrField
            End Get
            Set(ByVal value As String)
                Me.secterrField = value
            End Set
        End Property

        ''' <summary>
        ''' This value and settdiscperc below are flagged separately. Setting one flag does not send
        ''' the other value.
        ''' </summary>
        Public Property settdiscdays() As Integer
            Get
                ' The getter returns the stored day count. No check ties it to settdiscperc.
                Return Me.settdiscdaysField
            End Get
            Set(ByVal value As Integer)
                Me.settdiscdaysField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property settdiscdaysSpecified() As Boolean
            Get
                Return Me.settdiscdaysFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.settdiscdaysFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' settdiscperc is written only under settdiscpercSpecified, using the invariant decimal
        ''' point.
        ''' </summary>
        Public Property settdiscperc() As Double
            Get
                Return Me.settdiscpercField
            End Get
            Set(ByVal value As Double)
                Me.settdiscpercField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property settdiscpercSpecified() As Boolean
            Get
                Return Me.settdiscpercFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.settdiscpercFieldSpecified = value
            End Set
        End Property

        Public Property shipaddress() As String
            Get
                Return Me.shipaddressField
            End Get
            Set(ByVal value As String)
                Me.shipaddressField = value
            End Set
        End Property

        Public Property shipmethod() As String
            Get
                Return Me.shipmethodField
            End Get
            Set(ByVal value As String)
                Me.shipmethodField = value
            End Set
        End Property

        Public Property status() As String
            Get
                Return Me.statusField
            End Get
            Set(ByVal value As String)
                Me.statusField = value
            End Set
        End Property

        Public Property synchmessage() As String
            Get
                Return Me.synchmessageField
            End Get
            Set(ByVal value As String)
                Me.synchmessageField = value
            End Set
        End Property

        Public Property synchstatus() As String
            Get
                Return Me.synchstatusField
            End Get
            Set(ByVal value As String)
                Me.synchstatusField = value
            End Set
        End Property

        ''' <summary>
        ''' Same rule as the other amounts: the tax value is dropped from the XML unless
        ''' taxSpecified is True.
        ''' </summary>
        Public Property tax() As Double
            Get
                ' The getter returns the stored tax value even when taxSpecified is False.
                Return Me.taxField
            End Get
            Set(ByVal value As Double)
                Me.taxField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property taxSpecified() As Boolean
            Get
                Return Me.taxFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.taxFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' The underscore is part of the element name, because the property name is used as is.
        ''' </summary>
        Public Property tax_cid() As Integer
            Get
                ' The getter returns the stored Integer. Its flag, tax_cidSpecified, likewise
                ' keeps the underscore in its name.
                Return Me.tax_cidField
            End Get
            Set(ByVal value As Integer)
                Me.tax_cidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property tax_cidSpecified() As Boolean
            Get
                Return Me.tax_cidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.tax_cidFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' taxrate is a string, so it has no Specified flag. It is omitted only when Nothing.
        ''' </summary>
        Public Property taxrate() As String
            Get
                Return Me.taxrateField
            End Get
            Set(ByVal value As String)
                Me.taxrateField = value
            End Set
        End Property

        Public Property termsagreed() As String
            Get
                Return Me.termsagreedField
            End Get
            Set(ByVal value As String)
                Me.termsagreedField = value
            End Set
        End Property

        ''' <summary>
        ''' When reading a response, timestampSpecified False means the element was absent. The
        ''' value is then the default date, not a time from the service.
        ''' </summary>
        Public Property timestamp() As Date
            Get
                Return Me.timestampField
            End Get
            Set(ByVal value As Date)
                Me.timestampField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property timestampSpecified() As Boolean
            Get
                Return Me.timestampFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.timestampFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' updatedby in orders follows the same rules as in person: its own flag, with no automatic
        ''' value.
        ''' </summary>
        Public Property updatedby() As Integer
            Get
                Return Me.updatedbyField
            End Get
            Set(ByVal value As Integer)
                Me.updatedbyField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property updatedbySpecified() As Boolean
            Get
                Return Me.updatedbyFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.updatedbyFieldSpecified = value
            End Set
        End Property

        Public Property updateddate() As Date
            Get
                Return Me.updateddateField
            End Get
            Set(ByVal value As Date)
                Me.updateddateField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property updateddateSpecified() As Boolean
            Get
                Return Me.updateddateFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.updateddateFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' workflowid is the last flagged property of orders. With workflowidSpecified False, it is
        ''' not written at all.
        ''' </summary>
        Public Property workflowid() As Integer
            Get
                Return Me.workflowidField
            End Get
            Set(ByVal value As Integer)
                Me.workflowidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property workflowidSpecified() As Boolean
            Get
                Return Me.workflowidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                ' Like every flag here, this one is plain storage. Nothing in the class sets it
                ' when the matching value changes.
                Me.workflowidFieldSpecified = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' A named field holding a list of string values. It has no Specified flags, because both
    ''' members are reference types and are omitted when null.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>
    Public Class multiselectfield : Inherits ewarebase

        ''' <summary>
        ''' multiselectfieldnameField is a plain string with no flag. Nothing links it to the
        ''' entries in recordsField.
        ''' </summary>
        Private multiselectfieldnameField As String
        ''' <summary>
        ''' Each array entry is written as its own element, with no wrapper around the list.
        ''' </summary>
        Private recordsField() As String

        ''' <summary>
        ''' A null name leaves the element out of the XML.
        ''' </summary>
        Public Property multiselectfieldname() As String
            Get
                ' The getter returns the stored name, or Nothing if none was assigned or read.
                Return Me.multiselectfieldnameField
            End Get
            Set(ByVal value As String)
                ' Any text is accepted, including "", which is then written as an empty element.
                Me.multiselectfieldnameField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlElement on an array flattens it into repeated "records" elements directly inside this
        ''' type. Both a null array and an empty array produce no "records" elements at all, so the
        ''' receiver cannot distinguish them.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("records")>
        Public Property records() As String()
            Get
                ' This returns the array itself, not a copy. Changing an entry through it changes
                ' what will be serialized.
                Return Me.recordsField
            End Get
            Set(ByVal value() As String)
                ' The caller's array is kept as is. For example, a three-entry array yields three
                ' records elements in index order, and later edits by the caller show up in the
                ' output.
                Me.recordsField = value
            End Set
        End Property

    End Class

End Namespace
