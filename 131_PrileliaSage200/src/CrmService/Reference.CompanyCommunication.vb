Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace CrmService
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Partial Public Class company
        Inherits ewarebase
        
        ''' <summary>
        ''' This class is the wire shape of a company record for the CRM SOAP service, read and
        ''' written by XmlSerializer. Each public property maps to a child element of the same name.
        ''' The serializer writes them in declared order, after the members of ewarebase. Because
        ''' the class is Partial, public read/write members added in another part are serialized
        ''' too. No property here checks, trims or converts what it is given.
        ''' </summary>
        Private peopleField As ewarebaselist
        
        ''' <summary>
        ''' address, email and phone hold the same list type as people. The serializer matches a
        ''' child element to a member only by its exact, case-sensitive name, so renaming the
        ''' address property renames the element that is written, and a received address element
        ''' then goes unmatched.
        ''' </summary>
        Private addressField As ewarebaselist
        
        ''' <summary>
        ''' email here is a list, while communication.email is a single String. The two members
        ''' share a name but not a shape on the wire, so a value cannot be moved from one record
        ''' type to the other by plain assignment.
        ''' </summary>
        Private emailField As ewarebaselist
        
        ''' <summary>
        ''' phone is the last of the four list members. They are declared before every number, date
        ''' and string member, so in each company that is written out they come right after the
        ''' members of ewarebase and ahead of channelid.
        ''' </summary>
        Private phoneField As ewarebaselist
        
        ''' <summary>
        ''' Every value-type member is paired with an XxxSpecified Boolean. XmlSerializer writes
        ''' channelid only while channelidSpecified is True. When it reads a channelid element, it
        ''' sets the flag to True. A new instance therefore sends none of its numbers or dates until
        ''' their flags are set.
        ''' </summary>
        Private channelidField As Integer
        
        ''' <summary>
        ''' Like every Boolean field, this flag starts False. No setter in this class changes it as
        ''' a side effect, so only code that assigns channelidSpecified, or the serializer when it
        ''' reads a channelid element, makes it True.
        ''' </summary>
        Private channelidFieldSpecified As Boolean
        
        ''' <summary>
        ''' For example, companyid = 42 with companyidSpecified left False sends no companyid
        ''' element. After companyidSpecified = True, it sends
        ''' &lt;companyid&gt;42&lt;/companyid&gt;. Setting the value never sets the flag. Clearing
        ''' the flag later keeps the stored 42 but stops it being sent.
        ''' </summary>
        Private companyidField As Integer
        
        ''' <summary>
        ''' A company read from a response and reused as the body of a later request sends back each
        ''' number and date that arrived, because reading left their flags True. To send only the
        ''' members that changed, clear the other flags first.
        ''' </summary>
        Private companyidFieldSpecified As Boolean
        
        ''' <summary>
        ''' createdby has no range check beyond the Integer type itself. Any value from -2147483648
        ''' to 2147483647 can be stored and sent. A received value outside that range, or one that
        ''' is not a whole number, makes the read throw an InvalidOperationException and stores
        ''' nothing.
        ''' </summary>
        Private createdbyField As Integer
        
        ''' <summary>
        ''' createdbySpecified and createddateSpecified are independent. Setting one leaves the
        ''' other as it was, so a request can carry createdby without createddate, or the reverse.
        ''' </summary>
        Private createdbyFieldSpecified As Boolean
        
        ''' <summary>
        ''' Date members start at Date.MinValue. A flag set to True without assigning a value sends
        ''' that minimum date. The Kind of the Date decides whether a time-zone offset is written
        ''' after the time.
        ''' </summary>
        Private createddateField As Date
        
        ''' <summary>
        ''' A received createddate written without an offset is read with Kind Unspecified. Date
        ''' comparisons ignore Kind, so comparing it with a local or UTC time from elsewhere
        ''' compares clock readings only, not instants.
        ''' </summary>
        Private createddateFieldSpecified As Boolean
        
        ''' <summary>
        ''' String members have no flag. Nothing leaves the element out, while an empty string
        ''' writes an empty element, so the two reach the service differently.
        ''' </summary>
        Private employeesField As String
        
        ''' <summary>
        ''' indcode, like each String member of this class, is sent character for character. Text
        ''' holding characters that XML 1.0 does not allow, such as most control characters below
        ''' U+0020, can make writing or reading the message fail rather than being dropped.
        ''' </summary>
        Private indcodeField As String
        
        ''' <summary>
        ''' intforeignid is a String even though intid beside it is an Integer. It can therefore
        ''' hold values that are not numbers and keeps any leading zeros. Nothing here converts
        ''' between the two members or checks that they agree.
        ''' </summary>
        Private intforeignidField As String
        
        ''' <summary>
        ''' intid and the primary...id members follow the flag rule. A 0 stored with its flag True
        ''' is sent as 0, not left out.
        ''' </summary>
        Private intidField As Integer
        
        ''' <summary>
        ''' intid and intidSpecified are set by separate statements, and they can be set in either
        ''' order because neither is read until the object is serialized. Both must be set before
        ''' that point for intid to be written.
        ''' </summary>
        Private intidFieldSpecified As Boolean
        
        ''' <summary>
        ''' intlastsyncdate keeps full Date precision in memory, and the serializer writes
        ''' fractional seconds as well. A value that comes back from the service equals the one sent
        ''' only if the service keeps the same precision.
        ''' </summary>
        Private intlastsyncdateField As Date
        
        ''' <summary>
        ''' After a read, check intlastsyncdateSpecified before using intlastsyncdate. With the flag
        ''' False the value is Date.MinValue, which sorts before every real date, so a test for
        ''' records changed since the last sync would treat every record as changed.
        ''' </summary>
        Private intlastsyncdateFieldSpecified As Boolean
        
        ''' <summary>
        ''' librarydir is passed through unchanged. Backslashes and other path characters need no
        ''' escaping in XML. Ampersands and angle brackets are escaped by the writer and restored on
        ''' read, so the text after a write and a read matches the text that was assigned.
        ''' </summary>
        Private librarydirField As String
        
        ''' <summary>
        ''' mailrestriction, optout and promote are Strings, so whatever codes the service uses are
        ''' kept exactly as received. Code that tests them must compare the exact text, including
        ''' case and spacing, because nothing here normalises or converts them.
        ''' </summary>
        Private mailrestrictionField As String
        
        Private nameField As String
        
        Private optoutField As String
        
        ''' <summary>
        ''' The four primary...id members are plain Integers, unlike the Nullable ids on
        ''' communication, so none of them can be sent as nil. For each one, the only choice is
        ''' between leaving the element out and sending a number.
        ''' </summary>
        Private primaryaccountidField As Integer
        
        ''' <summary>
        ''' primaryaccountidSpecified changes only its own field. Setting it False does not reset
        ''' primaryaccountid, so the stored number is written again if the flag is later set back to
        ''' True.
        ''' </summary>
        Private primaryaccountidFieldSpecified As Boolean
        
        ''' <summary>
        ''' primaryaddressid is not checked against the entries held in address, and primarypersonid
        ''' is not checked against people. A company can be sent with ids that match none of its own
        ''' list entries.
        ''' </summary>
        Private primaryaddressidField As Integer
        
        Private primaryaddressidFieldSpecified As Boolean
        
        ''' <summary>
        ''' Setting primarypersonid never changes people, and changing people never updates
        ''' primarypersonid or its flag. Keeping the two consistent is left to the caller.
        ''' </summary>
        Private primarypersonidField As Integer
        
        Private primarypersonidFieldSpecified As Boolean
        
        Private primaryuseridField As Integer
        
        Private primaryuseridFieldSpecified As Boolean
        
        Private promoteField As String
        
        Private revenueField As String
        
        ''' <summary>
        ''' secterr appears as a String on both record types, so a value read from a company can be
        ''' assigned to a communication unchanged.
        ''' </summary>
        Private secterrField As String
        
        ''' <summary>
        ''' sector and secterr are separate Strings. Nothing here links them or derives one from the
        ''' other.
        ''' </summary>
        Private sectorField As String
        
        Private slaidField As String
        
        Private sourceField As String
        
        ''' <summary>
        ''' status is a String on both record types. Its text is not checked against any list of
        ''' allowed values here.
        ''' </summary>
        Private statusField As String
        
        Private territoryField As String
        
        ''' <summary>
        ''' A received timestamp that carries an offset other than UTC is converted to local time on
        ''' read. If it is sent back unchanged, it names the same instant but is written with this
        ''' machine's offset, so the text may differ from what arrived.
        ''' </summary>
        Private timestampField As Date
        
        Private timestampFieldSpecified As Boolean
        
        Private typeField As String
        
        ''' <summary>
        ''' updatedby and createdby are set independently. No setter copies one into the other or
        ''' fills either in when other members change.
        ''' </summary>
        Private updatedbyField As Integer
        
        Private updatedbyFieldSpecified As Boolean
        
        ''' <summary>
        ''' No setter here refreshes updateddate. Code that changes a company and wants the service
        ''' to receive a new updateddate must assign it and set updateddateSpecified itself.
        ''' </summary>
        Private updateddateField As Date
        
        Private updateddateFieldSpecified As Boolean
        
        ''' <summary>
        ''' For example, uploaddateSpecified = True with uploaddate never assigned writes an
        ''' uploaddate element holding 0001-01-01T00:00:00, so the element is present rather than
        ''' absent.
        ''' </summary>
        Private uploaddateField As Date
        
        Private uploaddateFieldSpecified As Boolean
        
        ''' <summary>
        ''' website is stored exactly as given. No check is made that it is a well-formed address,
        ''' and no scheme or prefix is added.
        ''' </summary>
        Private websiteField As String
        
        ''' <summary>
        ''' workflowid is the last member declared in company, so when its flag is True it is the
        ''' final child element written for the record.
        ''' </summary>
        Private workflowidField As Integer
        
        Private workflowidFieldSpecified As Boolean
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property people() As ewarebaselist
            Get
                ' Because of IsNullable, a people list that is Nothing is written as an element
                ' marked xsi:nil="true", not left out. The same holds for address, email and
                ' phone. When read back, a nil element and a missing one both leave the property
                ' as Nothing.
                Return Me.peopleField
            End Get
            Set
                ' The setter stores whatever list it is given, Nothing included, without looking
                ' at its entries.
                Me.peopleField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property address() As ewarebaselist
            Get
                Return Me.addressField
            End Get
            Set
                Me.addressField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property email() As ewarebaselist
            Get
                Return Me.emailField
            End Get
            Set
                Me.emailField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property phone() As ewarebaselist
            Get
                Return Me.phoneField
            End Get
            Set
                Me.phoneField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property channelid() As Integer
            Get
                Return Me.channelidField
            End Get
            Set
                Me.channelidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property channelidSpecified() As Boolean
            Get
                ' XmlIgnore keeps the flag itself off the wire. The serializer still pairs it with
                ' channelid by name alone. If either name is changed so they no longer read as X
                ' and XSpecified, the pairing is lost and channelid is then always written.
                Return Me.channelidFieldSpecified
            End Get
            Set
                ' Setting this True without ever assigning channelid sends 0, the Integer default.
                Me.channelidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property companyid() As Integer
            Get
                ' After a response is read, a 0 here means nothing unless companyidSpecified is
                ' checked. An absent element leaves the value at 0 and the flag False, while a
                ' received 0 sets the flag True.
                Return Me.companyidField
            End Get
            Set
                Me.companyidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property companyidSpecified() As Boolean
            Get
                Return Me.companyidFieldSpecified
            End Get
            Set
                Me.companyidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property createdby() As Integer
            Get
                Return Me.createdbyField
            End Get
            Set
                Me.createdbyField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property createdbySpecified() As Boolean
            Get
                Return Me.createdbyFieldSpecified
            End Get
            Set
                Me.createdbyFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property createddate() As Date
            Get
                Return Me.createddateField
            End Get
            Set
                Me.createddateField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property createddateSpecified() As Boolean
            Get
                Return Me.createddateFieldSpecified
            End Get
            Set
                Me.createddateFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property employees() As String
            Get
                Return Me.employeesField
            End Get
            Set
                ' employees is text, so 1,200 and 1200 reach the service exactly as typed. No
                ' parsing into a count happens here, and a non-numeric value is accepted just as
                ' readily.
                Me.employeesField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property indcode() As String
            Get
                Return Me.indcodeField
            End Get
            Set
                Me.indcodeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property intforeignid() As String
            Get
                Return Me.intforeignidField
            End Get
            Set
                Me.intforeignidField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property intid() As Integer
            Get
                Return Me.intidField
            End Get
            Set
                Me.intidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property intidSpecified() As Boolean
            Get
                Return Me.intidFieldSpecified
            End Get
            Set
                Me.intidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property intlastsyncdate() As Date
            Get
                Return Me.intlastsyncdateField
            End Get
            Set
                Me.intlastsyncdateField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property intlastsyncdateSpecified() As Boolean
            Get
                Return Me.intlastsyncdateFieldSpecified
            End Get
            Set
                Me.intlastsyncdateFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property librarydir() As String
            Get
                Return Me.librarydirField
            End Get
            Set
                Me.librarydirField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property mailrestriction() As String
            Get
                Return Me.mailrestrictionField
            End Get
            Set
                Me.mailrestrictionField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property optout() As String
            Get
                Return Me.optoutField
            End Get
            Set
                Me.optoutField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property primaryaccountid() As Integer
            Get
                Return Me.primaryaccountidField
            End Get
            Set
                Me.primaryaccountidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property primaryaccountidSpecified() As Boolean
            Get
                Return Me.primaryaccountidFieldSpecified
            End Get
            Set
                Me.primaryaccountidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property primaryaddressid() As Integer
            Get
                Return Me.primaryaddressidField
            End Get
            Set
                Me.primaryaddressidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property primaryaddressidSpecified() As Boolean
            Get
                Return Me.primaryaddressidFieldSpecified
            End Get
            Set
                Me.primaryaddressidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property primarypersonid() As Integer
            Get
                Return Me.primarypersonidField
            End Get
            Set
                Me.primarypersonidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property primarypersonidSpecified() As Boolean
            Get
                Return Me.primarypersonidFieldSpecified
            End Get
            Set
                Me.primarypersonidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property primaryuserid() As Integer
            Get
                Return Me.primaryuseridField
            End Get
            Set
                Me.primaryuseridField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property primaryuseridSpecified() As Boolean
            Get
                Return Me.primaryuseridFieldSpecified
            End Get
            Set
                Me.primaryuseridFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property promote() As String
            Get
                Return Me.promoteField
            End Get
            Set
                Me.promoteField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property revenue() As String
            Get
                Return Me.revenueField
            End Get
            Set
                ' revenue is a String, so amounts keep the decimal and group separators the caller
                ' used. No culture conversion takes place, and different callers can write the
                ' same amount in different forms.
                Me.revenueField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property secterr() As String
            Get
                Return Me.secterrField
            End Get
            Set
                Me.secterrField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property sector() As String
            Get
                Return Me.sectorField
            End Get
            Set
                Me.sectorField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property slaid() As String
            Get
                Return Me.slaidField
            End Get
            Set
                Me.slaidField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property source() As String
            Get
                Return Me.sourceField
            End Get
            Set
                Me.sourceField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property status() As String
            Get
                Return Me.statusField
            End Get
            Set
                Me.statusField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property territory() As String
            Get
                Return Me.territoryField
            End Get
            Set
                Me.territoryField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property timestamp() As Date
            Get
                Return Me.timestampField
            End Get
            Set
                Me.timestampField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property timestampSpecified() As Boolean
            Get
                Return Me.timestampFieldSpecified
            End Get
            Set
                Me.timestampFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property type() As String
            Get
                Return Me.typeField
            End Get
            Set
                Me.typeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property updatedby() As Integer
            Get
                Return Me.updatedbyField
            End Get
            Set
                Me.updatedbyField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property updatedbySpecified() As Boolean
            Get
                Return Me.updatedbyFieldSpecified
            End Get
            Set
                Me.updatedbyFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property updateddate() As Date
            Get
                Return Me.updateddateField
            End Get
            Set
                Me.updateddateField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property updateddateSpecified() As Boolean
            Get
                Return Me.updateddateFieldSpecified
            End Get
            Set
                Me.updateddateFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property uploaddate() As Date
            Get
                Return Me.uploaddateField
            End Get
            Set
                Me.uploaddateField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property uploaddateSpecified() As Boolean
            Get
                Return Me.uploaddateFieldSpecified
            End Get
            Set
                Me.uploaddateFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property website() As String
            Get
                Return Me.websiteField
            End Get
            Set
                Me.websiteField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property workflowid() As Integer
            Get
                Return Me.workflowidField
            End Get
            Set
                Me.workflowidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property workflowidSpecified() As Boolean
            Get
                Return Me.workflowidFieldSpecified
            End Get
            Set
                Me.workflowidFieldSpecified = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Partial Public Class communication
        Inherits ewarebase
        
        ''' <summary>
        ''' This class follows the same rules as company. Integer and Date members are sent only
        ''' when their XxxSpecified flag is True, and strings are left out when Nothing. The four
        ''' ids at the end (userid, companyid, personid, addressid) are Nullable(Of Integer) and can
        ''' also be sent as nil.
        ''' </summary>
        Private actionField As String
        
        ''' <summary>
        ''' Neither class declares a constructor, so each gets the implicit parameterless one that
        ''' XmlSerializer needs to create instances while reading. If a constructor with parameters
        ''' is added, a parameterless one must also be declared, or the serializer cannot be built
        ''' for the type.
        ''' </summary>
        Private bccField As String
        
        ''' <summary>
        ''' caseid, leadid, opportunityid, orderid, quoteid, solutionid and targetlistid are
        ''' separate Integer members, each with its own flag. A communication can carry any mix of
        ''' them, and nothing here requires exactly one or checks that they belong together.
        ''' </summary>
        Private caseidField As Integer
        
        Private caseidFieldSpecified As Boolean
        
        Private ccField As String
        
        ''' <summary>
        ''' channelid has the same type and flag rule here as on company, so it can be copied
        ''' straight across. channelidSpecified must be copied with it, or the copied value is not
        ''' sent.
        ''' </summary>
        Private channelidField As Integer
        
        Private channelidFieldSpecified As Boolean
        
        ''' <summary>
        ''' communicationid is a plain Integer, unlike the four Nullable ids at the end of this
        ''' class, so it cannot carry a nil value. It is either written as a number or left out.
        ''' </summary>
        Private communicationidField As Integer
        
        Private communicationidFieldSpecified As Boolean
        
        ''' <summary>
        ''' Only its own setter changes completedtime. Changing percentcomplete or status never
        ''' fills it in or clears it.
        ''' </summary>
        Private completedtimeField As Date
        
        Private completedtimeFieldSpecified As Boolean
        
        Private createdbyField As Integer
        
        Private createdbyFieldSpecified As Boolean
        
        ''' <summary>
        ''' Both record types write dates in the same xs:dateTime form, so a createddate copied from
        ''' a company is written identically here, as long as createddateSpecified is copied as
        ''' well.
        ''' </summary>
        Private createddateField As Date
        
        Private createddateFieldSpecified As Boolean
        
        Private crmonlyField As String
        
        Private datetimeField As Date
        
        Private datetimeFieldSpecified As Boolean
        
        ''' <summary>
        ''' description and note are free-text Strings with no length limit applied here, so long
        ''' text is sent in full.
        ''' </summary>
        Private descriptionField As String
        
        ''' <summary>
        ''' docdir and docname are two separate Strings. Nothing here joins them into a path or
        ''' checks either one against a file system.
        ''' </summary>
        Private docdirField As String
        
        Private docnameField As String
        
        Private emailField As String
        
        Private emaillinkscreatedField As String
        
        ''' <summary>
        ''' exception holds text only. It is a String, not a System.Exception, and nothing in this
        ''' class raises, catches or inspects anything based on it.
        ''' </summary>
        Private exceptionField As String
        
        ''' <summary>
        ''' from can be a property name without brackets because From is not a reserved word in
        ''' Visual Basic, while to needs them. Either way, the element name matches the property
        ''' name.
        ''' </summary>
        Private fromField As String
        
        ''' <summary>
        ''' hasattachments, isalldayevent, ishtml, isstub and crmonly are strings, not Booleans.
        ''' Whatever text is stored is passed through as-is, and Nothing leaves the element out. No
        ''' conversion to or from True/False happens in this class.
        ''' </summary>
        Private hasattachmentsField As String
        
        Private isalldayeventField As String
        
        Private ishtmlField As String
        
        ''' <summary>
        ''' isreplytomsgid is an Integer with a flag, unlike the Strings among the is... members
        ''' around it. It is sent as a number and only while isreplytomsgidSpecified is True.
        ''' </summary>
        Private isreplytomsgidField As Integer
        
        Private isreplytomsgidFieldSpecified As Boolean
        
        Private isstubField As String
        
        Private leadidField As Integer
        
        Private leadidFieldSpecified As Boolean
        
        Private locationField As String
        
        ''' <summary>
        ''' mailchimpcampaignid, meetingid and outlookid are Strings, so ids from other systems are
        ''' kept as text of any form, with letters and leading zeros intact.
        ''' </summary>
        Private mailchimpcampaignidField As String
        
        Private meetingidField As String
        
        ''' <summary>
        ''' messageid is an Integer rather than text like meetingid. A text id cannot be stored
        ''' here, and a non-numeric messageid element in a response makes the whole read fail.
        ''' </summary>
        Private messageidField As Integer
        
        Private messageidFieldSpecified As Boolean
        
        Private noteField As String
        
        ''' <summary>
        ''' notifydelta is text, and notifytime is a Date with its own flag. Neither setter reads or
        ''' changes the other, so the two can disagree unless the caller keeps them in step.
        ''' </summary>
        Private notifydeltaField As String
        
        Private notifytimeField As Date
        
        Private notifytimeFieldSpecified As Boolean
        
        Private opportunityidField As Integer
        
        Private opportunityidFieldSpecified As Boolean
        
        Private orderidField As Integer
        
        Private orderidFieldSpecified As Boolean
        
        Private organizerField As String
        
        ''' <summary>
        ''' originaldatetime and originaltodatetime are flagged separately from datetime and
        ''' todatetime. Changing the current times leaves these untouched and unsent unless their
        ''' own flags are set.
        ''' </summary>
        Private originaldatetimeField As Date
        
        Private originaldatetimeFieldSpecified As Boolean
        
        Private originaltodatetimeField As Date
        
        Private originaltodatetimeFieldSpecified As Boolean
        
        Private outcomeField As String
        
        Private outlookidField As String
        
        Private percentcompleteField As Integer
        
        ''' <summary>
        ''' For example, percentcomplete = 50 with percentcompleteSpecified = True writes a
        ''' percentcomplete element holding 50, and 150 or -1 would be written in exactly the same
        ''' way.
        ''' </summary>
        Private percentcompleteFieldSpecified As Boolean
        
        ''' <summary>
        ''' priority is text, not a number, so its value is sent as typed. No ordering or range is
        ''' applied here.
        ''' </summary>
        Private priorityField As String
        
        Private privateField As String
        
        Private quoteidField As Integer
        
        Private quoteidFieldSpecified As Boolean
        
        Private recurrenceidField As Integer
        
        Private recurrenceidFieldSpecified As Boolean
        
        Private replytoField As String
        
        Private secterrField As String
        
        Private smsmessagesentField As String
        
        Private smsnotificationField As String
        
        Private solutionidField As Integer
        
        Private solutionidFieldSpecified As Boolean
        
        Private statusField As String
        
        Private subjectField As String
        
        Private targetlistidField As Integer
        
        Private targetlistidFieldSpecified As Boolean
        
        Private taskreminderField As String
        
        Private timestampField As Date
        
        Private timestampFieldSpecified As Boolean
        
        Private toField As String
        
        ''' <summary>
        ''' todatetime has its own flag, separate from datetime's. Setting one pair leaves the other
        ''' unsent, and neither setter checks that one time comes before the other.
        ''' </summary>
        Private todatetimeField As Date
        
        Private todatetimeFieldSpecified As Boolean
        
        Private typeField As String
        
        Private updatedbyField As Integer
        
        Private updatedbyFieldSpecified As Boolean
        
        Private updateddateField As Date
        
        Private updateddateFieldSpecified As Boolean
        
        ''' <summary>
        ''' waveitemid and workflowid are the last Integer members before the four Nullable ids.
        ''' When flagged, they are written after every other member except those four ids.
        ''' </summary>
        Private waveitemidField As Integer
        
        Private waveitemidFieldSpecified As Boolean
        
        Private workflowidField As Integer
        
        Private workflowidFieldSpecified As Boolean
        
        ''' <summary>
        ''' userid, companyid, personid and addressid each have three wire states. With the
        ''' Specified flag False the element is left out. With the flag True and the value Nothing,
        ''' an element marked xsi:nil="true" is written. With the flag True and a number, that
        ''' number is written. For example, companyid = 7 with companyidSpecified = True sends
        ''' &lt;companyid&gt;7&lt;/companyid&gt;.
        ''' </summary>
        Private useridField As System.Nullable(Of Integer)
        
        Private useridFieldSpecified As Boolean
        
        Private companyidField As System.Nullable(Of Integer)
        
        Private companyidFieldSpecified As Boolean
        
        Private personidField As System.Nullable(Of Integer)
        
        Private personidFieldSpecified As Boolean
        
        Private addressidField As System.Nullable(Of Integer)
        
        Private addressidFieldSpecified As Boolean
        
        '''<remarks/>
        Public Property action() As String
            Get
                Return Me.actionField
            End Get
            Set
                Me.actionField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property bcc() As String
            Get
                ' bcc, cc, to, from and replyto are single strings passed through unchanged.
                ' Nothing here splits, parses or validates addresses.
                Return Me.bccField
            End Get
            Set
                Me.bccField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property caseid() As Integer
            Get
                Return Me.caseidField
            End Get
            Set
                Me.caseidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property caseidSpecified() As Boolean
            Get
                Return Me.caseidFieldSpecified
            End Get
            Set
                Me.caseidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property cc() As String
            Get
                Return Me.ccField
            End Get
            Set
                Me.ccField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property channelid() As Integer
            Get
                Return Me.channelidField
            End Get
            Set
                Me.channelidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property channelidSpecified() As Boolean
            Get
                Return Me.channelidFieldSpecified
            End Get
            Set
                Me.channelidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property communicationid() As Integer
            Get
                Return Me.communicationidField
            End Get
            Set
                Me.communicationidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property communicationidSpecified() As Boolean
            Get
                Return Me.communicationidFieldSpecified
            End Get
            Set
                Me.communicationidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property completedtime() As Date
            Get
                Return Me.completedtimeField
            End Get
            Set
                Me.completedtimeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property completedtimeSpecified() As Boolean
            Get
                Return Me.completedtimeFieldSpecified
            End Get
            Set
                Me.completedtimeFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property createdby() As Integer
            Get
                Return Me.createdbyField
            End Get
            Set
                Me.createdbyField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property createdbySpecified() As Boolean
            Get
                Return Me.createdbyFieldSpecified
            End Get
            Set
                Me.createdbyFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property createddate() As Date
            Get
                Return Me.createddateField
            End Get
            Set
                Me.createddateField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property createddateSpecified() As Boolean
            Get
                Return Me.createddateFieldSpecified
            End Get
            Set
                Me.createddateFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property crmonly() As String
            Get
                Return Me.crmonlyField
            End Get
            Set
                Me.crmonlyField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property datetime() As Date
            Get
                ' If datetimeSpecified is False after a read, this returns Date.MinValue, not a
                ' time taken from the record.
                Return Me.datetimeField
            End Get
            Set
                ' Assigning a Date here leaves datetimeSpecified unchanged. A new communication
                ' with only datetime assigned therefore goes out with no datetime element at all.
                Me.datetimeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property datetimeSpecified() As Boolean
            Get
                Return Me.datetimeFieldSpecified
            End Get
            Set
                Me.datetimeFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property description() As String
            Get
                Return Me.descriptionField
            End Get
            Set
                Me.descriptionField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property docdir() As String
            Get
                Return Me.docdirField
            End Get
            Set
                Me.docdirField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property docname() As String
            Get
                Return Me.docnameField
            End Get
            Set
                Me.docnameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property email() As String
            Get
                Return Me.emailField
            End Get
            Set
                Me.emailField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property emaillinkscreated() As String
            Get
                Return Me.emaillinkscreatedField
            End Get
            Set
                Me.emaillinkscreatedField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property exception() As String
            Get
                Return Me.exceptionField
            End Get
            Set
                Me.exceptionField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property from() As String
            Get
                Return Me.fromField
            End Get
            Set
                Me.fromField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property hasattachments() As String
            Get
                Return Me.hasattachmentsField
            End Get
            Set
                ' For example, storing the text True here sends that text, and storing Nothing
                ' sends no element. Because Option Strict is Off, assigning a Boolean here also
                ' compiles, and Visual Basic first turns it into the text True or False.
                Me.hasattachmentsField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property isalldayevent() As String
            Get
                Return Me.isalldayeventField
            End Get
            Set
                Me.isalldayeventField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ishtml() As String
            Get
                Return Me.ishtmlField
            End Get
            Set
                Me.ishtmlField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property isreplytomsgid() As Integer
            Get
                Return Me.isreplytomsgidField
            End Get
            Set
                Me.isreplytomsgidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property isreplytomsgidSpecified() As Boolean
            Get
                Return Me.isreplytomsgidFieldSpecified
            End Get
            Set
                Me.isreplytomsgidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property isstub() As String
            Get
                Return Me.isstubField
            End Get
            Set
                Me.isstubField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property leadid() As Integer
            Get
                Return Me.leadidField
            End Get
            Set
                Me.leadidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property leadidSpecified() As Boolean
            Get
                Return Me.leadidFieldSpecified
            End Get
            Set
                Me.leadidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property location() As String
            Get
                Return Me.locationField
            End Get
            Set
                Me.locationField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property mailchimpcampaignid() As String
            Get
                Return Me.mailchimpcampaignidField
            End Get
            Set
                Me.mailchimpcampaignidField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property meetingid() As String
            Get
                Return Me.meetingidField
            End Get
            Set
                Me.meetingidField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property messageid() As Integer
            Get
                Return Me.messageidField
            End Get
            Set
                Me.messageidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property messageidSpecified() As Boolean
            Get
                Return Me.messageidFieldSpecified
            End Get
            Set
                Me.messageidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property note() As String
            Get
                Return Me.noteField
            End Get
            Set
                Me.noteField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property notifydelta() As String
            Get
                Return Me.notifydeltaField
            End Get
            Set
                Me.notifydeltaField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property notifytime() As Date
            Get
                Return Me.notifytimeField
            End Get
            Set
                Me.notifytimeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property notifytimeSpecified() As Boolean
            Get
                Return Me.notifytimeFieldSpecified
            End Get
            Set
                Me.notifytimeFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property opportunityid() As Integer
            Get
                Return Me.opportunityidField
            End Get
            Set
                Me.opportunityidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property opportunityidSpecified() As Boolean
            Get
                Return Me.opportunityidFieldSpecified
            End Get
            Set
                Me.opportunityidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property orderid() As Integer
            Get
                Return Me.orderidField
            End Get
            Set
                Me.orderidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property orderidSpecified() As Boolean
            Get
                Return Me.orderidFieldSpecified
            End Get
            Set
                Me.orderidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property organizer() As String
            Get
                Return Me.organizerField
            End Get
            Set
                Me.organizerField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property originaldatetime() As Date
            Get
                Return Me.originaldatetimeField
            End Get
            Set
                Me.originaldatetimeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property originaldatetimeSpecified() As Boolean
            Get
                Return Me.originaldatetimeFieldSpecified
            End Get
            Set
                Me.originaldatetimeFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property originaltodatetime() As Date
            Get
                Return Me.originaltodatetimeField
            End Get
            Set
                Me.originaltodatetimeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property originaltodatetimeSpecified() As Boolean
            Get
                Return Me.originaltodatetimeFieldSpecified
            End Get
            Set
                Me.originaltodatetimeFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property outcome() As String
            Get
                Return Me.outcomeField
            End Get
            Set
                Me.outcomeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property outlookid() As String
            Get
                Return Me.outlookidField
            End Get
            Set
                Me.outlookidField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property percentcomplete() As Integer
            Get
                Return Me.percentcompleteField
            End Get
            Set
                ' The value is stored as given, with no range check here. It is sent only when
                ' percentcompleteSpecified is True.
                Me.percentcompleteField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property percentcompleteSpecified() As Boolean
            Get
                Return Me.percentcompleteFieldSpecified
            End Get
            Set
                Me.percentcompleteFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property priority() As String
            Get
                Return Me.priorityField
            End Get
            Set
                Me.priorityField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property [private]() As String
            Get
                ' The brackets only escape the Visual Basic keyword Private. The element on the
                ' wire is still named private.
                Return Me.privateField
            End Get
            Set
                Me.privateField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property quoteid() As Integer
            Get
                Return Me.quoteidField
            End Get
            Set
                Me.quoteidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property quoteidSpecified() As Boolean
            Get
                Return Me.quoteidFieldSpecified
            End Get
            Set
                Me.quoteidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property recurrenceid() As Integer
            Get
                Return Me.recurrenceidField
            End Get
            Set
                Me.recurrenceidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property recurrenceidSpecified() As Boolean
            Get
                Return Me.recurrenceidFieldSpecified
            End Get
            Set
                Me.recurrenceidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property replyto() As String
            Get
                Return Me.replytoField
            End Get
            Set
                Me.replytoField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property secterr() As String
            Get
                Return Me.secterrField
            End Get
            Set
                Me.secterrField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property smsmessagesent() As String
            Get
                Return Me.smsmessagesentField
            End Get
            Set
                Me.smsmessagesentField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property smsnotification() As String
            Get
                Return Me.smsnotificationField
            End Get
            Set
                Me.smsnotificationField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property solutionid() As Integer
            Get
                Return Me.solutionidField
            End Get
            Set
                Me.solutionidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property solutionidSpecified() As Boolean
            Get
                Return Me.solutionidFieldSpecified
            End Get
            Set
                Me.solutionidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property status() As String
            Get
                Return Me.statusField
            End Get
            Set
                Me.statusField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property subject() As String
            Get
                Return Me.subjectField
            End Get
            Set
                Me.subjectField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property targetlistid() As Integer
            Get
                Return Me.targetlistidField
            End Get
            Set
                Me.targetlistidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property targetlistidSpecified() As Boolean
            Get
                Return Me.targetlistidFieldSpecified
            End Get
            Set
                Me.targetlistidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property taskreminder() As String
            Get
                Return Me.taskreminderField
            End Get
            Set
                Me.taskreminderField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property timestamp() As Date
            Get
                Return Me.timestampField
            End Get
            Set
                Me.timestampField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property timestampSpecified() As Boolean
            Get
                Return Me.timestampFieldSpecified
            End Get
            Set
                Me.timestampFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property [to]() As String
            Get
                ' The brackets only escape the Visual Basic keyword To. The element on the wire is
                ' still named to.
                Return Me.toField
            End Get
            Set
                Me.toField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property todatetime() As Date
            Get
                Return Me.todatetimeField
            End Get
            Set
                ' For example, a datetime of 10:00 and a todatetime of 09:00 on the same day, with
                ' both flags True, are both written as given. Any check of their order falls to
                ' the caller.
                Me.todatetimeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property todatetimeSpecified() As Boolean
            Get
                Return Me.todatetimeFieldSpecified
            End Get
            Set
                Me.todatetimeFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property type() As String
            Get
                Return Me.typeField
            End Get
            Set
                Me.typeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property updatedby() As Integer
            Get
                Return Me.updatedbyField
            End Get
            Set
                Me.updatedbyField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property updatedbySpecified() As Boolean
            Get
                Return Me.updatedbyFieldSpecified
            End Get
            Set
                Me.updatedbyFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property updateddate() As Date
            Get
                Return Me.updateddateField
            End Get
            Set
                Me.updateddateField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property updateddateSpecified() As Boolean
            Get
                Return Me.updateddateFieldSpecified
            End Get
            Set
                Me.updateddateFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property waveitemid() As Integer
            Get
                Return Me.waveitemidField
            End Get
            Set
                Me.waveitemidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property waveitemidSpecified() As Boolean
            Get
                Return Me.waveitemidFieldSpecified
            End Get
            Set
                Me.waveitemidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property workflowid() As Integer
            Get
                Return Me.workflowidField
            End Get
            Set
                Me.workflowidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property workflowidSpecified() As Boolean
            Get
                Return Me.workflowidFieldSpecified
            End Get
            Set
                Me.workflowidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property userid() As System.Nullable(Of Integer)
            Get
                ' When this getter returns Nothing after a read, useridSpecified tells a nil
                ' element (True) from a missing one (False).
                Return Me.useridField
            End Get
            Set
                ' Assigning Nothing here does not clear useridSpecified. With the flag still True,
                ' the next request sends userid as nil rather than leaving it out.
                Me.useridField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property useridSpecified() As Boolean
            Get
                ' Leaving this False drops userid from the request even when userid holds a
                ' number.
                Return Me.useridFieldSpecified
            End Get
            Set
                Me.useridFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property companyid() As System.Nullable(Of Integer)
            Get
                ' This companyid is Nullable(Of Integer), unlike the Integer companyid on company.
                ' Code moving an id between the two must convert it. HasValue should be tested
                ' first, since reading .Value on an empty one throws InvalidOperationException.
                Return Me.companyidField
            End Get
            Set
                ' To copy from a company, assign company.companyid only when
                ' company.companyidSpecified is True, then set this companyidSpecified to True. An
                ' Integer widens to Nullable(Of Integer) implicitly, so a 42 there arrives here as
                ' 42.
                Me.companyidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property companyidSpecified() As Boolean
            Get
                Return Me.companyidFieldSpecified
            End Get
            Set
                Me.companyidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property personid() As System.Nullable(Of Integer)
            Get
                Return Me.personidField
            End Get
            Set
                ' personid and personidSpecified must both be set. Assigning a number here leaves
                ' the flag as it was, and while the flag is False the number is not sent.
                Me.personidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property personidSpecified() As Boolean
            Get
                Return Me.personidFieldSpecified
            End Get
            Set
                Me.personidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property addressid() As System.Nullable(Of Integer)
            Get
                Return Me.addressidField
            End Get
            Set
                Me.addressidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property addressidSpecified() As Boolean
            Get
                Return Me.addressidFieldSpecified
            End Get
            Set
                ' An element in a response that matches no property of this class is skipped on
                ' read rather than causing an error. A member renamed on only one side of the
                ' service is therefore lost silently.
                Me.addressidFieldSpecified = value
            End Set
        End Property
    End Class

End Namespace
