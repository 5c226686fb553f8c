' Defines four data classes, erpintegrations, email, currency and comm_link, that carry records to
' and from XML through System.Xml.Serialization.XmlSerializer. Each class derives from ewarebase
' and stores every public property in its own private backing field, with no logic beyond get and
' set. Every Integer, Date or Double property is paired with a Boolean xxxSpecified property
' marked XmlIgnore. The serializer reads that flag when writing and sets it when reading, so a
' caller must set both the value and its flag before the value appears in the output. String
' properties have no flag, and a Nothing string is left out of the XML.
Option Strict On
Option Explicit On


Namespace CrmService
    
    ''' <summary>
    ''' Maps to an XML type named erpintegrations in the namespace given by XmlType. No element
    ''' names are overridden, so each property is written as an element named exactly like the
    ''' property, and renaming a property changes the name the other side must match. Serializable
    ''' also lets formatter-based runtime serialization copy the private fields, flags included.
    ''' DebuggerStepThrough makes the debugger step over these accessors.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class erpintegrations
        Inherits ewarebase
        
        ''' <summary>
        ''' Backing store for accountmanager. As an Integer it starts at 0, so a record read from
        ''' XML without that element still reports 0, and only accountmanagerFieldSpecified tells
        ''' the two cases apart.
        ''' </summary>
        Private accountmanagerField As Integer
        
        ''' <summary>
        ''' XmlSerializer sets this True when it reads an accountmanager element, and callers set it
        ''' before sending. The accountmanager setter never changes it, so the two fields can
        ''' disagree.
        ''' </summary>
        Private accountmanagerFieldSpecified As Boolean
        
        ''' <summary>
        ''' Kept as String instead of Boolean, so whatever text the service sends is stored
        ''' unchanged. A Nothing value means the element is left out when writing.
        ''' </summary>
        Private allowcreateaccField As String
        
        ''' <summary>
        ''' Same String handling as allowcreateacc. An empty string is still written as an empty
        ''' element, unlike Nothing, which writes no element at all.
        ''' </summary>
        Private allowdeleteaccField As String
        
        Private companynameField As String
        
        ''' <summary>
        ''' Version text is carried verbatim and nothing here parses it. A value of "2.10" stays
        ''' text, and it sorts before "2.9" if a caller compares the strings.
        ''' </summary>
        Private contractversionField As String
        
        ''' <summary>
        ''' Numeric reference for the creator. A value of 0 is written only if
        ''' createdbyFieldSpecified is True.
        ''' </summary>
        Private createdbyField As Integer
        
        Private createdbyFieldSpecified As Boolean
        
        ''' <summary>
        ''' Holds Date.MinValue (midnight, 1 January of year 1) until set or read. An unset date
        ''' therefore looks like a real value unless its flag is checked.
        ''' </summary>
        Private createddateField As Date
        
        Private createddateFieldSpecified As Boolean
        
        Private createnewcompField As String
        
        ''' <summary>
        ''' Held and written as plain text like every other String in this class. Nothing here
        ''' encodes it, so whatever a caller assigns is what appears in the XML.
        ''' </summary>
        Private crmpasswordField As String
        
        ''' <summary>
        ''' An Integer here, while erpuser further down is a String, so the two user references
        ''' cannot be copied into each other without a conversion.
        ''' </summary>
        Private crmuserField As Integer
        
        Private crmuserFieldSpecified As Boolean
        
        Private erppasswordField As String
        
        ''' <summary>
        ''' Stored as plain text, not as a Uri. No format check happens, so a malformed address is
        ''' accepted and carried as is.
        ''' </summary>
        Private erpurlField As String
        
        Private erpuserField As String
        
        ''' <summary>
        ''' Record key as read from the XML. When building a new record, a caller can leave
        ''' integrationidFieldSpecified False so that no integrationid element is written.
        ''' </summary>
        Private integrationidField As Integer
        
        Private integrationidFieldSpecified As Boolean
        
        Private integrationnameField As String
        
        Private lastsyncconflictsField As Integer
        
        Private lastsyncconflictsFieldSpecified As Boolean
        
        ''' <summary>
        ''' XmlSerializer writes this Date in xs:dateTime form and includes or omits a time-zone
        ''' offset according to the value's Kind. A local time and a UTC time with the same clock
        ''' reading therefore produce different text.
        ''' </summary>
        Private lastsynctimeField As Date
        
        Private lastsynctimeFieldSpecified As Boolean
        
        Private maxnumerrorsField As Integer
        
        Private maxnumerrorsFieldSpecified As Boolean
        
        Private metadataversionField As String
        
        ''' <summary>
        ''' Like lastsynctime, an unset value is Date.MinValue with its flag False. Nothing in this
        ''' class computes nextsynctime from lastsynctime or syncinterval.
        ''' </summary>
        Private nextsynctimeField As Date
        
        Private nextsynctimeFieldSpecified As Boolean
        
        ''' <summary>
        ''' Another text value with no Specified partner. For a String, being Nothing is what marks
        ''' the value as absent.
        ''' </summary>
        Private priceprodinmulticurrencyField As String
        
        Private productnameField As String
        
        ''' <summary>
        ''' rtdschema, schemaversion and syncschema are independent text values, and no code here
        ''' keeps them consistent with each other or with metadataversion.
        ''' </summary>
        Private rtdschemaField As String
        
        Private schemaversionField As String
        
        ''' <summary>
        ''' Text rather than Boolean, so any check on it is a text comparison that depends on exact
        ''' spelling and case.
        ''' </summary>
        Private syncenabledField As String
        
        ''' <summary>
        ''' An Integer with its own flag and no range check. Once the flag is True, 0 or a negative
        ''' number is stored and serialized like any other value.
        ''' </summary>
        Private syncintervalField As Integer
        
        Private syncintervalFieldSpecified As Boolean
        
        Private syncschemaField As String
        
        Private syncstatusField As String
        
        ''' <summary>
        ''' Unlike the other identifiers in this class, this one is kept as a String, so leading
        ''' zeros or non-digit characters survive a round trip untouched.
        ''' </summary>
        Private territoryidField As String
        
        Private timeoutField As Integer
        
        Private timeoutFieldSpecified As Boolean
        
        ''' <summary>
        ''' A Date stored and flagged like createddate. Nothing here updates it when other
        ''' properties change.
        ''' </summary>
        Private timestampField As Date
        
        Private timestampFieldSpecified As Boolean
        
        Private updatedbyField As Integer
        
        Private updatedbyFieldSpecified As Boolean
        
        Private updateddateField As Date
        
        Private updateddateFieldSpecified As Boolean
        
        ''' <summary>
        ''' Plain pass-through with no side effects. After accountmanager = 12 the value is stored,
        ''' but accountmanagerSpecified stays False, so XmlSerializer writes no accountmanager
        ''' element and 12 never leaves the object.
        ''' </summary>
        Public Property accountmanager() As Integer
            Get
                Return Me.accountmanagerField
            End Get
            Set
                ' No validation or clamping is done, so any Integer, including a negative one, is
                ' stored as given.
                Me.accountmanagerField = value
            End Set
        End Property
        
        ''' <summary>
        ''' XmlIgnore stops the flag from being written as its own element. XmlSerializer links it
        ''' to accountmanager purely by the name pattern member plus Specified, so renaming one
        ''' without the other silently breaks the pairing.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property accountmanagerSpecified() As Boolean
            Get
                Return Me.accountmanagerFieldSpecified
            End Get
            Set
                ' Setting this True while accountmanager is still 0 sends an explicit 0, which
                ' differs in the XML from sending nothing.
                Me.accountmanagerFieldSpecified = value
            End Set
        End Property
        
        Public Property allowcreateacc() As String
            Get
                Return Me.allowcreateaccField
            End Get
            Set
                Me.allowcreateaccField = value
            End Set
        End Property
        
        Public Property allowdeleteacc() As String
            Get
                Return Me.allowdeleteaccField
            End Get
            Set
                Me.allowdeleteaccField = value
            End Set
        End Property
        
        Public Property companyname() As String
            Get
                Return Me.companynameField
            End Get
            Set
                Me.companynameField = value
            End Set
        End Property
        
        Public Property contractversion() As String
            Get
                Return Me.contractversionField
            End Get
            Set
                Me.contractversionField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Worked case: createdby = 7 with createdbySpecified True writes a createdby element
        ''' containing 7. With the flag False the element is omitted, even though the property still
        ''' reads 7.
        ''' </summary>
        Public Property createdby() As Integer
            Get
                Return Me.createdbyField
            End Get
            Set
                Me.createdbyField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property createdbySpecified() As Boolean
            Get
                Return Me.createdbyFieldSpecified
            End Get
            Set
                Me.createdbyFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' When the element is present, deserialization sets both this value and
        ''' createddateSpecified. An incoming record without it keeps Date.MinValue and a False
        ''' flag.
        ''' </summary>
        Public Property createddate() As Date
            Get
                Return Me.createddateField
            End Get
            Set
                Me.createddateField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property createddateSpecified() As Boolean
            Get
                Return Me.createddateFieldSpecified
            End Get
            Set
                Me.createddateFieldSpecified = value
            End Set
        End Property
        
        Public Property createnewcomp() As String
            Get
                Return Me.createnewcompField
            End Get
            Set
                Me.createnewcompField = value
            End Set
        End Property
        
        Public Property crmpassword() As String
            Get
                Return Me.crmpasswordField
            End Get
            Set
                Me.crmpasswordField = value
            End Set
        End Property
        
        Public Property crmuser() As Integer
            Get
                Return Me.crmuserField
            End Get
            Set
                Me.crmuserField = value
            End Set
        End Property
        
        ''' <summary>
        ''' When reading, this flag is the only way to tell a missing crmuser element from one that
        ''' carried 0.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property crmuserSpecified() As Boolean
            Get
                Return Me.crmuserFieldSpecified
            End Get
            Set
                Me.crmuserFieldSpecified = value
            End Set
        End Property
        
        Public Property erppassword() As String
            Get
                Return Me.erppasswordField
            End Get
            Set
                Me.erppasswordField = value
            End Set
        End Property
        
        Public Property erpurl() As String
            Get
                Return Me.erpurlField
            End Get
            Set
                Me.erpurlField = value
            End Set
        End Property
        
        Public Property erpuser() As String
            Get
                Return Me.erpuserField
            End Get
            Set
                Me.erpuserField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The getter returns the stored number whatever integrationidSpecified says, so reading a
        ''' fresh object gives 0 with no error.
        ''' </summary>
        Public Property integrationid() As Integer
            Get
                Return Me.integrationidField
            End Get
            Set
                Me.integrationidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property integrationidSpecified() As Boolean
            Get
                Return Me.integrationidFieldSpecified
            End Get
            Set
                Me.integrationidFieldSpecified = value
            End Set
        End Property
        
        Public Property integrationname() As String
            Get
                Return Me.integrationnameField
            End Get
            Set
                Me.integrationnameField = value
            End Set
        End Property
        
        ''' <summary>
        ''' No increment logic exists here. The value changes only through this setter or through
        ''' deserialization.
        ''' </summary>
        Public Property lastsyncconflicts() As Integer
            Get
                Return Me.lastsyncconflictsField
            End Get
            Set
                Me.lastsyncconflictsField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property lastsyncconflictsSpecified() As Boolean
            Get
                Return Me.lastsyncconflictsFieldSpecified
            End Get
            Set
                Me.lastsyncconflictsFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' Returns the stored Date untouched, with no conversion to local or universal time on get
        ''' or set.
        ''' </summary>
        Public Property lastsynctime() As Date
            Get
                Return Me.lastsynctimeField
            End Get
            Set
                Me.lastsynctimeField = value
            End Set
        End Property
        
        ''' <summary>
        ''' A caller that copies lastsynctime from another record must copy this flag too. Otherwise
        ''' the copied date stays in memory but is dropped when serialized.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property lastsynctimeSpecified() As Boolean
            Get
                Return Me.lastsynctimeFieldSpecified
            End Get
            Set
                Me.lastsynctimeFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' No bound is enforced. A value of 0 is legal and is sent only when maxnumerrorsSpecified
        ''' is True.
        ''' </summary>
        Public Property maxnumerrors() As Integer
            Get
                Return Me.maxnumerrorsField
            End Get
            Set
                Me.maxnumerrorsField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property maxnumerrorsSpecified() As Boolean
            Get
                Return Me.maxnumerrorsFieldSpecified
            End Get
            Set
                Me.maxnumerrorsFieldSpecified = value
            End Set
        End Property
        
        Public Property metadataversion() As String
            Get
                Return Me.metadataversionField
            End Get
            Set
                Me.metadataversionField = value
            End Set
        End Property
        
        Public Property nextsynctime() As Date
            Get
                Return Me.nextsynctimeField
            End Get
            Set
                Me.nextsynctimeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property nextsynctimeSpecified() As Boolean
            Get
                Return Me.nextsynctimeFieldSpecified
            End Get
            Set
                Me.nextsynctimeFieldSpecified = value
            End Set
        End Property
        
        Public Property priceprodinmulticurrency() As String
            Get
                Return Me.priceprodinmulticurrencyField
            End Get
            Set
                Me.priceprodinmulticurrencyField = value
            End Set
        End Property
        
        Public Property productname() As String
            Get
                Return Me.productnameField
            End Get
            Set
                Me.productnameField = value
            End Set
        End Property
        
        Public Property rtdschema() As String
            Get
                Return Me.rtdschemaField
            End Get
            Set
                Me.rtdschemaField = value
            End Set
        End Property
        
        Public Property schemaversion() As String
            Get
                Return Me.schemaversionField
            End Get
            Set
                Me.schemaversionField = value
            End Set
        End Property
        
        Public Property syncenabled() As String
            Get
                Return Me.syncenabledField
            End Get
            Set
                Me.syncenabledField = value
            End Set
        End Property
        
        Public Property syncinterval() As Integer
            Get
                Return Me.syncintervalField
            End Get
            Set
                Me.syncintervalField = value
            End Set
        End Property
        
        ''' <summary>
        ''' XmlIgnore applies only to the flag. syncinterval itself is still written when the flag
        ''' is True.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property syncintervalSpecified() As Boolean
            Get
                Return Me.syncintervalFieldSpecified
            End Get
            Set
                Me.syncintervalFieldSpecified = value
            End Set
        End Property
        
        Public Property syncschema() As String
            Get
                Return Me.syncschemaField
            End Get
            Set
                Me.syncschemaField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Status is kept as free text, and this property enforces no set of allowed values.
        ''' </summary>
        Public Property syncstatus() As String
            Get
                Return Me.syncstatusField
            End Get
            Set
                Me.syncstatusField = value
            End Set
        End Property
        
        Public Property territoryid() As String
            Get
                Return Me.territoryidField
            End Get
            Set
                Me.territoryidField = value
            End Set
        End Property
        
        ''' <summary>
        ''' No unit conversion happens here, so whatever number is assigned is sent unchanged.
        ''' </summary>
        Public Property timeout() As Integer
            Get
                Return Me.timeoutField
            End Get
            Set
                Me.timeoutField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property timeoutSpecified() As Boolean
            Get
                Return Me.timeoutFieldSpecified
            End Get
            Set
                Me.timeoutFieldSpecified = value
            End Set
        End Property
        
        Public Property timestamp() As Date
            Get
                Return Me.timestampField
            End Get
            Set
                Me.timestampField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property timestampSpecified() As Boolean
            Get
                Return Me.timestampFieldSpecified
            End Get
            Set
                Me.timestampFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' Same value-plus-flag pattern as createdby. Setting updatedby alone does not put it into
        ''' the XML output.
        ''' </summary>
        Public Property updatedby() As Integer
            Get
                Return Me.updatedbyField
            End Get
            Set
                Me.updatedbyField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property updatedbySpecified() As Boolean
            Get
                Return Me.updatedbyFieldSpecified
            End Get
            Set
                Me.updatedbyFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' As with createddate, the default Date.MinValue is written only if updateddateSpecified
        ''' is set to True.
        ''' </summary>
        Public Property updateddate() As Date
            Get
                Return Me.updateddateField
            End Get
            Set
                Me.updateddateField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property updateddateSpecified() As Boolean
            Get
                Return Me.updateddateFieldSpecified
            End Get
            Set
                ' The flag setter only stores the value. It does not check that updateddate was
                ' ever assigned.
                Me.updateddateFieldSpecified = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Carries one email record as XML type email, in the same namespace as the other classes. It
    ''' shares the created, updated and timestamp members and the value-plus-Specified pattern with
    ''' them, and adds type text, channel and segment numbers, and the int-prefixed members.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class email
        Inherits ewarebase
        
        ''' <summary>
        ''' A String with no flag. Nothing omits the element, and the element is named type exactly
        ''' as the property is.
        ''' </summary>
        Private typeField As String
        
        ''' <summary>
        ''' An Integer defaulting to 0. With channelidFieldSpecified False, an outgoing email
        ''' carries no channelid element.
        ''' </summary>
        Private channelidField As Integer
        
        Private channelidFieldSpecified As Boolean
        
        Private createdbyField As Integer
        
        Private createdbyFieldSpecified As Boolean
        
        Private createddateField As Date
        
        Private createddateFieldSpecified As Boolean
        
        ''' <summary>
        ''' The address is plain text with no format check, so any string, including an empty one,
        ''' is stored and written.
        ''' </summary>
        Private emailaddressField As String
        
        ''' <summary>
        ''' Numeric key of the record. For a record read from XML, emailidFieldSpecified being True
        ''' shows that the key was actually present.
        ''' </summary>
        Private emailidField As Integer
        
        Private emailidFieldSpecified As Boolean
        
        ''' <summary>
        ''' Stored as text, while intid below is an Integer. The two int-prefixed identifiers
        ''' therefore have different XML content and cannot be assigned to each other without
        ''' conversion.
        ''' </summary>
        Private intforeignidField As String
        
        Private intidField As Integer
        
        Private intidFieldSpecified As Boolean
        
        ''' <summary>
        ''' Holds Date.MinValue until read or set, and its flag decides whether the date is written.
        ''' </summary>
        Private intlastsyncdateField As Date
        
        Private intlastsyncdateFieldSpecified As Boolean
        
        ''' <summary>
        ''' Text without a Specified partner, following the same rule as the other Strings here:
        ''' Nothing means absent.
        ''' </summary>
        Private promoteField As String
        
        Private segmentidField As Integer
        
        Private segmentidFieldSpecified As Boolean
        
        Private timestampField As Date
        
        Private timestampFieldSpecified As Boolean
        
        Private updatedbyField As Integer
        
        Private updatedbyFieldSpecified As Boolean
        
        Private updateddateField As Date
        
        Private updateddateFieldSpecified As Boolean
        
        Public Property type() As String
            Get
                Return Me.typeField
            End Get
            Set
                Me.typeField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Example: channelid = 3 with channelidSpecified True writes 3. Leaving the flag False
        ''' writes nothing, so the output carries no channelid.
        ''' </summary>
        Public Property channelid() As Integer
            Get
                Return Me.channelidField
            End Get
            Set
                Me.channelidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property channelidSpecified() As Boolean
            Get
                Return Me.channelidFieldSpecified
            End Get
            Set
                Me.channelidFieldSpecified = value
            End Set
        End Property
        
        Public Property createdby() As Integer
            Get
                Return Me.createdbyField
            End Get
            Set
                Me.createdbyField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property createdbySpecified() As Boolean
            Get
                Return Me.createdbyFieldSpecified
            End Get
            Set
                Me.createdbyFieldSpecified = value
            End Set
        End Property
        
        Public Property createddate() As Date
            Get
                Return Me.createddateField
            End Get
            Set
                Me.createddateField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property createddateSpecified() As Boolean
            Get
                Return Me.createddateFieldSpecified
            End Get
            Set
                Me.createddateFieldSpecified = value
            End Set
        End Property
        
        Public Property emailaddress() As String
            Get
                Return Me.emailaddressField
            End Get
            Set
                Me.emailaddressField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The getter returns 0 for an unloaded record. emailidSpecified, not this value, shows
        ''' whether a key exists.
        ''' </summary>
        Public Property emailid() As Integer
            Get
                Return Me.emailidField
            End Get
            Set
                Me.emailidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property emailidSpecified() As Boolean
            Get
                Return Me.emailidFieldSpecified
            End Get
            Set
                Me.emailidFieldSpecified = value
            End Set
        End Property
        
        Public Property intforeignid() As String
            Get
                Return Me.intforeignidField
            End Get
            Set
                Me.intforeignidField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Same flag rule as emailid. A record whose intid element was absent returns 0 here.
        ''' </summary>
        Public Property intid() As Integer
            Get
                Return Me.intidField
            End Get
            Set
                Me.intidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property intidSpecified() As Boolean
            Get
                Return Me.intidFieldSpecified
            End Get
            Set
                Me.intidFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' Round-trips through XmlSerializer as xs:dateTime. As with the dates in erpintegrations,
        ''' the Kind of the assigned Date controls whether an offset is written.
        ''' </summary>
        Public Property intlastsyncdate() As Date
            Get
                Return Me.intlastsyncdateField
            End Get
            Set
                Me.intlastsyncdateField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property intlastsyncdateSpecified() As Boolean
            Get
                Return Me.intlastsyncdateFieldSpecified
            End Get
            Set
                Me.intlastsyncdateFieldSpecified = value
            End Set
        End Property
        
        Public Property promote() As String
            Get
                Return Me.promoteField
            End Get
            Set
                Me.promoteField = value
            End Set
        End Property
        
        ''' <summary>
        ''' No range rule applies here, and 0 is sent only when segmentidSpecified is True.
        ''' </summary>
        Public Property segmentid() As Integer
            Get
                Return Me.segmentidField
            End Get
            Set
                Me.segmentidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property segmentidSpecified() As Boolean
            Get
                Return Me.segmentidFieldSpecified
            End Get
            Set
                Me.segmentidFieldSpecified = value
            End Set
        End Property
        
        Public Property timestamp() As Date
            Get
                Return Me.timestampField
            End Get
            Set
                Me.timestampField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property timestampSpecified() As Boolean
            Get
                Return Me.timestampFieldSpecified
            End Get
            Set
                Me.timestampFieldSpecified = value
            End Set
        End Property
        
        Public Property updatedby() As Integer
            Get
                Return Me.updatedbyField
            End Get
            Set
                Me.updatedbyField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property updatedbySpecified() As Boolean
            Get
                Return Me.updatedbyFieldSpecified
            End Get
            Set
                Me.updatedbyFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' Setting updateddate without updateddateSpecified leaves the XML output unchanged, so the
        ''' change stays in memory only.
        ''' </summary>
        Public Property updateddate() As Date
            Get
                Return Me.updateddateField
            End Get
            Set
                Me.updateddateField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property updateddateSpecified() As Boolean
            Get
                Return Me.updateddateFieldSpecified
            End Get
            Set
                Me.updateddateFieldSpecified = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Carries one currency record as XML type currency. It holds an identifier, a Double rate, an
    ''' Integer decimal precision, and text for the symbol and iseucurrency, plus the same audit
    ''' members as the other classes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class currency
        Inherits ewarebase
        
        Private createdbyField As Integer
        
        Private createdbyFieldSpecified As Boolean
        
        Private createddateField As Date
        
        Private createddateFieldSpecified As Boolean
        
        ''' <summary>
        ''' Key of the currency. The flag tells a real id of 0 apart from an absent one.
        ''' </summary>
        Private currencyidField As Integer
        
        Private currencyidFieldSpecified As Boolean
        
        ''' <summary>
        ''' Only stored. Nothing in this class rounds rate or any amount to this many places.
        ''' </summary>
        Private decimalprecisionField As Integer
        
        Private decimalprecisionFieldSpecified As Boolean
        
        ''' <summary>
        ''' Kept as text rather than Boolean, with Nothing meaning the element is omitted.
        ''' </summary>
        Private iseucurrencyField As String
        
        ''' <summary>
        ''' XmlSerializer writes this Double in culture-invariant form with a period as the decimal
        ''' separator, whatever the machine's regional settings. A rate of 1.25 is sent as 1.25,
        ''' never 1,25.
        ''' </summary>
        Private rateField As Double
        
        ''' <summary>
        ''' When this is False on an incoming record, rate reads 0.0. A caller dividing by rate must
        ''' test this flag first, or 100 / rate gives Infinity.
        ''' </summary>
        Private rateFieldSpecified As Boolean
        
        ''' <summary>
        ''' Stored and written exactly as given, with Nothing omitting the element.
        ''' </summary>
        Private symbolField As String
        
        Private timestampField As Date
        
        Private timestampFieldSpecified As Boolean
        
        Private updatedbyField As Integer
        
        Private updatedbyFieldSpecified As Boolean
        
        Private updateddateField As Date
        
        Private updateddateFieldSpecified As Boolean
        
        Public Property createdby() As Integer
            Get
                Return Me.createdbyField
            End Get
            Set
                Me.createdbyField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property createdbySpecified() As Boolean
            Get
                Return Me.createdbyFieldSpecified
            End Get
            Set
                Me.createdbyFieldSpecified = value
            End Set
        End Property
        
        Public Property createddate() As Date
            Get
                Return Me.createddateField
            End Get
            Set
                Me.createddateField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property createddateSpecified() As Boolean
            Get
                Return Me.createddateFieldSpecified
            End Get
            Set
                Me.createddateFieldSpecified = value
            End Set
        End Property
        
        Public Property currencyid() As Integer
            Get
                Return Me.currencyidField
            End Get
            Set
                Me.currencyidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property currencyidSpecified() As Boolean
            Get
                Return Me.currencyidFieldSpecified
            End Get
            Set
                Me.currencyidFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' No range is enforced. A negative precision is accepted and sent once
        ''' decimalprecisionSpecified is True.
        ''' </summary>
        Public Property decimalprecision() As Integer
            Get
                Return Me.decimalprecisionField
            End Get
            Set
                Me.decimalprecisionField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property decimalprecisionSpecified() As Boolean
            Get
                Return Me.decimalprecisionFieldSpecified
            End Get
            Set
                Me.decimalprecisionFieldSpecified = value
            End Set
        End Property
        
        Public Property iseucurrency() As String
            Get
                Return Me.iseucurrencyField
            End Get
            Set
                Me.iseucurrencyField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Pass-through with no rounding. Assigning 1.23456 keeps all digits even when
        ''' decimalprecision is 2.
        ''' </summary>
        Public Property rate() As Double
            Get
                Return Me.rateField
            End Get
            Set
                Me.rateField = value
            End Set
        End Property
        
        ''' <summary>
        ''' XmlSerializer reads this flag to decide whether to write rate, and sets it True when it
        ''' reads a rate element.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property rateSpecified() As Boolean
            Get
                Return Me.rateFieldSpecified
            End Get
            Set
                Me.rateFieldSpecified = value
            End Set
        End Property
        
        Public Property symbol() As String
            Get
                Return Me.symbolField
            End Get
            Set
                Me.symbolField = value
            End Set
        End Property
        
        Public Property timestamp() As Date
            Get
                Return Me.timestampField
            End Get
            Set
                Me.timestampField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property timestampSpecified() As Boolean
            Get
                Return Me.timestampFieldSpecified
            End Get
            Set
                Me.timestampFieldSpecified = value
            End Set
        End Property
        
        Public Property updatedby() As Integer
            Get
                Return Me.updatedbyField
            End Get
            Set
                Me.updatedbyField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property updatedbySpecified() As Boolean
            Get
                Return Me.updatedbyFieldSpecified
            End Get
            Set
                Me.updatedbyFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' Same Date.MinValue default and flag rule as createddate in this class.
        ''' </summary>
        Public Property updateddate() As Date
            Get
                Return Me.updateddateField
            End Get
            Set
                Me.updateddateField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property updateddateSpecified() As Boolean
            Get
                Return Me.updateddateFieldSpecified
            End Get
            Set
                Me.updateddateFieldSpecified = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Carries one comm_link record as XML type comm_link. It holds its own key, several
    ''' comm_-prefixed Integer references, a status number and a number of text values. Each
    ''' reference has its own Specified flag, so a link can send any subset of them, and properties
    ''' whose flags stay False produce no element.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class comm_link
        Inherits ewarebase
        
        ''' <summary>
        ''' Like each comm_ reference below, this Integer defaults to 0 and is written only when its
        ''' flag is True.
        ''' </summary>
        Private comm_accountidField As Integer
        
        Private comm_accountidFieldSpecified As Boolean
        
        ''' <summary>
        ''' Holds only the Integer reference, not an object, so nothing here can check that the
        ''' number points at an existing record.
        ''' </summary>
        Private comm_communicationidField As Integer
        
        Private comm_communicationidFieldSpecified As Boolean
        
        Private comm_companyidField As Integer
        
        Private comm_companyidFieldSpecified As Boolean
        
        ''' <summary>
        ''' Text with no flag. This class does not relate it to comm_waveresponse further down.
        ''' </summary>
        Private comm_initialwaveField As String
        
        Private comm_leadidField As Integer
        
        Private comm_leadidFieldSpecified As Boolean
        
        ''' <summary>
        ''' The only Date among the comm_ members. When unset it is Date.MinValue with its flag
        ''' False.
        ''' </summary>
        Private comm_notifytimeField As Date
        
        Private comm_notifytimeFieldSpecified As Boolean
        
        Private comm_orderidField As Integer
        
        Private comm_orderidFieldSpecified As Boolean
        
        Private comm_personidField As Integer
        
        Private comm_personidFieldSpecified As Boolean
        
        Private comm_quoteidField As Integer
        
        Private comm_quoteidFieldSpecified As Boolean
        
        Private comm_useridField As Integer
        
        Private comm_useridFieldSpecified As Boolean
        
        Private comm_waveresponseField As String
        
        ''' <summary>
        ''' This record's own key, separate from the comm_ references. Its flag shows whether the
        ''' key came with the XML.
        ''' </summary>
        Private commlinkidField As Integer
        
        Private commlinkidFieldSpecified As Boolean
        
        Private createdbyField As Integer
        
        Private createdbyFieldSpecified As Boolean
        
        Private createddateField As Date
        
        Private createddateFieldSpecified As Boolean
        
        ''' <summary>
        ''' Stored as text, although recordid below is an Integer. The two are stored independently,
        ''' and nothing here ties one to the other.
        ''' </summary>
        Private entityidField As String
        
        Private externalpersonidField As Integer
        
        Private externalpersonidFieldSpecified As Boolean
        
        ''' <summary>
        ''' Kept as text rather than Boolean, following the rule that Nothing means absent for
        ''' Strings.
        ''' </summary>
        Private isexternalattendeeField As String
        
        ''' <summary>
        ''' massemailsent and smsmessagesent are kept as text. This class never sets them itself, so
        ''' they change only through their setters or deserialization.
        ''' </summary>
        Private massemailsentField As String
        
        ''' <summary>
        ''' Free text with no format check.
        ''' </summary>
        Private recipientField As String
        
        Private recordidField As Integer
        
        Private recordidFieldSpecified As Boolean
        
        Private reminderField As String
        
        Private smsmessagesentField As String
        
        ''' <summary>
        ''' Numeric status with a flag. No meaning is attached to any number in this class, and 0 is
        ''' sent only when statusFieldSpecified is True.
        ''' </summary>
        Private statusField As Integer
        
        Private statusFieldSpecified As Boolean
        
        Private timestampField As Date
        
        Private timestampFieldSpecified As Boolean
        
        Private updatedbyField As Integer
        
        Private updatedbyFieldSpecified As Boolean
        
        Private updateddateField As Date
        
        Private updateddateFieldSpecified As Boolean
        
        ''' <summary>
        ''' Returns 0 for a link that does not reference an account. Check comm_accountidSpecified
        ''' to tell that apart from a reference to 0.
        ''' </summary>
        Public Property comm_accountid() As Integer
            Get
                Return Me.comm_accountidField
            End Get
            Set
                Me.comm_accountidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property comm_accountidSpecified() As Boolean
            Get
                Return Me.comm_accountidFieldSpecified
            End Get
            Set
                Me.comm_accountidFieldSpecified = value
            End Set
        End Property
        
        Public Property comm_communicationid() As Integer
            Get
                Return Me.comm_communicationidField
            End Get
            Set
                Me.comm_communicationidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property comm_communicationidSpecified() As Boolean
            Get
                Return Me.comm_communicationidFieldSpecified
            End Get
            Set
                Me.comm_communicationidFieldSpecified = value
            End Set
        End Property
        
        Public Property comm_companyid() As Integer
            Get
                Return Me.comm_companyidField
            End Get
            Set
                Me.comm_companyidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property comm_companyidSpecified() As Boolean
            Get
                Return Me.comm_companyidFieldSpecified
            End Get
            Set
                Me.comm_companyidFieldSpecified = value
            End Set
        End Property
        
        Public Property comm_initialwave() As String
            Get
                Return Me.comm_initialwaveField
            End Get
            Set
                Me.comm_initialwaveField = value
            End Set
        End Property
        
        Public Property comm_leadid() As Integer
            Get
                Return Me.comm_leadidField
            End Get
            Set
                Me.comm_leadidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property comm_leadidSpecified() As Boolean
            Get
                Return Me.comm_leadidFieldSpecified
            End Get
            Set
                Me.comm_leadidFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' No time-zone conversion happens on get or set, so the Kind of the assigned Date passes
        ''' straight into the XML.
        ''' </summary>
        Public Property comm_notifytime() As Date
            Get
                Return Me.comm_notifytimeField
            End Get
            Set
                Me.comm_notifytimeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property comm_notifytimeSpecified() As Boolean
            Get
                Return Me.comm_notifytimeFieldSpecified
            End Get
            Set
                Me.comm_notifytimeFieldSpecified = value
            End Set
        End Property
        
        Public Property comm_orderid() As Integer
            Get
                Return Me.comm_orderidField
            End Get
            Set
                Me.comm_orderidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property comm_orderidSpecified() As Boolean
            Get
                Return Me.comm_orderidFieldSpecified
            End Get
            Set
                Me.comm_orderidFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' Worked case: comm_personid = 42 with comm_personidSpecified = True and every other comm_
        ''' flag False produces a comm_link element whose only comm_ reference is comm_personid.
        ''' </summary>
        Public Property comm_personid() As Integer
            Get
                Return Me.comm_personidField
            End Get
            Set
                Me.comm_personidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property comm_personidSpecified() As Boolean
            Get
                Return Me.comm_personidFieldSpecified
            End Get
            Set
                Me.comm_personidFieldSpecified = value
            End Set
        End Property
        
        Public Property comm_quoteid() As Integer
            Get
                Return Me.comm_quoteidField
            End Get
            Set
                Me.comm_quoteidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property comm_quoteidSpecified() As Boolean
            Get
                Return Me.comm_quoteidFieldSpecified
            End Get
            Set
                Me.comm_quoteidFieldSpecified = value
            End Set
        End Property
        
        Public Property comm_userid() As Integer
            Get
                Return Me.comm_useridField
            End Get
            Set
                Me.comm_useridField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property comm_useridSpecified() As Boolean
            Get
                Return Me.comm_useridFieldSpecified
            End Get
            Set
                Me.comm_useridFieldSpecified = value
            End Set
        End Property
        
        Public Property comm_waveresponse() As String
            Get
                Return Me.comm_waveresponseField
            End Get
            Set
                Me.comm_waveresponseField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The setter accepts any number. Leaving commlinkidSpecified False keeps the key out of
        ''' the XML entirely.
        ''' </summary>
        Public Property commlinkid() As Integer
            Get
                Return Me.commlinkidField
            End Get
            Set
                Me.commlinkidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property commlinkidSpecified() As Boolean
            Get
                Return Me.commlinkidFieldSpecified
            End Get
            Set
                Me.commlinkidFieldSpecified = value
            End Set
        End Property
        
        Public Property createdby() As Integer
            Get
                Return Me.createdbyField
            End Get
            Set
                Me.createdbyField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property createdbySpecified() As Boolean
            Get
                Return Me.createdbyFieldSpecified
            End Get
            Set
                Me.createdbyFieldSpecified = value
            End Set
        End Property
        
        Public Property createddate() As Date
            Get
                Return Me.createddateField
            End Get
            Set
                Me.createddateField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property createddateSpecified() As Boolean
            Get
                Return Me.createddateFieldSpecified
            End Get
            Set
                Me.createddateFieldSpecified = value
            End Set
        End Property
        
        Public Property entityid() As String
            Get
                Return Me.entityidField
            End Get
            Set
                Me.entityidField = value
            End Set
        End Property
        
        ''' <summary>
        ''' An Integer reference with its own flag, independent of comm_personid, so both may be set
        ''' on the same link.
        ''' </summary>
        Public Property externalpersonid() As Integer
            Get
                Return Me.externalpersonidField
            End Get
            Set
                Me.externalpersonidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property externalpersonidSpecified() As Boolean
            Get
                Return Me.externalpersonidFieldSpecified
            End Get
            Set
                Me.externalpersonidFieldSpecified = value
            End Set
        End Property
        
        Public Property isexternalattendee() As String
            Get
                Return Me.isexternalattendeeField
            End Get
            Set
                Me.isexternalattendeeField = value
            End Set
        End Property
        
        Public Property massemailsent() As String
            Get
                Return Me.massemailsentField
            End Get
            Set
                Me.massemailsentField = value
            End Set
        End Property
        
        Public Property recipient() As String
            Get
                Return Me.recipientField
            End Get
            Set
                Me.recipientField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Paired with recordidSpecified. A record read without a recordid element reports 0.
        ''' </summary>
        Public Property recordid() As Integer
            Get
                Return Me.recordidField
            End Get
            Set
                Me.recordidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property recordidSpecified() As Boolean
            Get
                Return Me.recordidFieldSpecified
            End Get
            Set
                Me.recordidFieldSpecified = value
            End Set
        End Property
        
        Public Property reminder() As String
            Get
                Return Me.reminderField
            End Get
            Set
                Me.reminderField = value
            End Set
        End Property
        
        Public Property smsmessagesent() As String
            Get
                Return Me.smsmessagesentField
            End Get
            Set
                Me.smsmessagesentField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Example: status = 0 with statusSpecified True writes a status element of 0, while
        ''' leaving the flag False writes none. Both cases read back as 0 in memory.
        ''' </summary>
        Public Property status() As Integer
            Get
                Return Me.statusField
            End Get
            Set
                Me.statusField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property statusSpecified() As Boolean
            Get
                Return Me.statusFieldSpecified
            End Get
            Set
                Me.statusFieldSpecified = value
            End Set
        End Property
        
        Public Property timestamp() As Date
            Get
                Return Me.timestampField
            End Get
            Set
                Me.timestampField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property timestampSpecified() As Boolean
            Get
                Return Me.timestampFieldSpecified
            End Get
            Set
                Me.timestampFieldSpecified = value
            End Set
        End Property
        
        Public Property updatedby() As Integer
            Get
                Return Me.updatedbyField
            End Get
            Set
                Me.updatedbyField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property updatedbySpecified() As Boolean
            Get
                Return Me.updatedbyFieldSpecified
            End Get
            Set
                Me.updatedbyFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' Last audit member. Like every Date here, it defaults to Date.MinValue and is written
        ''' only when updateddateSpecified is True.
        ''' </summary>
        Public Property updateddate() As Date
            Get
                Return Me.updateddateField
            End Get
            Set
                Me.updateddateField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property updateddateSpecified() As Boolean
            Get
                Return Me.updateddateFieldSpecified
            End Get
            Set
                ' Assigning False after a read drops updateddate from any later serialization of
                ' the same object while keeping the value in memory.
                Me.updateddateFieldSpecified = value
            End Set
        End Property
    End Class
    
End Namespace
