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
    Partial Public Class orderitems
        Inherits ewarebase

        ''' <summary>
        ''' Order line sent to and read from the CRM service. Each Integer, Double or Date member
        ''' pairs with a Boolean flag because a value type cannot be Nothing, so zero or
        ''' Date.MinValue could not otherwise be told apart from "not given". XmlSerializer writes
        ''' members in the order they are declared here, after those of ewarebase, so reordering
        ''' properties changes the element sequence on the wire.
        ''' </summary>
        Private createdbyField As Integer

        ''' <summary>
        ''' Every flag starts False, so a freshly built object sends none of its numeric or date
        ''' values until the matching flags are set.
        ''' </summary>
        Private createdbyFieldSpecified As Boolean

        ''' <summary>
        ''' Starts at Date.MinValue. It is written only while createddateFieldSpecified is True, so
        ''' an unset date flagged True goes out as midnight on 1 January of year 1.
        ''' </summary>
        Private createddateField As Date

        ''' <summary>
        ''' Read and written only through createddateSpecified. The serializer never touches this
        ''' field directly, only through that property.
        ''' </summary>
        Private createddateFieldSpecified As Boolean

        ''' <summary>
        ''' Nothing until assigned, so a new line sends no description element. Once assigned, any
        ''' text, however long, is written without change.
        ''' </summary>
        Private descriptionField As String

        ''' <summary>
        ''' A Double defaulting to 0.0 and stored as given. Negative, NaN or infinite values pass
        ''' through with no check.
        ''' </summary>
        Private discountField As Double

        Private discountFieldSpecified As Boolean

        ''' <summary>
        ''' Kept apart from discountField. Setting a rate here leaves discount and discountsum
        ''' untouched, and each has its own flag.
        ''' </summary>
        Private discountrateField As Double

        Private discountrateFieldSpecified As Boolean

        ''' <summary>
        ''' A third independent discount figure. With discount 5.0 and discountrate 10.0 set, this
        ''' stays 0.0 and unsent until assigned and flagged.
        ''' </summary>
        Private discountsumField As Double

        Private discountsumFieldSpecified As Boolean

        ''' <summary>
        ''' Holds text even though its name reads like a yes or no setting. Only Nothing omits it,
        ''' and any other text is sent as it stands.
        ''' </summary>
        Private donotrepriceField As String

        ''' <summary>
        ''' A plain String with no flag. Its only state besides its text is Nothing, which omits the
        ''' element.
        ''' </summary>
        Private erplocationField As String

        ''' <summary>
        ''' The text identifier that sits beside the Integer intidField. The two are stored and
        ''' written separately.
        ''' </summary>
        Private intforeignidField As String

        ''' <summary>
        ''' Defaults to 0. Without intidFieldSpecified a caller cannot tell an unset id from an id
        ''' of 0.
        ''' </summary>
        Private intidField As Integer

        Private intidFieldSpecified As Boolean

        ''' <summary>
        ''' Same flag-and-Date pattern as createddateField. Only the flag shows whether a sync date
        ''' was supplied or returned.
        ''' </summary>
        Private intlastsyncdateField As Date

        Private intlastsyncdateFieldSpecified As Boolean

        ''' <summary>
        ''' An Integer id with its own flag. A new object holds 0 here and sends nothing for it.
        ''' </summary>
        Private lineitemidField As Integer

        Private lineitemidFieldSpecified As Boolean

        ''' <summary>
        ''' Defaults to 0. If a caller sets 3 but leaves the flag False, the element is absent and
        ''' the 3 never leaves the object.
        ''' </summary>
        Private linenumberField As Integer

        Private linenumberFieldSpecified As Boolean

        ''' <summary>
        ''' A String, so the line type travels as free text and is omitted only when Nothing.
        ''' </summary>
        Private linetypeField As String

        ''' <summary>
        ''' A Double that sits beside quotedpriceField. Nothing here derives either one from the
        ''' other.
        ''' </summary>
        Private listpriceField As Double

        Private listpriceFieldSpecified As Boolean

        ''' <summary>
        ''' The parent link for the line, held as an Integer with a flag.
        ''' </summary>
        Private orderquoteidField As Integer

        Private orderquoteidFieldSpecified As Boolean

        ''' <summary>
        ''' Stored separately from productidField. Setting one does not set or flag the other.
        ''' </summary>
        Private productfamilyidField As Integer

        Private productfamilyidFieldSpecified As Boolean

        ''' <summary>
        ''' An Integer product reference with its own flag. Nothing here checks it against
        ''' productfamilyidField.
        ''' </summary>
        Private productidField As Integer

        Private productidFieldSpecified As Boolean

        ''' <summary>
        ''' A String, omitted only when Nothing.
        ''' </summary>
        Private promoteField As String

        ''' <summary>
        ''' Declared Double, so a fractional quantity is stored exactly as assigned.
        ''' </summary>
        Private quantityField As Double

        Private quantityFieldSpecified As Boolean

        ''' <summary>
        ''' The per-unit figure. quotedpricetotalField is not recomputed when this changes.
        ''' </summary>
        Private quotedpriceField As Double

        Private quotedpriceFieldSpecified As Boolean

        ''' <summary>
        ''' Holds whatever total was assigned. It can disagree with quantityField times
        ''' quotedpriceField, and nothing here detects that.
        ''' </summary>
        Private quotedpricetotalField As Double

        Private quotedpricetotalFieldSpecified As Boolean

        ''' <summary>
        ''' Free text with no flag. Nothing ties it to donotrepriceField.
        ''' </summary>
        Private repricingstatusField As String

        ''' <summary>
        ''' An Integer with a flag, while uomidField is a String. The two unit-related members are
        ''' therefore sent under different rules.
        ''' </summary>
        Private sellingpriceunitidField As Integer

        Private sellingpriceunitidFieldSpecified As Boolean

        ''' <summary>
        ''' Text with no flag. Only Nothing omits it.
        ''' </summary>
        Private synchmessageField As String

        ''' <summary>
        ''' A tax amount as a Double. It is not derived from taxrateField, taxcodeField or any
        ''' price.
        ''' </summary>
        Private taxField As Double

        Private taxFieldSpecified As Boolean

        ''' <summary>
        ''' A separate Integer beside taxField with its own flag. Flagging tax does not flag this.
        ''' </summary>
        Private tax_cidField As Integer

        Private tax_cidFieldSpecified As Boolean

        ''' <summary>
        ''' Typed Double despite its name. Under Option Strict Off, assigning a String converts it
        ''' using the current culture, and text that is not numeric throws InvalidCastException at
        ''' the assignment.
        ''' </summary>
        Private taxcodeField As Double

        Private taxcodeFieldSpecified As Boolean

        ''' <summary>
        ''' Not applied to anything here. With taxrate 20.0 and quotedpricetotal 100.0, taxField
        ''' stays at whatever the caller assigned, 0.0 if untouched.
        ''' </summary>
        Private taxrateField As Double

        Private taxrateFieldSpecified As Boolean

        ''' <summary>
        ''' Integer id with a flag, independent of taxrateField and taxcodeField.
        ''' </summary>
        Private taxrateidField As Integer

        Private taxrateidFieldSpecified As Boolean

        ''' <summary>
        ''' Defaults to Date.MinValue and is sent only when flagged.
        ''' </summary>
        Private timestampField As Date

        Private timestampFieldSpecified As Boolean

        ''' <summary>
        ''' A String, so unlike sellingpriceunitidField it needs no flag and is omitted only when
        ''' Nothing.
        ''' </summary>
        Private uomidField As String

        ''' <summary>
        ''' Integer with a flag. It defaults to 0 and is unsent on a new object.
        ''' </summary>
        Private updatedbyField As Integer

        Private updatedbyFieldSpecified As Boolean

        ''' <summary>
        ''' Date with a flag. Like timestampField, no setter in this class refreshes it.
        ''' </summary>
        Private updateddateField As Date

        Private updateddateFieldSpecified As Boolean

        ''' <summary>
        ''' createdby and the other value-type properties are sent only while their Specified flag
        ''' is True.
        ''' </summary>
        Public Property createdby() As Integer
            Get
                ' Returns the stored value whether or not it was flagged. After reading a
                ' response, a 0 here means nothing until createdbySpecified is checked.
                Return Me.createdbyField
            End Get
            Set
                ' Setting the value does not touch createdbySpecified. A caller must set both, or
                ' the value stays local and is silently left out of the request.
                Me.createdbyField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore stops the flag from being written as an element of its own. The serializer
        ''' links it to createdby only through the "Specified" suffix, so renaming either property
        ''' breaks the link, and the value is then always written, zero included.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property createdbySpecified() As Boolean
            Get
                ' On a response, the serializer sets this flag to True when the element was
                ' present. When the element was absent, the flag stays False and createdby keeps
                ' its default of 0.
                Return Me.createdbyFieldSpecified
            End Get
            Set
                ' Setting True while createdby is still 0 sends an explicit 0 element. Setting
                ' False leaves the value in place but stops sending it.
                Me.createdbyFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' An absent element leaves this at Date.MinValue. Test createddateSpecified rather than
        ''' comparing dates to find out whether the service returned one.
        ''' </summary>
        Public Property createddate() As Date
            Get
                ' The Kind of the Date decides whether an offset is written: Utc gives a trailing
                ' Z, Local gives the machine's offset, and Unspecified gives no zone at all.
                Return Me.createddateField
            End Get
            Set
                ' Stores the Date as given, Kind included. Nothing here converts it to UTC or
                ' strips the time.
                Me.createddateField = value
            End Set
        End Property

        ''' <summary>
        ''' Must be True for createddate to be written. Reading a response that carries the element
        ''' sets it True.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property createddateSpecified() As Boolean
            Get
                ' False on a new object and after reading a response that lacked createddate.
                Return Me.createddateFieldSpecified
            End Get
            Set
                ' Setting False after a value was read back keeps the date locally but drops it
                ' from the next request.
                Me.createddateFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Strings carry no flag. Nothing omits the element, and any other value is written as it
        ''' stands.
        ''' </summary>
        Public Property description() As String
            Get
                ' Returns Nothing when unset or when the response had no description element.
                Return Me.descriptionField
            End Get
            Set
                ' No trimming or length check. The text is written as assigned.
                Me.descriptionField = value
            End Set
        End Property

        ''' <summary>
        ''' discount, discountrate and discountsum are independent. Nothing here computes one from
        ''' the others, so each one that matters must be set together with its own flag.
        ''' </summary>
        Public Property discount() As Double
            Get
                ' Returns 0.0 when unset. discountSpecified tells whether that 0.0 was sent or
                ' received.
                Return Me.discountField
            End Get
            Set
                ' Does not touch discountrate or discountsum, so related figures must be kept
                ' consistent by the caller.
                Me.discountField = value
            End Set
        End Property

        ''' <summary>
        ''' Controls only discount. discountrate and discountsum have their own flags below.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property discountSpecified() As Boolean
            Get
                Return Me.discountFieldSpecified
            End Get
            Set
                ' Setting True with discount at 0.0 sends an explicit zero discount rather than
                ' omitting it.
                Me.discountFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Stored as given. A rate of 10.0 and one of 0.1 are both accepted, and nothing here
        ''' scales or checks the value.
        ''' </summary>
        Public Property discountrate() As Double
            Get
                Return Me.discountrateField
            End Get
            Set
                ' Leaves discountrateSpecified unchanged, so the new rate is not sent until that
                ' flag is True.
                Me.discountrateField = value
            End Set
        End Property

        ''' <summary>
        ''' Independent of discountSpecified. Either can be True while the other is False.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property discountrateSpecified() As Boolean
            Get
                Return Me.discountrateFieldSpecified
            End Get
            Set
                Me.discountrateFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Not computed from discount or discountrate. It holds only what was assigned or read.
        ''' </summary>
        Public Property discountsum() As Double
            Get
                Return Me.discountsumField
            End Get
            Set
                Me.discountsumField = value
            End Set
        End Property

        ''' <summary>
        ''' The only thing deciding whether discountsum goes out.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property discountsumSpecified() As Boolean
            Get
                Return Me.discountsumFieldSpecified
            End Get
            Set
                Me.discountsumFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Passed through as text. Nothing here checks its content.
        ''' </summary>
        Public Property donotreprice() As String
            Get
                ' Returns the raw text. Nothing here interprets it as a Boolean.
                Return Me.donotrepriceField
            End Get
            Set
                Me.donotrepriceField = value
            End Set
        End Property

        Public Property erplocation() As String
            Get
                ' Returns Nothing when unset or absent from a response.
                Return Me.erplocationField
            End Get
            Set
                Me.erplocationField = value
            End Set
        End Property

        ''' <summary>
        ''' intforeignid is a String and is omitted only when Nothing, while intid below needs
        ''' intidSpecified. The two are sent independently of each other.
        ''' </summary>
        Public Property intforeignid() As String
            Get
                ' Returns Nothing when unset. Reading it says nothing about intid.
                Return Me.intforeignidField
            End Get
            Set
                ' Changing this does not clear or flag intid.
                Me.intforeignidField = value
            End Set
        End Property

        Public Property intid() As Integer
            Get
                ' Returns 0 when unset. Check intidSpecified before relying on it.
                Return Me.intidField
            End Get
            Set
                ' Leaves intidSpecified as it was, so assigning an id alone does not send it.
                Me.intidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property intidSpecified() As Boolean
            Get
                ' True after reading a response that included intid.
                Return Me.intidFieldSpecified
            End Get
            Set
                Me.intidFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' The same Date Kind and Date.MinValue rules as createddate apply here.
        ''' </summary>
        Public Property intlastsyncdate() As Date
            Get
                ' Returns Date.MinValue when no sync date was set or returned.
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
                ' Set True only once a real sync date is in place. Otherwise the minimum date is
                ' sent.
                Me.intlastsyncdateFieldSpecified = value
            End Set
        End Property

        Public Property lineitemid() As Integer
            Get
                ' Returns 0 until assigned or read back with its flag.
                Return Me.lineitemidField
            End Get
            Set
                Me.lineitemidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property lineitemidSpecified() As Boolean
            Get
                ' Tells a received id of 0 apart from an absent one.
                Return Me.lineitemidFieldSpecified
            End Get
            Set
                Me.lineitemidFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Neither range nor uniqueness is checked. Zero, negative or duplicate line numbers across
        ''' lines are sent as given.
        ''' </summary>
        Public Property linenumber() As Integer
            Get
                ' Returns the stored number. On a response without linenumber this is 0 and
                ' linenumberSpecified is False.
                Return Me.linenumberField
            End Get
            Set
                Me.linenumberField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property linenumberSpecified() As Boolean
            Get
                ' Must be True for linenumber to reach the service.
                Return Me.linenumberFieldSpecified
            End Get
            Set
                Me.linenumberFieldSpecified = value
            End Set
        End Property

        Public Property linetype() As String
            Get
                ' Returns Nothing when unset. Nothing here checks the text.
                Return Me.linetypeField
            End Get
            Set
                Me.linetypeField = value
            End Set
        End Property

        Public Property listprice() As Double
            Get
                ' Returns 0.0 when unset. The flag distinguishes a real zero price.
                Return Me.listpriceField
            End Get
            Set
                ' Stores any Double, negative included, without rounding to currency precision.
                Me.listpriceField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property listpriceSpecified() As Boolean
            Get
                ' False until set, so listprice stays out of requests by default.
                Return Me.listpriceFieldSpecified
            End Get
            Set
                Me.listpriceFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' The only link shown to the parent order or quote. Without orderquoteidSpecified it is
        ''' not sent at all.
        ''' </summary>
        Public Property orderquoteid() As Integer
            Get
                ' Returns 0 until assigned or read. A 0 with orderquoteidSpecified False means no
                ' parent was given.
                Return Me.orderquoteidField
            End Get
            Set
                ' Assigning the parent id does not flag it. orderquoteidSpecified must also be
                ' set.
                Me.orderquoteidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property orderquoteidSpecified() As Boolean
            Get
                Return Me.orderquoteidFieldSpecified
            End Get
            Set
                ' Setting False detaches the line from any parent in the next request without
                ' clearing the stored id.
                Me.orderquoteidFieldSpecified = value
            End Set
        End Property

        Public Property productfamilyid() As Integer
            Get
                ' Returns 0 when unset. It is not inferred from productid.
                Return Me.productfamilyidField
            End Get
            Set
                Me.productfamilyidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property productfamilyidSpecified() As Boolean
            Get
                Return Me.productfamilyidFieldSpecified
            End Get
            Set
                Me.productfamilyidFieldSpecified = value
            End Set
        End Property

        Public Property productid() As Integer
            Get
                ' Returns 0 until assigned or read back.
                Return Me.productidField
            End Get
            Set
                Me.productidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property productidSpecified() As Boolean
            Get
                ' Independent of productfamilyidSpecified. Flag each id that should be sent.
                Return Me.productidFieldSpecified
            End Get
            Set
                Me.productidFieldSpecified = value
            End Set
        End Property

        Public Property promote() As String
            Get
                ' Returns the raw text or Nothing.
                Return Me.promoteField
            End Get
            Set
                Me.promoteField = value
            End Set
        End Property

        ''' <summary>
        ''' A Double on this type, so fractional quantities such as 2.5 survive. On opportunityitem
        ''' the same name is an Integer.
        ''' </summary>
        Public Property quantity() As Double
            Get
                ' Returns the stored Double unchanged, so 2.5 read back is 2.5, not rounded.
                Return Me.quantityField
            End Get
            Set
                Me.quantityField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property quantitySpecified() As Boolean
            Get
                ' Without this set True, even a non-zero quantity is left out.
                Return Me.quantityFieldSpecified
            End Get
            Set
                Me.quantityFieldSpecified = value
            End Set
        End Property

        Public Property quotedprice() As Double
            Get
                ' Returns 0.0 when unset. quotedpricetotal does not follow changes made here.
                Return Me.quotedpriceField
            End Get
            Set
                Me.quotedpriceField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property quotedpriceSpecified() As Boolean
            Get
                ' Flag only quotedprice. quotedpricetotal needs its own flag.
                Return Me.quotedpriceFieldSpecified
            End Get
            Set
                Me.quotedpriceFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Not derived here. For a quantity of 3 at a quotedprice of 10.0, the caller must set 30.0
        ''' itself and also set quotedpricetotalSpecified.
        ''' </summary>
        Public Property quotedpricetotal() As Double
            Get
                ' Returns only what was set or read. It is not recalculated from quantity or
                ' quotedprice.
                Return Me.quotedpricetotalField
            End Get
            Set
                Me.quotedpricetotalField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property quotedpricetotalSpecified() As Boolean
            Get
                ' True after reading a response carrying the element. False otherwise.
                Return Me.quotedpricetotalFieldSpecified
            End Get
            Set
                Me.quotedpricetotalFieldSpecified = value
            End Set
        End Property

        Public Property repricingstatus() As String
            Get
                ' Returns Nothing when unset.
                Return Me.repricingstatusField
            End Get
            Set
                Me.repricingstatusField = value
            End Set
        End Property

        Public Property sellingpriceunitid() As Integer
            Get
                ' Returns 0 when unset. Unlike uomid, a 0 here is not enough to tell absence from
                ' a real value.
                Return Me.sellingpriceunitidField
            End Get
            Set
                Me.sellingpriceunitidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property sellingpriceunitidSpecified() As Boolean
            Get
                Return Me.sellingpriceunitidFieldSpecified
            End Get
            Set
                Me.sellingpriceunitidFieldSpecified = value
            End Set
        End Property

        Public Property synchmessage() As String
            Get
                ' Returns whatever text was read or set, Nothing if none.
                Return Me.synchmessageField
            End Get
            Set
                Me.synchmessageField = value
            End Set
        End Property

        Public Property tax() As Double
            Get
                ' Returns 0.0 when unset. It is not recomputed from taxrate.
                Return Me.taxField
            End Get
            Set
                Me.taxField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property taxSpecified() As Boolean
            Get
                ' Must be True for tax to be sent, including an explicit tax of 0.0.
                Return Me.taxFieldSpecified
            End Get
            Set
                Me.taxFieldSpecified = value
            End Set
        End Property

        Public Property tax_cid() As Integer
            Get
                ' Returns 0 until set or read. It does not follow changes to tax.
                Return Me.tax_cidField
            End Get
            Set
                Me.tax_cidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property tax_cidSpecified() As Boolean
            Get
                Return Me.tax_cidFieldSpecified
            End Get
            Set
                Me.tax_cidFieldSpecified = value
            End Set
        End Property

        Public Property taxcode() As Double
            Get
                ' Returns a Double, so a code read back as 7 comes out as 7.0.
                Return Me.taxcodeField
            End Get
            Set
                Me.taxcodeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property taxcodeSpecified() As Boolean
            Get
                Return Me.taxcodeFieldSpecified
            End Get
            Set
                Me.taxcodeFieldSpecified = value
            End Set
        End Property

        Public Property taxrate() As Double
            Get
                ' Returns the stored rate, unscaled and unchecked.
                Return Me.taxrateField
            End Get
            Set
                Me.taxrateField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property taxrateSpecified() As Boolean
            Get
                Return Me.taxrateFieldSpecified
            End Get
            Set
                Me.taxrateFieldSpecified = value
            End Set
        End Property

        Public Property taxrateid() As Integer
            Get
                ' Returns 0 when unset. taxrateidSpecified shows whether it was sent or received.
                Return Me.taxrateidField
            End Get
            Set
                Me.taxrateidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property taxrateidSpecified() As Boolean
            Get
                Return Me.taxrateidFieldSpecified
            End Get
            Set
                Me.taxrateidFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Never refreshed by the setters of this class. It changes only when assigned directly or
        ''' when read back from a response.
        ''' </summary>
        Public Property timestamp() As Date
            Get
                ' Returns Date.MinValue when no timestamp was assigned or read.
                Return Me.timestampField
            End Get
            Set
                Me.timestampField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property timestampSpecified() As Boolean
            Get
                ' False on a new object, so the timestamp is not sent unless flagged.
                Return Me.timestampFieldSpecified
            End Get
            Set
                Me.timestampFieldSpecified = value
            End Set
        End Property

        Public Property uomid() As String
            Get
                ' Returns Nothing when unset. It is independent of sellingpriceunitid.
                Return Me.uomidField
            End Get
            Set
                Me.uomidField = value
            End Set
        End Property

        Public Property updatedby() As Integer
            Get
                ' Returns 0 when unset. Only the flag distinguishes that from an explicit 0.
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

        Public Property updateddate() As Date
            Get
                ' Returns Date.MinValue when unset. Setters here never fill it in.
                Return Me.updateddateField
            End Get
            Set
                Me.updateddateField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property updateddateSpecified() As Boolean
            Get
                ' Must be True for updateddate to be sent.
                Return Me.updateddateFieldSpecified
            End Get
            Set
                Me.updateddateFieldSpecified = value
            End Set
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Partial Public Class opportunityitem
        Inherits ewarebase

        ''' <summary>
        ''' Opportunity line with the same flag pattern as orderitems. Declaration order again fixes
        ''' the element order.
        ''' </summary>
        Private channelidField As Integer

        ''' <summary>
        ''' Starts False, so channelid is not sent on a new opportunity line.
        ''' </summary>
        Private channelidFieldSpecified As Boolean

        ''' <summary>
        ''' Integer with a flag, following the same pattern as in orderitems.
        ''' </summary>
        Private createdbyField As Integer

        Private createdbyFieldSpecified As Boolean

        ''' <summary>
        ''' Defaults to Date.MinValue and is written only with its flag.
        ''' </summary>
        Private createddateField As Date

        Private createddateFieldSpecified As Boolean

        Private discountField As Double

        Private discountFieldSpecified As Boolean

        ''' <summary>
        ''' Each _cid member is a separate Integer with its own flag. Setting discount,
        ''' originallistprice, quotedprice or quotedpricetotal leaves the matching _cid unsent
        ''' unless its Specified flag is also set.
        ''' </summary>
        Private discount_cidField As Integer

        ''' <summary>
        ''' Starts False. The cid for discount stays unsent even when discount itself is flagged.
        ''' </summary>
        Private discount_cidFieldSpecified As Boolean

        ''' <summary>
        ''' Parent link for the opportunity line, held as an Integer with a flag.
        ''' </summary>
        Private opportunityidField As Integer

        Private opportunityidFieldSpecified As Boolean

        ''' <summary>
        ''' The line's own id. It is separate from opportunityidField, and each carries its own
        ''' flag.
        ''' </summary>
        Private opportunityitemidField As Integer

        Private opportunityitemidFieldSpecified As Boolean

        ''' <summary>
        ''' A Double stored as given, with its own _cid companion below.
        ''' </summary>
        Private originallistpriceField As Double

        Private originallistpriceFieldSpecified As Boolean

        Private originallistprice_cidField As Integer

        Private originallistprice_cidFieldSpecified As Boolean

        Private productidField As Integer

        Private productidFieldSpecified As Boolean

        ''' <summary>
        ''' Integer storage, so any fractional part is lost when the value is assigned, before
        ''' serialization.
        ''' </summary>
        Private quantityField As Integer

        Private quantityFieldSpecified As Boolean

        Private quotedpriceField As Double

        Private quotedpriceFieldSpecified As Boolean

        Private quotedprice_cidField As Integer

        Private quotedprice_cidFieldSpecified As Boolean

        Private quotedpricetotalField As Double

        Private quotedpricetotalFieldSpecified As Boolean

        Private quotedpricetotal_cidField As Integer

        Private quotedpricetotal_cidFieldSpecified As Boolean

        ''' <summary>
        ''' Date with a flag. Nothing in this class updates it.
        ''' </summary>
        Private timestampField As Date

        Private timestampFieldSpecified As Boolean

        Private updatedbyField As Integer

        Private updatedbyFieldSpecified As Boolean

        Private updateddateField As Date

        Private updateddateFieldSpecified As Boolean

        ''' <summary>
        ''' Returns 0 until set or read.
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
                ' True after reading a response that included channelid.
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

        Public Property discount() As Double
            Get
                Return Me.discountField
            End Get
            Set
                Me.discountField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property discountSpecified() As Boolean
            Get
                Return Me.discountFieldSpecified
            End Get
            Set
                Me.discountFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Sent only while discount_cidSpecified is True, regardless of whether discount itself is
        ''' sent.
        ''' </summary>
        Public Property discount_cid() As Integer
            Get
                ' Returns 0 when unset. It is unaffected by the value of discount.
                Return Me.discount_cidField
            End Get
            Set
                Me.discount_cidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property discount_cidSpecified() As Boolean
            Get
                Return Me.discount_cidFieldSpecified
            End Get
            Set
                Me.discount_cidFieldSpecified = value
            End Set
        End Property

        Public Property opportunityid() As Integer
            Get
                ' Returns 0 until set or read. Check opportunityidSpecified before trusting a 0.
                Return Me.opportunityidField
            End Get
            Set
                Me.opportunityidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property opportunityidSpecified() As Boolean
            Get
                Return Me.opportunityidFieldSpecified
            End Get
            Set
                Me.opportunityidFieldSpecified = value
            End Set
        End Property

        Public Property opportunityitemid() As Integer
            Get
                ' Returns 0 when unset, independent of opportunityid.
                Return Me.opportunityitemidField
            End Get
            Set
                Me.opportunityitemidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property opportunityitemidSpecified() As Boolean
            Get
                Return Me.opportunityitemidFieldSpecified
            End Get
            Set
                Me.opportunityitemidFieldSpecified = value
            End Set
        End Property

        Public Property originallistprice() As Double
            Get
                ' Returns 0.0 when unset. It is not derived from quotedprice.
                Return Me.originallistpriceField
            End Get
            Set
                Me.originallistpriceField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property originallistpriceSpecified() As Boolean
            Get
                Return Me.originallistpriceFieldSpecified
            End Get
            Set
                Me.originallistpriceFieldSpecified = value
            End Set
        End Property

        Public Property originallistprice_cid() As Integer
            Get
                ' Sent only under originallistprice_cidSpecified, whatever
                ' originallistpriceSpecified says.
                Return Me.originallistprice_cidField
            End Get
            Set
                Me.originallistprice_cidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property originallistprice_cidSpecified() As Boolean
            Get
                Return Me.originallistprice_cidFieldSpecified
            End Get
            Set
                Me.originallistprice_cidFieldSpecified = value
            End Set
        End Property

        Public Property productid() As Integer
            Get
                Return Me.productidField
            End Get
            Set
                Me.productidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property productidSpecified() As Boolean
            Get
                Return Me.productidFieldSpecified
            End Get
            Set
                Me.productidFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' An Integer here. Under Option Strict Off a Double assignment still compiles and rounds
        ''' to even: 2.5 becomes 2 and 3.5 becomes 4, while values outside the Integer range throw
        ''' OverflowException.
        ''' </summary>
        Public Property quantity() As Integer
            Get
                ' Returns the already-rounded Integer. A quantity assigned as 2.5 reads back as 2.
                Return Me.quantityField
            End Get
            Set
                ' Like the other setters, this leaves quantitySpecified unchanged.
                Me.quantityField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property quantitySpecified() As Boolean
            Get
                Return Me.quantityFieldSpecified
            End Get
            Set
                ' Setting True with quantity at 0 sends an explicit zero quantity.
                Me.quantityFieldSpecified = value
            End Set
        End Property

        Public Property quotedprice() As Double
            Get
                ' Returns 0.0 when unset. quotedpricetotal is not updated from it.
                Return Me.quotedpriceField
            End Get
            Set
                Me.quotedpriceField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property quotedpriceSpecified() As Boolean
            Get
                Return Me.quotedpriceFieldSpecified
            End Get
            Set
                Me.quotedpriceFieldSpecified = value
            End Set
        End Property

        Public Property quotedprice_cid() As Integer
            Get
                Return Me.quotedprice_cidField
            End Get
            Set
                ' Changing this does not flag it. quotedprice_cidSpecified must also be set.
                Me.quotedprice_cidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property quotedprice_cidSpecified() As Boolean
            Get
                Return Me.quotedprice_cidFieldSpecified
            End Get
            Set
                Me.quotedprice_cidFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Not computed from quantity and quotedprice. It is sent only as set and only with
        ''' quotedpricetotalSpecified.
        ''' </summary>
        Public Property quotedpricetotal() As Double
            Get
                ' Returns only the assigned or received total. For quantity 4 at quotedprice 12.5,
                ' it stays 0.0 until the caller sets 50.0.
                Return Me.quotedpricetotalField
            End Get
            Set
                Me.quotedpricetotalField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property quotedpricetotalSpecified() As Boolean
            Get
                Return Me.quotedpricetotalFieldSpecified
            End Get
            Set
                Me.quotedpricetotalFieldSpecified = value
            End Set
        End Property

        Public Property quotedpricetotal_cid() As Integer
            Get
                ' Independent of quotedpricetotalSpecified. Either can be sent without the other.
                Return Me.quotedpricetotal_cidField
            End Get
            Set
                Me.quotedpricetotal_cidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property quotedpricetotal_cidSpecified() As Boolean
            Get
                Return Me.quotedpricetotal_cidFieldSpecified
            End Get
            Set
                Me.quotedpricetotal_cidFieldSpecified = value
            End Set
        End Property

        Public Property timestamp() As Date
            Get
                ' Returns Date.MinValue when unset. No setter here refreshes it.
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
                ' Returns 0 when unset.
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

        Public Property updateddate() As Date
            Get
                ' Returns Date.MinValue when unset.
                Return Me.updateddateField
            End Get
            Set
                Me.updateddateField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property updateddateSpecified() As Boolean
            Get
                ' Must be True for updateddate to go out.
                Return Me.updateddateFieldSpecified
            End Get
            Set
                Me.updateddateFieldSpecified = value
            End Set
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Partial Public Class notes
        Inherits ewarebase

        ''' <summary>
        ''' Note record. Value-type members follow the same flag rule: a False flag omits the
        ''' element and leaves the default on read.
        ''' </summary>
        Private channelidField As Integer

        ''' <summary>
        ''' Starts False, so a new note sends no channelid.
        ''' </summary>
        Private channelidFieldSpecified As Boolean

        Private createdbyField As Integer

        Private createdbyFieldSpecified As Boolean

        ''' <summary>
        ''' Date with a flag. Date.MinValue until set or read.
        ''' </summary>
        Private createddateField As Date

        Private createddateFieldSpecified As Boolean

        ''' <summary>
        ''' foreignid and foreigntableid each have their own flag. Nothing here requires them to be
        ''' sent together, so one can go out without the other.
        ''' </summary>
        Private foreignidField As Integer

        ''' <summary>
        ''' Guards foreignid only. foreigntableidFieldSpecified must be set separately.
        ''' </summary>
        Private foreignidFieldSpecified As Boolean

        Private foreigntableidField As Integer

        Private foreigntableidFieldSpecified As Boolean

        ''' <summary>
        ''' String with no flag. Its Nothing state is what omits it.
        ''' </summary>
        Private noteField As String

        ''' <summary>
        ''' Note id with a flag. It defaults to 0 and is unsent on a new note.
        ''' </summary>
        Private noteidField As Integer

        Private noteidFieldSpecified As Boolean

        Private timestampField As Date

        Private timestampFieldSpecified As Boolean

        Private updatedbyField As Integer

        Private updatedbyFieldSpecified As Boolean

        Private updateddateField As Date

        Private updateddateFieldSpecified As Boolean

        ''' <summary>
        ''' Returns 0 until set or read.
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

        ''' <summary>
        ''' Returns 0 when unset. Nothing here checks it against foreigntableid.
        ''' </summary>
        Public Property foreignid() As Integer
            Get
                Return Me.foreignidField
            End Get
            Set
                Me.foreignidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property foreignidSpecified() As Boolean
            Get
                Return Me.foreignidFieldSpecified
            End Get
            Set
                Me.foreignidFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Returns 0 when unset. Flagging foreignid does not flag this.
        ''' </summary>
        Public Property foreigntableid() As Integer
            Get
                Return Me.foreigntableidField
            End Get
            Set
                Me.foreigntableidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property foreigntableidSpecified() As Boolean
            Get
                Return Me.foreigntableidFieldSpecified
            End Get
            Set
                Me.foreigntableidFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' No flag. A note that is Nothing is omitted entirely rather than sent as an element with
        ''' no text.
        ''' </summary>
        Public Property note() As String
            Get
                Return Me.noteField
            End Get
            Set
                Me.noteField = value
            End Set
        End Property

        ''' <summary>
        ''' On a response, noteidSpecified tells a returned id of 0 apart from no id at all.
        ''' </summary>
        Public Property noteid() As Integer
            Get
                ' Returns 0 until assigned or read back.
                Return Me.noteidField
            End Get
            Set
                Me.noteidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property noteidSpecified() As Boolean
            Get
                Return Me.noteidFieldSpecified
            End Get
            Set
                ' Setting False keeps the id locally but leaves it out of the next request.
                Me.noteidFieldSpecified = value
            End Set
        End Property

        Public Property timestamp() As Date
            Get
                ' Returns Date.MinValue when unset.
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
                ' Returns 0 when unset.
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

        Public Property updateddate() As Date
            Get
                ' Returns Date.MinValue when unset. Only assignment or a response changes it.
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

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Partial Public Class newproduct
        Inherits ewarebase

        ''' <summary>
        ''' Product record. pricing, uomcategorycollection and productfamilyname are declared ahead
        ''' of the other members, so they are written first. Moving them changes the element order.
        ''' </summary>
        Private pricingField As ewarebaselist

        ''' <summary>
        ''' Typed as ewarebase, so any object of that type or of a type derived from it can be
        ''' placed here.
        ''' </summary>
        Private uomcategorycollectionField As ewarebase

        ''' <summary>
        ''' A String beside the Integer productfamilyidField. Neither is derived from the other.
        ''' </summary>
        Private productfamilynameField As String

        ''' <summary>
        ''' Text with no flag. Only Nothing omits it.
        ''' </summary>
        Private activeField As String

        ''' <summary>
        ''' Text with no flag. Nothing here checks uniqueness or format.
        ''' </summary>
        Private codeField As String

        Private createdbyField As Integer

        Private createdbyFieldSpecified As Boolean

        Private createddateField As Date

        Private createddateFieldSpecified As Boolean

        ''' <summary>
        ''' Integer with a flag. It defaults to 0 and is unsent.
        ''' </summary>
        Private integrationidField As Integer

        Private integrationidFieldSpecified As Boolean

        Private intforeignidField As String

        Private intidField As Integer

        Private intidFieldSpecified As Boolean

        Private intlastsyncdateField As Date

        Private intlastsyncdateFieldSpecified As Boolean

        ''' <summary>
        ''' Held as text rather than Boolean, so any string is accepted.
        ''' </summary>
        Private isserialnumberedField As String

        ''' <summary>
        ''' String with no flag. A product with no name assigned sends no name element.
        ''' </summary>
        Private nameField As String

        Private productfamilyidField As Integer

        Private productfamilyidFieldSpecified As Boolean

        Private productidField As Integer

        Private productidFieldSpecified As Boolean

        Private promoteField As String

        ''' <summary>
        ''' Text with no flag. It is independent of the two multi-unit settings that follow.
        ''' </summary>
        Private sellfromsinglebatchField As String

        ''' <summary>
        ''' Text with no flag. Nothing links it to sellqtyusemultiunitsField.
        ''' </summary>
        Private sellpriceusemultiunitsField As String

        ''' <summary>
        ''' Text with no flag, separate from sellpriceusemultiunitsField.
        ''' </summary>
        Private sellqtyusemultiunitsField As String

        Private timestampField As Date

        Private timestampFieldSpecified As Boolean

        ''' <summary>
        ''' A String distinct from uomcategorycollectionField. Setting one leaves the other as it
        ''' was.
        ''' </summary>
        Private uomcategoryField As String

        Private updatedbyField As Integer

        Private updatedbyFieldSpecified As Boolean

        Private updateddateField As Date

        Private updateddateFieldSpecified As Boolean

        ''' <summary>
        ''' With IsNullable true, Nothing is written as an element marked xsi:nil="true" instead of
        ''' being left out. The same holds for the next two properties.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property pricing() As ewarebaselist
            Get
                ' Returns Nothing until assigned or read, in which case the element is written as
                ' nil.
                Return Me.pricingField
            End Get
            Set
                Me.pricingField = value
            End Set
        End Property

        ''' <summary>
        ''' A nil element read back leaves this property as Nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property uomcategorycollection() As ewarebase
            Get
                ' An object whose runtime type derives from ewarebase is written with an xsi:type
                ' attribute. The serializer must know that derived type, or serialization fails
                ' with InvalidOperationException.
                Return Me.uomcategorycollectionField
            End Get
            Set
                Me.uomcategorycollectionField = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike the other strings in this class, Nothing here still produces an element, marked
        ''' nil.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property productfamilyname() As String
            Get
                ' Returns Nothing when unset or when the response carried a nil element.
                Return Me.productfamilynameField
            End Get
            Set
                Me.productfamilynameField = value
            End Set
        End Property

        ''' <summary>
        ''' active and the other plain String members are left out when Nothing. Nothing here checks
        ''' their text.
        ''' </summary>
        Public Property active() As String
            Get
                ' Returns the raw text. Nothing here converts it to a Boolean.
                Return Me.activeField
            End Get
            Set
                Me.activeField = value
            End Set
        End Property

        Public Property code() As String
            Get
                ' Returns Nothing when unset.
                Return Me.codeField
            End Get
            Set
                Me.codeField = value
            End Set
        End Property

        Public Property createdby() As Integer
            Get
                ' Returns 0 when unset. createdbySpecified distinguishes that from a real 0.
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
                ' Returns Date.MinValue when no date was set or returned.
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

        ''' <summary>
        ''' Sent only with integrationidSpecified. Nothing ties it to intid or intforeignid.
        ''' </summary>
        Public Property integrationid() As Integer
            Get
                ' Returns 0 until set or read.
                Return Me.integrationidField
            End Get
            Set
                Me.integrationidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property integrationidSpecified() As Boolean
            Get
                ' True after reading a response that carried integrationid.
                Return Me.integrationidFieldSpecified
            End Get
            Set
                Me.integrationidFieldSpecified = value
            End Set
        End Property

        Public Property intforeignid() As String
            Get
                ' Returns Nothing when unset. It is independent of intid and integrationid.
                Return Me.intforeignidField
            End Get
            Set
                Me.intforeignidField = value
            End Set
        End Property

        ''' <summary>
        ''' intid needs intidSpecified, while intforeignid above is sent whenever it is not Nothing.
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

        Public Property intlastsyncdate() As Date
            Get
                ' Returns Date.MinValue when unset.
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

        ''' <summary>
        ''' Sent as plain text with no flag. Nothing here checks that its value agrees with
        ''' sellfromsinglebatch or the multi-unit settings.
        ''' </summary>
        Public Property isserialnumbered() As String
            Get
                ' Returns the raw text or Nothing.
                Return Me.isserialnumberedField
            End Get
            Set
                Me.isserialnumberedField = value
            End Set
        End Property

        Public Property name() As String
            Get
                ' Returns Nothing when unset. No check here requires a name before sending.
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property

        Public Property productfamilyid() As Integer
            Get
                ' Returns 0 when unset. productfamilyname is not looked up from it.
                Return Me.productfamilyidField
            End Get
            Set
                Me.productfamilyidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property productfamilyidSpecified() As Boolean
            Get
                Return Me.productfamilyidFieldSpecified
            End Get
            Set
                Me.productfamilyidFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Without productidSpecified, no product id is sent, and a response lacking it leaves 0
        ''' here.
        ''' </summary>
        Public Property productid() As Integer
            Get
                ' Returns the stored id, 0 if unset.
                Return Me.productidField
            End Get
            Set
                Me.productidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property productidSpecified() As Boolean
            Get
                ' False on a new product, so productid stays out until flagged.
                Return Me.productidFieldSpecified
            End Get
            Set
                Me.productidFieldSpecified = value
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

        Public Property sellfromsinglebatch() As String
            Get
                ' Returns the raw text or Nothing.
                Return Me.sellfromsinglebatchField
            End Get
            Set
                Me.sellfromsinglebatchField = value
            End Set
        End Property

        Public Property sellpriceusemultiunits() As String
            Get
                ' Returns the raw text or Nothing.
                Return Me.sellpriceusemultiunitsField
            End Get
            Set
                Me.sellpriceusemultiunitsField = value
            End Set
        End Property

        Public Property sellqtyusemultiunits() As String
            Get
                ' Returns the raw text or Nothing.
                Return Me.sellqtyusemultiunitsField
            End Get
            Set
                Me.sellqtyusemultiunitsField = value
            End Set
        End Property

        ''' <summary>
        ''' Not updated by any setter. It holds only what was assigned or what was read back.
        ''' </summary>
        Public Property timestamp() As Date
            Get
                ' Returns Date.MinValue when unset.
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

        Public Property uomcategory() As String
            Get
                ' Returns Nothing when unset. It is unrelated to uomcategorycollection.
                Return Me.uomcategoryField
            End Get
            Set
                Me.uomcategoryField = value
            End Set
        End Property

        Public Property updatedby() As Integer
            Get
                ' Returns 0 when unset.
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

        Public Property updateddate() As Date
            Get
                ' Returns Date.MinValue when unset.
                Return Me.updateddateField
            End Get
            Set
                Me.updateddateField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property updateddateSpecified() As Boolean
            Get
                ' Must be True for updateddate to be written.
                Return Me.updateddateFieldSpecified
            End Get
            Set
                Me.updateddateFieldSpecified = value
            End Set
        End Property
    End Class

End Namespace
