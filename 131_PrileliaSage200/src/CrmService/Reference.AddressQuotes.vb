' Two data classes, address and quotes, hold record values that XmlSerializer reads from and
' writes to XML, one element per public property. Both derive from ewarebase. Each property is a
' plain get/set over a private backing field, with no validation, conversion or side effects, so
' whatever is assigned is exactly what gets written. Every Integer, Date and Double property, and
' the two nullable ids, is paired with an XmlIgnore Boolean ending in Specified. That flag decides
' whether the element is written at all, and it reports whether the element arrived. Callers must
' set a value and its Specified flag together; a String member is left out simply by being
' Nothing.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace CrmService
    
    ''' <summary>
    ''' SerializableAttribute lets field-based formatters copy the object, and they copy the private
    ''' fields, including every Specified flag, not the properties. DebuggerStepThrough makes the
    ''' debugger step over these trivial accessors. XmlType fixes the XML type namespace. Renaming
    ''' the class or changing that namespace changes the qualified type name XmlSerializer uses for
    ''' address.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class address
        Inherits ewarebase
        
        ''' <summary>
        ''' address1 to address5 have no Specified pair. A Nothing value makes XmlSerializer leave
        ''' the element out, while an empty string still writes an empty element, so Nothing and ""
        ''' are not interchangeable here.
        ''' </summary>
        Private address1Field As String
        
        Private address2Field As String
        
        Private address3Field As String
        
        Private address4Field As String
        
        Private address5Field As String
        
        ''' <summary>
        ''' Integer fields start at 0 on a new object, so 0 cannot by itself mean "not set". The
        ''' companion Specified field below carries that meaning instead.
        ''' </summary>
        Private addressidField As Integer
        
        ''' <summary>
        ''' Starts False, so a freshly created address writes no addressid element until a caller
        ''' sets addressidSpecified to True, even if addressid was assigned.
        ''' </summary>
        Private addressidFieldSpecified As Boolean
        
        Private channelidField As Integer
        
        Private channelidFieldSpecified As Boolean
        
        Private cityField As String
        
        Private countryField As String
        
        Private createdbyField As Integer
        
        Private createdbyFieldSpecified As Boolean
        
        ''' <summary>
        ''' Date fields default to Date.MinValue. If createddateSpecified is True while this is
        ''' still unassigned, that minimum value is written as a real date rather than being left
        ''' out.
        ''' </summary>
        Private createddateField As Date
        
        Private createddateFieldSpecified As Boolean
        
        Private intforeignidField As String
        
        Private intidField As Integer
        
        Private intidFieldSpecified As Boolean
        
        Private intlastsyncdateField As Date
        
        Private intlastsyncdateFieldSpecified As Boolean
        
        Private postcodeField As String
        
        Private promoteField As String
        
        Private segmentidField As Integer
        
        Private segmentidFieldSpecified As Boolean
        
        Private shipcontactField As String
        
        Private shipemailField As String
        
        Private shipfaxField As String
        
        Private shippostalnameField As String
        
        Private shiptelephoneField As String
        
        Private stateField As String
        
        Private timestampField As Date
        
        Private timestampFieldSpecified As Boolean
        
        Private updatedbyField As Integer
        
        Private updatedbyFieldSpecified As Boolean
        
        Private updateddateField As Date
        
        Private updateddateFieldSpecified As Boolean
        
        Private uszipplusfourField As String
        
        ''' <summary>
        ''' Unlike the other ids this is Nullable(Of Integer), which gives three serialized states.
        ''' The element is absent when Specified is False. It is present and marked xsi:nil when
        ''' Specified is True and the value is Nothing. Otherwise it carries the number.
        ''' </summary>
        Private companyidField As System.Nullable(Of Integer)
        
        Private companyidFieldSpecified As Boolean
        
        ''' <summary>
        ''' Same three-state shape as companyidField, but stored independently; setting one id and
        ''' its flag has no effect on the other.
        ''' </summary>
        Private personidField As System.Nullable(Of Integer)
        
        Private personidFieldSpecified As Boolean
        
        '''<remarks/>
        Public Property address1 As String
            Get
                ' Getters return the field unchanged, with no trimming or defaulting. A string
                ' read back after deserialization is the element text, or Nothing if the element
                ' was absent.
                Return Me.address1Field
            End Get
            Set
                ' Setters store without any checks, so any length or format the receiving side
                ' expects is not enforced at this point.
                Me.address1Field = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property address2 As String
            Get
                Return Me.address2Field
            End Get
            Set
                Me.address2Field = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property address3 As String
            Get
                Return Me.address3Field
            End Get
            Set
                Me.address3Field = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property address4 As String
            Get
                Return Me.address4Field
            End Get
            Set
                Me.address4Field = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property address5 As String
            Get
                Return Me.address5Field
            End Get
            Set
                Me.address5Field = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property addressid As Integer
            Get
                ' After deserialization this value is meaningful only when addressidSpecified is
                ' True. Otherwise the element was absent and this returns the default 0.
                Return Me.addressidField
            End Get
            Set
                ' Assigning addressid does not touch addressidSpecified. For example, setting
                ' addressid = 42 and nothing else leaves the flag False, so XmlSerializer writes
                ' no addressid element and 42 never leaves the object.
                Me.addressidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property addressidSpecified As Boolean
            Get
                ' XmlIgnore keeps the flag itself out of the XML. XmlSerializer still uses it by
                ' the member-name-plus-Specified convention: it decides from it whether to write
                ' addressid, and sets it to True when reading finds that element.
                Return Me.addressidFieldSpecified
            End Get
            Set
                ' Setting this True while addressid is still 0 writes an explicit 0, which is
                ' different from leaving the element out.
                Me.addressidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property channelid As Integer
            Get
                ' channelid follows the same value-plus-flag rule as addressid. Both channelid and
                ' channelidSpecified must be set for the number to be written.
                Return Me.channelidField
            End Get
            Set
                Me.channelidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property channelidSpecified As Boolean
            Get
                Return Me.channelidFieldSpecified
            End Get
            Set
                Me.channelidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property city As String
            Get
                ' city, country, postcode and state are ordinary strings with no flag. Each is
                ' written whenever it is not Nothing, in the same way as address1 to address5.
                Return Me.cityField
            End Get
            Set
                Me.cityField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property country As String
            Get
                Return Me.countryField
            End Get
            Set
                Me.countryField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property createdby As Integer
            Get
                ' createdby and updatedby are separate Integer fields, each with its own flag.
                ' Setting one pair leaves the other unset and unsent.
                Return Me.createdbyField
            End Get
            Set
                Me.createdbyField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property createdbySpecified As Boolean
            Get
                Return Me.createdbyFieldSpecified
            End Get
            Set
                Me.createdbyFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property createddate As Date
            Get
                ' Dates are written as xs:dateTime, and the Kind of the assigned value shapes the
                ' text. A Local value gains the machine's UTC offset, while an Unspecified one is
                ' written without any offset.
                Return Me.createddateField
            End Get
            Set
                Me.createddateField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property createddateSpecified As Boolean
            Get
                ' After deserialization this is True only if a createddate element was present.
                ' That lets a caller tell an explicitly sent Date.MinValue apart from a missing
                ' date.
                Return Me.createddateFieldSpecified
            End Get
            Set
                Me.createddateFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property intforeignid As String
            Get
                ' intforeignid is a String while intid below is an Integer with a flag. They are
                ' stored independently, and nothing here keeps them consistent with each other.
                Return Me.intforeignidField
            End Get
            Set
                Me.intforeignidField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property intid As Integer
            Get
                Return Me.intidField
            End Get
            Set
                Me.intidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property intidSpecified As Boolean
            Get
                Return Me.intidFieldSpecified
            End Get
            Set
                Me.intidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property intlastsyncdate As Date
            Get
                Return Me.intlastsyncdateField
            End Get
            Set
                Me.intlastsyncdateField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property intlastsyncdateSpecified As Boolean
            Get
                ' Clearing this to False before re-sending an object that was read earlier drops
                ' the intlastsyncdate element, even though the Date value stays in the field.
                Return Me.intlastsyncdateFieldSpecified
            End Get
            Set
                Me.intlastsyncdateFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property postcode As String
            Get
                Return Me.postcodeField
            End Get
            Set
                Me.postcodeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property promote As String
            Get
                ' promote is a String here and in quotes; any text assigned is stored and written
                ' as is, with no conversion.
                Return Me.promoteField
            End Get
            Set
                Me.promoteField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property segmentid As Integer
            Get
                ' segmentid, like the other Integer ids, is sent only when segmentidSpecified is
                ' True. A negative or zero value is accepted without complaint.
                Return Me.segmentidField
            End Get
            Set
                Me.segmentidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property segmentidSpecified As Boolean
            Get
                Return Me.segmentidFieldSpecified
            End Get
            Set
                Me.segmentidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property shipcontact As String
            Get
                ' The ship strings are separate from address1 to address5 and city. Nothing in
                ' this class copies values between them, so each must be filled on its own.
                Return Me.shipcontactField
            End Get
            Set
                Me.shipcontactField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property shipemail As String
            Get
                Return Me.shipemailField
            End Get
            Set
                Me.shipemailField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property shipfax As String
            Get
                Return Me.shipfaxField
            End Get
            Set
                Me.shipfaxField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property shippostalname As String
            Get
                Return Me.shippostalnameField
            End Get
            Set
                Me.shippostalnameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property shiptelephone As String
            Get
                Return Me.shiptelephoneField
            End Get
            Set
                Me.shiptelephoneField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property state As String
            Get
                Return Me.stateField
            End Get
            Set
                Me.stateField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property timestamp As Date
            Get
                ' timestamp is a Date with its own flag, separate from createddate and
                ' updateddate. None of the three is filled automatically, so any left unassigned
                ' stays Date.MinValue.
                Return Me.timestampField
            End Get
            Set
                Me.timestampField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property timestampSpecified As Boolean
            Get
                Return Me.timestampFieldSpecified
            End Get
            Set
                Me.timestampFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property updatedby As Integer
            Get
                Return Me.updatedbyField
            End Get
            Set
                Me.updatedbyField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property updatedbySpecified As Boolean
            Get
                Return Me.updatedbyFieldSpecified
            End Get
            Set
                Me.updatedbyFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property updateddate As Date
            Get
                Return Me.updateddateField
            End Get
            Set
                Me.updateddateField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property updateddateSpecified As Boolean
            Get
                ' An address read from XML keeps each flag as it was read. If the same object is
                ' sent back, only the elements that arrived are written again, unless a caller
                ' changes the flags.
                Return Me.updateddateFieldSpecified
            End Get
            Set
                Me.updateddateFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property uszipplusfour As String
            Get
                ' uszipplusfour is a separate String from postcode; the two are stored and
                ' serialized independently, and neither is derived from the other.
                Return Me.uszipplusfourField
            End Get
            Set
                Me.uszipplusfourField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property companyid As System.Nullable(Of Integer)
            Get
                ' Returns Nothing both when the element came as xsi:nil and when it was absent.
                ' Check companyidSpecified to tell those two cases apart.
                Return Me.companyidField
            End Get
            Set
                ' Assigning Nothing with companyidSpecified True writes an element marked xsi:nil.
                ' The IsNullable setting on the property is what allows that nil marker instead of
                ' dropping the element.
                Me.companyidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property companyidSpecified As Boolean
            Get
                ' False means no companyid element is written at all, whether companyid holds a
                ' number or Nothing.
                Return Me.companyidFieldSpecified
            End Get
            Set
                Me.companyidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property personid As System.Nullable(Of Integer)
            Get
                ' Read exactly like companyid: Nothing plus personidSpecified True means a nil
                ' element arrived, and Nothing plus False means none did.
                Return Me.personidField
            End Get
            Set
                Me.personidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property personidSpecified As Boolean
            Get
                ' Must be True for personid to be written, as a number or as an xsi:nil element.
                ' Leaving it False sends nothing for personid.
                Return Me.personidFieldSpecified
            End Get
            Set
                ' Setting this False after reading drops personid from the next write while
                ' keeping its value in memory.
                Me.personidFieldSpecified = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class quotes
        Inherits ewarebase
        
        ''' <summary>
        ''' Holds the item list with no Specified flag. Because the property is IsNullable, a
        ''' Nothing value is still written, as an element marked xsi:nil, rather than left out.
        ''' </summary>
        Private quoteitemsField As ewarebaselist
        
        ''' <summary>
        ''' Fields from here on belong to quotes alone. Like address, every Integer, Date and Double
        ''' here starts at its default with its flag False, so nothing numeric is written until
        ''' flags are set.
        ''' </summary>
        Private associatedidField As Integer
        
        Private associatedidFieldSpecified As Boolean
        
        ''' <summary>
        ''' billaddress and shipaddress are single Strings. Nothing in this class links a quote to
        ''' an address object or splits these into parts.
        ''' </summary>
        Private billaddressField As String
        
        ''' <summary>
        ''' conflictresdate defaults to Date.MinValue, and it is written only when
        ''' conflictresdateSpecified is True.
        ''' </summary>
        Private conflictresdateField As Date
        
        Private conflictresdateFieldSpecified As Boolean
        
        Private consigneeField As String
        
        Private contactidField As Integer
        
        Private contactidFieldSpecified As Boolean
        
        ''' <summary>
        ''' These are quotes' own fields. Although address has members with the same names, the two
        ''' classes share only ewarebase, so setting createdby on one never affects the other.
        ''' </summary>
        Private createdbyField As Integer
        
        Private createdbyFieldSpecified As Boolean
        
        Private createddateField As Date
        
        Private createddateFieldSpecified As Boolean
        
        Private crmaccountidField As Integer
        
        Private crmaccountidFieldSpecified As Boolean
        
        Private currencyField As String
        
        Private deliverydateField As Date
        
        Private deliverydateFieldSpecified As Boolean
        
        Private descriptionField As String
        
        ''' <summary>
        ''' Doubles start at 0.0. With discountamtSpecified False no element is written, while True
        ''' with 0.0 writes an explicit 0.
        ''' </summary>
        Private discountamtField As Double
        
        Private discountamtFieldSpecified As Boolean
        
        ''' <summary>
        ''' discountpc and discountamt are stored independently, and no code here derives one from
        ''' the other or from grossamt. For example, setting discountpc = 10 with grossamt = 200
        ''' leaves discountamt at whatever was assigned, not 20.
        ''' </summary>
        Private discountpcField As Double
        
        Private discountpcFieldSpecified As Boolean
        
        Private discounttypeField As String
        
        ''' <summary>
        ''' donotreprice, repricenotify and repricingstatus are Strings. Any text is kept as
        ''' assigned, and setting one of them changes no other field.
        ''' </summary>
        Private donotrepriceField As String
        
        Private erpreferenceField As String
        
        Private expiredeliveryField As Date
        
        Private expiredeliveryFieldSpecified As Boolean
        
        Private externalreferenceField As Integer
        
        Private externalreferenceFieldSpecified As Boolean
        
        ''' <summary>
        ''' grossamt, nettamt, nodiscamt, tax and lineitemdisc are separate Doubles, and the class
        ''' does no totalling. For example, nettamt stays 0 after grossamt and tax are set, unless a
        ''' caller assigns it and sets its flag.
        ''' </summary>
        Private grossamtField As Double
        
        Private grossamtFieldSpecified As Boolean
        
        Private intforeignidField As String
        
        Private intidField As Integer
        
        Private intidFieldSpecified As Boolean
        
        Private intlastsyncdateField As Date
        
        Private intlastsyncdateFieldSpecified As Boolean
        
        ''' <summary>
        ''' isquote is an Integer with a flag, not a Boolean. Any integer is accepted and written as
        ''' is.
        ''' </summary>
        Private isquoteField As Integer
        
        Private isquoteFieldSpecified As Boolean
        
        Private lineitemdiscField As Double
        
        Private lineitemdiscFieldSpecified As Boolean
        
        Private nettamtField As Double
        
        Private nettamtFieldSpecified As Boolean
        
        Private nodiscamtField As Double
        
        Private nodiscamtFieldSpecified As Boolean
        
        ''' <summary>
        ''' opened is a Date with its own flag; it is not set when the object is created, so it
        ''' stays Date.MinValue until assigned.
        ''' </summary>
        Private openedField As Date
        
        Private openedFieldSpecified As Boolean
        
        Private opportunityidField As Integer
        
        Private opportunityidFieldSpecified As Boolean
        
        Private orderquoteidField As Integer
        
        Private orderquoteidFieldSpecified As Boolean
        
        ''' <summary>
        ''' payterms, poref, pricinglistid and reference are Strings. pricinglistid is text despite
        ''' the id ending, so it has no Specified flag and is left out only when Nothing.
        ''' </summary>
        Private paytermsField As String
        
        Private porefField As String
        
        Private pricinglistidField As String
        
        Private promoteField As String
        
        Private referenceField As String
        
        Private repricenotifyField As String
        
        Private repricingstatusField As String
        
        Private rollupField As String
        
        Private salesreprField As String
        
        Private secterrField As String
        
        ''' <summary>
        ''' settdiscdays is an Integer and settdiscperc a Double, each with its own flag. Sending
        ''' one does not require or imply the other.
        ''' </summary>
        Private settdiscdaysField As Integer
        
        Private settdiscdaysFieldSpecified As Boolean
        
        Private settdiscpercField As Double
        
        Private settdiscpercFieldSpecified As Boolean
        
        Private shipaddressField As String
        
        Private shipmethodField As String
        
        Private statusField As String
        
        Private synchmessageField As String
        
        Private synchstatusField As String
        
        ''' <summary>
        ''' tax has its own flag and is independent of tax_cid and taxrate. Setting tax alone writes
        ''' no tax_cid element.
        ''' </summary>
        Private taxField As Double
        
        Private taxFieldSpecified As Boolean
        
        Private tax_cidField As Integer
        
        Private tax_cidFieldSpecified As Boolean
        
        ''' <summary>
        ''' taxrate is a String even though tax is a Double. No parsing links them, so a taxrate of
        ''' "20" does not change tax.
        ''' </summary>
        Private taxrateField As String
        
        Private termsagreedField As String
        
        Private timestampField As Date
        
        Private timestampFieldSpecified As Boolean
        
        Private updatedbyField As Integer
        
        Private updatedbyFieldSpecified As Boolean
        
        Private updateddateField As Date
        
        Private updateddateFieldSpecified As Boolean
        
        Private workflowidField As Integer
        
        Private workflowidFieldSpecified As Boolean
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property quoteitems As ewarebaselist
            Get
                ' After deserialization this is Nothing both when the element was absent and when
                ' it came as xsi:nil, since no flag separates the two cases.
                Return Me.quoteitemsField
            End Get
            Set
                ' Assigning Nothing does not omit the element. The IsNullable setting makes
                ' XmlSerializer write a nil element, so a receiver always sees a quoteitems
                ' element from a serialized quote.
                Me.quoteitemsField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property associatedid As Integer
            Get
                Return Me.associatedidField
            End Get
            Set
                Me.associatedidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property associatedidSpecified As Boolean
            Get
                ' True after reading only if an associatedid element was present; a caller sending
                ' associatedid must set this to True as well.
                Return Me.associatedidFieldSpecified
            End Get
            Set
                Me.associatedidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property billaddress As String
            Get
                Return Me.billaddressField
            End Get
            Set
                Me.billaddressField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property conflictresdate As Date
            Get
                Return Me.conflictresdateField
            End Get
            Set
                Me.conflictresdateField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property conflictresdateSpecified As Boolean
            Get
                ' Must be True for conflictresdate to be written. A value left at Date.MinValue
                ' with this flag True is sent as that date.
                Return Me.conflictresdateFieldSpecified
            End Get
            Set
                Me.conflictresdateFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property consignee As String
            Get
                Return Me.consigneeField
            End Get
            Set
                Me.consigneeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property contactid As Integer
            Get
                ' contactid is written only with contactidSpecified True. The setter accepts any
                ' Integer, including 0, which is then sent explicitly.
                Return Me.contactidField
            End Get
            Set
                Me.contactidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property contactidSpecified As Boolean
            Get
                Return Me.contactidFieldSpecified
            End Get
            Set
                Me.contactidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property createdby As Integer
            Get
                Return Me.createdbyField
            End Get
            Set
                Me.createdbyField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property createdbySpecified As Boolean
            Get
                Return Me.createdbyFieldSpecified
            End Get
            Set
                Me.createdbyFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property createddate As Date
            Get
                Return Me.createddateField
            End Get
            Set
                Me.createddateField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property createddateSpecified As Boolean
            Get
                Return Me.createddateFieldSpecified
            End Get
            Set
                Me.createddateFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property crmaccountid As Integer
            Get
                ' crmaccountid is an Integer id with a flag, independent of opportunityid and
                ' contactid; none is checked against the others.
                Return Me.crmaccountidField
            End Get
            Set
                Me.crmaccountidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property crmaccountidSpecified As Boolean
            Get
                Return Me.crmaccountidFieldSpecified
            End Get
            Set
                Me.crmaccountidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property currency As String
            Get
                ' currency is free text. Nothing here checks it against any list or ties it to the
                ' Double amounts.
                Return Me.currencyField
            End Get
            Set
                Me.currencyField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property deliverydate As Date
            Get
                ' deliverydate and expiredelivery are independent Dates, and no ordering between
                ' them is checked. An expiredelivery earlier than deliverydate is stored and sent
                ' as given.
                Return Me.deliverydateField
            End Get
            Set
                Me.deliverydateField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property deliverydateSpecified As Boolean
            Get
                Return Me.deliverydateFieldSpecified
            End Get
            Set
                Me.deliverydateFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property description As String
            Get
                Return Me.descriptionField
            End Get
            Set
                Me.descriptionField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property discountamt As Double
            Get
                Return Me.discountamtField
            End Get
            Set
                Me.discountamtField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property discountamtSpecified As Boolean
            Get
                Return Me.discountamtFieldSpecified
            End Get
            Set
                Me.discountamtFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property discountpc As Double
            Get
                Return Me.discountpcField
            End Get
            Set
                Me.discountpcField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property discountpcSpecified As Boolean
            Get
                Return Me.discountpcFieldSpecified
            End Get
            Set
                Me.discountpcFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property discounttype As String
            Get
                Return Me.discounttypeField
            End Get
            Set
                Me.discounttypeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property donotreprice As String
            Get
                Return Me.donotrepriceField
            End Get
            Set
                Me.donotrepriceField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property erpreference As String
            Get
                Return Me.erpreferenceField
            End Get
            Set
                Me.erpreferenceField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property expiredelivery As Date
            Get
                Return Me.expiredeliveryField
            End Get
            Set
                Me.expiredeliveryField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property expiredeliverySpecified As Boolean
            Get
                Return Me.expiredeliveryFieldSpecified
            End Get
            Set
                Me.expiredeliveryFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property externalreference As Integer
            Get
                ' externalreference is an Integer with a flag while erpreference is a String; the
                ' two are stored and sent separately.
                Return Me.externalreferenceField
            End Get
            Set
                Me.externalreferenceField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property externalreferenceSpecified As Boolean
            Get
                Return Me.externalreferenceFieldSpecified
            End Get
            Set
                Me.externalreferenceFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property grossamt As Double
            Get
                ' Returns the stored Double as is; no rounding is applied, so a value such as
                ' 199.999 is written with all its digits.
                Return Me.grossamtField
            End Get
            Set
                Me.grossamtField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property grossamtSpecified As Boolean
            Get
                Return Me.grossamtFieldSpecified
            End Get
            Set
                Me.grossamtFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property intforeignid As String
            Get
                Return Me.intforeignidField
            End Get
            Set
                Me.intforeignidField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property intid As Integer
            Get
                Return Me.intidField
            End Get
            Set
                Me.intidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property intidSpecified As Boolean
            Get
                Return Me.intidFieldSpecified
            End Get
            Set
                Me.intidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property intlastsyncdate As Date
            Get
                Return Me.intlastsyncdateField
            End Get
            Set
                Me.intlastsyncdateField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property intlastsyncdateSpecified As Boolean
            Get
                Return Me.intlastsyncdateFieldSpecified
            End Get
            Set
                Me.intlastsyncdateFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property isquote As Integer
            Get
                ' After reading, 0 here means an explicit 0 only when isquoteSpecified is True;
                ' otherwise it is the default.
                Return Me.isquoteField
            End Get
            Set
                Me.isquoteField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property isquoteSpecified As Boolean
            Get
                Return Me.isquoteFieldSpecified
            End Get
            Set
                Me.isquoteFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property lineitemdisc As Double
            Get
                Return Me.lineitemdiscField
            End Get
            Set
                Me.lineitemdiscField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property lineitemdiscSpecified As Boolean
            Get
                Return Me.lineitemdiscFieldSpecified
            End Get
            Set
                Me.lineitemdiscFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property nettamt As Double
            Get
                ' Doubles are written through invariant-culture formatting, so 12.5 becomes "12.5"
                ' whatever the machine's culture settings.
                Return Me.nettamtField
            End Get
            Set
                Me.nettamtField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property nettamtSpecified As Boolean
            Get
                Return Me.nettamtFieldSpecified
            End Get
            Set
                Me.nettamtFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property nodiscamt As Double
            Get
                Return Me.nodiscamtField
            End Get
            Set
                Me.nodiscamtField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property nodiscamtSpecified As Boolean
            Get
                Return Me.nodiscamtFieldSpecified
            End Get
            Set
                Me.nodiscamtFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property opened As Date
            Get
                ' opened is written as xs:dateTime like every Date here, so the Kind of the
                ' assigned value decides whether an offset appears.
                Return Me.openedField
            End Get
            Set
                Me.openedField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property openedSpecified As Boolean
            Get
                Return Me.openedFieldSpecified
            End Get
            Set
                Me.openedFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property opportunityid As Integer
            Get
                Return Me.opportunityidField
            End Get
            Set
                Me.opportunityidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property opportunityidSpecified As Boolean
            Get
                Return Me.opportunityidFieldSpecified
            End Get
            Set
                Me.opportunityidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property orderquoteid As Integer
            Get
                ' orderquoteid is an Integer with its own flag and is not tied to isquote; both
                ' must be set separately to be sent.
                Return Me.orderquoteidField
            End Get
            Set
                Me.orderquoteidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property orderquoteidSpecified As Boolean
            Get
                Return Me.orderquoteidFieldSpecified
            End Get
            Set
                Me.orderquoteidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property payterms As String
            Get
                Return Me.paytermsField
            End Get
            Set
                Me.paytermsField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property poref As String
            Get
                Return Me.porefField
            End Get
            Set
                Me.porefField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property pricinglistid As String
            Get
                Return Me.pricinglistidField
            End Get
            Set
                Me.pricinglistidField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property promote As String
            Get
                Return Me.promoteField
            End Get
            Set
                Me.promoteField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property reference As String
            Get
                Return Me.referenceField
            End Get
            Set
                Me.referenceField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property repricenotify As String
            Get
                Return Me.repricenotifyField
            End Get
            Set
                Me.repricenotifyField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property repricingstatus As String
            Get
                Return Me.repricingstatusField
            End Get
            Set
                Me.repricingstatusField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property rollup As String
            Get
                Return Me.rollupField
            End Get
            Set
                Me.rollupField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property salesrepr As String
            Get
                Return Me.salesreprField
            End Get
            Set
                Me.salesreprField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property secterr As String
            Get
                Return Me.secterrField
            End Get
            Set
                Me.secterrField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property settdiscdays As Integer
            Get
                ' settdiscdays is returned as stored; no range is enforced, so a negative count
                ' passes through to the XML.
                Return Me.settdiscdaysField
            End Get
            Set
                Me.settdiscdaysField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property settdiscdaysSpecified As Boolean
            Get
                Return Me.settdiscdaysFieldSpecified
            End Get
            Set
                Me.settdiscdaysFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property settdiscperc As Double
            Get
                Return Me.settdiscpercField
            End Get
            Set
                Me.settdiscpercField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property settdiscpercSpecified As Boolean
            Get
                Return Me.settdiscpercFieldSpecified
            End Get
            Set
                Me.settdiscpercFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property shipaddress As String
            Get
                Return Me.shipaddressField
            End Get
            Set
                Me.shipaddressField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property shipmethod As String
            Get
                Return Me.shipmethodField
            End Get
            Set
                Me.shipmethodField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property status As String
            Get
                ' status, synchstatus and synchmessage are plain Strings. Nothing here restricts
                ' them to known values or updates one when another changes.
                Return Me.statusField
            End Get
            Set
                Me.statusField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property synchmessage As String
            Get
                Return Me.synchmessageField
            End Get
            Set
                Me.synchmessageField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property synchstatus As String
            Get
                Return Me.synchstatusField
            End Get
            Set
                Me.synchstatusField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property tax As Double
            Get
                ' Returns tax as assigned; it is not recalculated from taxrate or the other
                ' amounts.
                Return Me.taxField
            End Get
            Set
                Me.taxField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property taxSpecified As Boolean
            Get
                Return Me.taxFieldSpecified
            End Get
            Set
                Me.taxFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property tax_cid As Integer
            Get
                ' tax_cid is sent only when tax_cidSpecified is True, regardless of whether tax or
                ' taxrate are set.
                Return Me.tax_cidField
            End Get
            Set
                Me.tax_cidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property tax_cidSpecified As Boolean
            Get
                Return Me.tax_cidFieldSpecified
            End Get
            Set
                Me.tax_cidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property taxrate As String
            Get
                Return Me.taxrateField
            End Get
            Set
                Me.taxrateField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property termsagreed As String
            Get
                Return Me.termsagreedField
            End Get
            Set
                Me.termsagreedField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property timestamp As Date
            Get
                ' timestamp, createddate and updateddate are never filled in by this class; a
                ' caller must set each value and its flag to have it written.
                Return Me.timestampField
            End Get
            Set
                Me.timestampField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property timestampSpecified As Boolean
            Get
                Return Me.timestampFieldSpecified
            End Get
            Set
                Me.timestampFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property updatedby As Integer
            Get
                Return Me.updatedbyField
            End Get
            Set
                Me.updatedbyField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property updatedbySpecified As Boolean
            Get
                Return Me.updatedbyFieldSpecified
            End Get
            Set
                Me.updatedbyFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property updateddate As Date
            Get
                Return Me.updateddateField
            End Get
            Set
                Me.updateddateField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property updateddateSpecified As Boolean
            Get
                Return Me.updateddateFieldSpecified
            End Get
            Set
                Me.updateddateFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property workflowid As Integer
            Get
                ' workflowid defaults to 0, and without workflowidSpecified that 0 is never
                ' written.
                Return Me.workflowidField
            End Get
            Set
                Me.workflowidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property workflowidSpecified As Boolean
            Get
                ' As with every flag in both classes, this starts False on a new object and is set
                ' True by XmlSerializer only when the matching element is read.
                Return Me.workflowidFieldSpecified
            End Get
            Set
                ' Setting this without assigning workflowid sends the default 0 as an explicit
                ' value.
                Me.workflowidFieldSpecified = value
            End Set
        End Property
    End Class
    
End Namespace
