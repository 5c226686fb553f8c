Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace CrmService

    ''' <summary>
    ''' This is the opportunity record as it travels to and from the CRM web service. Each public
    ''' property maps to an element of the same name, so renaming a property or this class changes
    ''' both what is sent and what can be read back. Changes made here are lost if the web reference
    ''' is updated, because the file is produced from the service description.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class opportunity
        Inherits ewarebase

        ''' <summary>
        ''' Each Integer, Double and Date member has its own Boolean flag because these types cannot
        ''' be Nothing. The flag is the only way to tell "not set" apart from 0, 0.0 or
        ''' Date.MinValue.
        ''' </summary>
        Private assigneduseridField As Integer

        ''' <summary>
        ''' No setter in this class touches the flags. Assigning assigneduserid leaves this False,
        ''' and the value is silently left out of the request until the flag is set as well.
        ''' </summary>
        Private assigneduseridFieldSpecified As Boolean

        ''' <summary>
        ''' certainty accepts any Int32 from -2147483648 to 2147483647. Neither the field nor its
        ''' setter narrows that range, so a negative or very large certainty is stored as it is and
        ''' sent as it is once certaintySpecified is True.
        ''' </summary>
        Private certaintyField As Integer

        ''' <summary>
        ''' This flag starts False on a new opportunity. certainty therefore stays out of every
        ''' request built from that object until some code sets the flag to True, even if a number
        ''' was assigned earlier.
        ''' </summary>
        Private certaintyFieldSpecified As Boolean

        ''' <summary>
        ''' This class does not look channelid up anywhere. Any Integer, including 0 or a negative
        ''' number, is kept as assigned and written as it is when channelidSpecified is True.
        ''' </summary>
        Private channelidField As Integer

        Private channelidFieldSpecified As Boolean

        ''' <summary>
        ''' closed keeps the Date exactly as assigned, Kind included. Neither the field nor its
        ''' property converts between local time and UTC, so any conversion has to happen before the
        ''' value is assigned here.
        ''' </summary>
        Private closedField As Date

        Private closedFieldSpecified As Boolean

        ''' <summary>
        ''' createdby and updatedby are separate Integer pairs. Setting one flag leaves the other
        ''' False, so each must be switched on by itself before its value is written.
        ''' </summary>
        Private createdbyField As Integer

        Private createdbyFieldSpecified As Boolean

        ''' <summary>
        ''' On a received record, createddate and updateddate each get their flag set only if the
        ''' response held that element. Code that copies a received record into a new one has to
        ''' copy each flag along with its value, or the copied dates are not sent.
        ''' </summary>
        Private createddateField As Date

        Private createddateFieldSpecified As Boolean

        ''' <summary>
        ''' currency is an Integer like the _cid members, but no code here ties it to forecast_cid,
        ''' total_cid or the others. Each of these numbers is set and flagged on its own, and they
        ''' can disagree without any check in this class.
        ''' </summary>
        Private currencyField As Integer

        Private currencyFieldSpecified As Boolean

        ''' <summary>
        ''' String members have no flag. Nothing is how a string is left out of the message, while
        ''' an empty string is still written as an empty element. So "" and Nothing reach the
        ''' service differently.
        ''' </summary>
        Private customerrefField As String

        ''' <summary>
        ''' decisiontimeframe is free text. The class holds no list of allowed values, so whatever
        ''' string is assigned is the text that is written.
        ''' </summary>
        Private decisiontimeframeField As String

        ''' <summary>
        ''' description may contain characters such as &lt; or &amp;, and the XML writer escapes
        ''' them. Callers therefore pass plain text. Text that is already escaped is escaped a
        ''' second time: &amp;amp; is written as &amp;amp;amp; and reads back as &amp;amp;, not as
        ''' &amp;.
        ''' </summary>
        Private descriptionField As String

        ''' <summary>
        ''' forecast and forecast_cid each have their own flag, so either can be sent without the
        ''' other. Setting only forecastSpecified writes the amount with no forecast_cid element
        ''' beside it.
        ''' </summary>
        Private forecastField As Double

        Private forecastFieldSpecified As Boolean

        Private forecast_cidField As Integer

        Private forecast_cidFieldSpecified As Boolean

        ''' <summary>
        ''' To send leadid 57, set leadid = 57 and also leadidSpecified = True. With only the first
        ''' assignment, the request carries no leadid element, and the 57 stays inside this object.
        ''' </summary>
        Private leadidField As Integer

        Private leadidFieldSpecified As Boolean

        ''' <summary>
        ''' Double members keep binary precision rather than decimal precision. 0.1 + 0.2 is stored
        ''' as 0.30000000000000004, and the writer uses a round-trip format, so that full text is
        ''' what appears in the XML.
        ''' </summary>
        Private nodiscamtsumField As Double

        Private nodiscamtsumFieldSpecified As Boolean

        Private nodiscamtsum_cidField As Integer

        Private nodiscamtsum_cidFieldSpecified As Boolean

        ''' <summary>
        ''' When a response is read, an empty note element gives String.Empty here, while a missing
        ''' note element leaves Nothing. The two cases can therefore be told apart with note Is
        ''' Nothing.
        ''' </summary>
        Private noteField As String

        Private notifytimeField As Date

        Private notifytimeFieldSpecified As Boolean

        ''' <summary>
        ''' opened and closed are separate pairs. The class does not check that closed comes after
        ''' opened, so any two dates, or only one of them, can be flagged and sent.
        ''' </summary>
        Private openedField As Date

        Private openedFieldSpecified As Boolean

        ''' <summary>
        ''' Copying opportunityid from one record to another without also copying
        ''' opportunityidSpecified moves the number but not its presence. The second record then
        ''' sends no opportunityid element.
        ''' </summary>
        Private opportunityidField As Integer

        Private opportunityidFieldSpecified As Boolean

        ''' <summary>
        ''' primaryaccountid, primarycompanyid and primarypersonid are three independent pairs.
        ''' Flagging only primarycompanyid = 12 writes that one element and leaves the other two
        ''' out, whatever numbers they hold.
        ''' </summary>
        Private primaryaccountidField As Integer

        Private primaryaccountidFieldSpecified As Boolean

        Private primarycompanyidField As Integer

        Private primarycompanyidFieldSpecified As Boolean

        Private primarypersonidField As Integer

        Private primarypersonidFieldSpecified As Boolean

        ''' <summary>
        ''' priority is a String even though it sits among numeric ids. Under Option Strict Off,
        ''' assigning the Integer 3 compiles and stores the text 3, and that text is what gets
        ''' written.
        ''' </summary>
        Private priorityField As String

        Private productField As String

        Private scenarioField As String

        ''' <summary>
        ''' scrmcompetitor is the only member whose type is not String, Integer, Double or Date, and
        ''' it has no Specified flag.
        ''' </summary>
        Private scrmcompetitorField As multiselectfield

        ''' <summary>
        ''' scrmiscrosssell is typed as String, not Boolean, so nothing here limits it to two
        ''' values. Any text assigned is written as it stands, and it is left out only when it is
        ''' Nothing.
        ''' </summary>
        Private scrmiscrosssellField As String

        ''' <summary>
        ''' scrmoriginaloppoid is an Integer and, like the other Integer members, is written only
        ''' when scrmoriginaloppoidSpecified is True.
        ''' </summary>
        Private scrmoriginaloppoidField As Integer

        Private scrmoriginaloppoidFieldSpecified As Boolean

        ''' <summary>
        ''' scrmreasonforloss and scrmwinner are free strings with no link to stage or status in
        ''' this class. Setting one neither changes nor requires any of the others.
        ''' </summary>
        Private scrmreasonforlossField As String

        Private scrmwinnerField As String

        ''' <summary>
        ''' secterr is a String. Under Option Strict Off, assigning 5 stores the text 5, and getting
        ''' a number back out of it needs an explicit conversion that can fail on non-numeric text.
        ''' </summary>
        Private secterrField As String

        ''' <summary>
        ''' smssent is text, not a Boolean. Under Option Strict Off, assigning True to it stores the
        ''' string True, and that string is what is then written.
        ''' </summary>
        Private smssentField As String

        Private sourceField As String

        Private stageField As String

        Private statusField As String

        ''' <summary>
        ''' targetclose is not compared with opened or closed anywhere in this class. A target that
        ''' falls before either of them is stored and sent as given once targetcloseSpecified is
        ''' True.
        ''' </summary>
        Private targetcloseField As Date

        Private targetcloseFieldSpecified As Boolean

        ''' <summary>
        ''' timestamp is handled like every other Date member. A value is written only with
        ''' timestampSpecified set, and without the flag a response leaves Date.MinValue here.
        ''' </summary>
        Private timestampField As Date

        Private timestampFieldSpecified As Boolean

        ''' <summary>
        ''' total stores a Double, so a Decimal assigned here is widened to the nearest Double. For
        ''' example, 19.99D is held as the nearest binary value and written back as 19.99 because
        ''' the writer uses a round-trip format.
        ''' </summary>
        Private totalField As Double

        Private totalFieldSpecified As Boolean

        Private total_cidField As Integer

        Private total_cidFieldSpecified As Boolean

        ''' <summary>
        ''' The same pairing applies to total, totalorders, totalquotes and nodiscamtsum. Each
        ''' amount and its _cid partner need both flags set for both to be written.
        ''' </summary>
        Private totalordersField As Double

        ''' <summary>
        ''' When a response omits totalorders, this flag reads False and totalorders reads 0.0.
        ''' Adding totalorders into a sum without checking the flag counts a missing amount as zero.
        ''' </summary>
        Private totalordersFieldSpecified As Boolean

        Private totalorders_cidField As Integer

        Private totalorders_cidFieldSpecified As Boolean

        ''' <summary>
        ''' The setter accepts Double.NaN and the infinities. Once flagged, they are written as NaN,
        ''' INF or -INF, the XML Schema spellings of those values, and not as numbers.
        ''' </summary>
        Private totalquotesField As Double

        Private totalquotesFieldSpecified As Boolean

        Private totalquotes_cidField As Integer

        Private totalquotes_cidFieldSpecified As Boolean

        Private typeField As String

        ''' <summary>
        ''' updatedby is an Integer. With Option Strict Off, assigning a Long such as 3000000000
        ''' compiles, but it throws OverflowException at run time because it exceeds
        ''' Integer.MaxValue, unless integer overflow checks are turned off for the project.
        ''' </summary>
        Private updatedbyField As Integer

        Private updatedbyFieldSpecified As Boolean

        Private updateddateField As Date

        Private updateddateFieldSpecified As Boolean

        ''' <summary>
        ''' waveitemid and workflowid are two independent Integer pairs. Flagging workflowid alone
        ''' writes only workflowid, and waveitemid stays out whatever it holds.
        ''' </summary>
        Private waveitemidField As Integer

        Private waveitemidFieldSpecified As Boolean

        Private workflowidField As Integer

        Private workflowidFieldSpecified As Boolean

        ''' <summary>
        ''' When a response has no assigneduserid element, this keeps its default of 0 and
        ''' assigneduseridSpecified reads False. A 0 here means nothing unless the flag is True.
        ''' </summary>
        Public Property assigneduserid() As Integer
            Get
                Return Me.assigneduseridField
            End Get
            Set(ByVal value As Integer)
                ' Under Option Strict Off, assigning True to assigneduserid by mistake compiles
                ' and stores -1, because Visual Basic converts True to -1. The Boolean meant for
                ' presence is assigneduseridSpecified.
                Me.assigneduseridField = value
            End Set
        End Property

        ''' <summary>
        ''' The XML serializer treats a Boolean property named after another member plus "Specified"
        ''' as that member's presence flag. When writing, it emits assigneduserid only if this is
        ''' True. When reading, it sets this to True when the element is present. XmlIgnore stops
        ''' the flag from being written as an element of its own.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property assigneduseridSpecified() As Boolean
            Get
                Return Me.assigneduseridFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                ' Under Option Strict Off, any Integer assigned here becomes a Boolean. Writing
                ' assigneduseridSpecified = assigneduserid makes the flag True for every nonzero
                ' id and False for 0, which drops a real 0 from the request.
                Me.assigneduseridFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' With Option Strict Off, assigning a Double to this Integer property compiles and is
        ''' rounded at run time with banker's rounding. For example, 2.5 becomes 2 and 3.5 becomes
        ''' 4.
        ''' </summary>
        Public Property certainty() As Integer
            Get
                Return Me.certaintyField
            End Get
            Set(ByVal value As Integer)
                Me.certaintyField = value
            End Set
        End Property

        ''' <summary>
        ''' The serializer pairs this flag with certainty purely by name. If either property is
        ''' renamed without the other, certainty has no matching flag and is written on every
        ''' request, 0 included.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property certaintySpecified() As Boolean
            Get
                Return Me.certaintyFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.certaintyFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Assigning a String such as 14 to channelid compiles under Option Strict Off and is
        ''' converted using the current culture. A non-numeric string such as abc throws
        ''' InvalidCastException at the point of assignment.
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
        ''' The order of assignment between channelid and channelidSpecified does not matter. The
        ''' two are only read together when the record is written, so setting the flag first and the
        ''' value later gives the same XML.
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
        ''' While closedSpecified is False, this holds Date.MinValue, which is only the default and
        ''' not a real closing date. When the flag is True, the Kind of the value decides how it is
        ''' written: a UTC value gets a Z suffix, a local value gets an offset, and an unspecified
        ''' one gets neither.
        ''' </summary>
        Public Property closed() As Date
            Get
                Return Me.closedField
            End Get
            Set(ByVal value As Date)
                ' The setter stores any Date, Date.MinValue included. With closedSpecified True,
                ' Date.MinValue is then written as a real date and is not left out.
                Me.closedField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property closedSpecified() As Boolean
            Get
                Return Me.closedFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.closedFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' On a record built locally, createdby starts at 0 and createdbySpecified at False. A
        ''' createdby that is filled in but not flagged is not sent.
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
        ''' A String assigned here under Option Strict Off is parsed as a date using the current
        ''' culture. The same text can therefore give different dates, or fail, on machines set to
        ''' different cultures.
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
        ''' currency takes any Integer. While currencySpecified is False it is left out, so a
        ''' request can carry forecast and total amounts with no currency element at all.
        ''' </summary>
        Public Property currency() As Integer
            Get
                Return Me.currencyField
            End Get
            Set(ByVal value As Integer)
                Me.currencyField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property currencySpecified() As Boolean
            Get
                Return Me.currencyFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.currencyFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' customerref is returned exactly as stored. Leading and trailing spaces are kept by this
        ''' class and passed to the writer as part of the text.
        ''' </summary>
        Public Property customerref() As String
            Get
                Return Me.customerrefField
            End Get
            Set(ByVal value As String)
                Me.customerrefField = value
            End Set
        End Property

        Public Property decisiontimeframe() As String
            Get
                Return Me.decisiontimeframeField
            End Get
            Set(ByVal value As String)
                Me.decisiontimeframeField = value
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
        ''' The flag decides whether a zero is sent. With forecast = 0 and forecastSpecified = True,
        ''' a forecast element holding 0 is written. With the flag False, no element is written at
        ''' all.
        ''' </summary>
        Public Property forecast() As Double
            Get
                Return Me.forecastField
            End Get
            Set(ByVal value As Double)
                Me.forecastField = value
            End Set
        End Property

        ''' <summary>
        ''' After a response is read, each amount the response carried has its flag set to True.
        ''' Reusing that object for a new request therefore sends every one of those amounts again
        ''' unless the flags are cleared first.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property forecastSpecified() As Boolean
            Get
                Return Me.forecastFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.forecastFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' When a response carries forecast but no forecast_cid, forecastSpecified reads True,
        ''' forecast_cidSpecified reads False and forecast_cid holds 0. That 0 is the Integer
        ''' default and not a value from the service.
        ''' </summary>
        Public Property forecast_cid() As Integer
            Get
                Return Me.forecast_cidField
            End Get
            Set(ByVal value As Integer)
                Me.forecast_cidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property forecast_cidSpecified() As Boolean
            Get
                Return Me.forecast_cidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.forecast_cidFieldSpecified = value
            End Set
        End Property

        Public Property leadid() As Integer
            Get
                Return Me.leadidField
            End Get
            Set(ByVal value As Integer)
                Me.leadidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property leadidSpecified() As Boolean
            Get
                Return Me.leadidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.leadidFieldSpecified = value
            End Set
        End Property

        Public Property nodiscamtsum() As Double
            Get
                Return Me.nodiscamtsumField
            End Get
            Set(ByVal value As Double)
                Me.nodiscamtsumField = value
            End Set
        End Property

        ''' <summary>
        ''' Clearing nodiscamtsumSpecified does not reset nodiscamtsum. The old amount stays in the
        ''' field and is sent again as soon as the flag is set back to True.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property nodiscamtsumSpecified() As Boolean
            Get
                Return Me.nodiscamtsumFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.nodiscamtsumFieldSpecified = value
            End Set
        End Property

        Public Property nodiscamtsum_cid() As Integer
            Get
                Return Me.nodiscamtsum_cidField
            End Get
            Set(ByVal value As Integer)
                Me.nodiscamtsum_cidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property nodiscamtsum_cidSpecified() As Boolean
            Get
                Return Me.nodiscamtsum_cidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.nodiscamtsum_cidFieldSpecified = value
            End Set
        End Property

        Public Property note() As String
            Get
                Return Me.noteField
            End Get
            Set(ByVal value As String)
                Me.noteField = value
            End Set
        End Property

        ''' <summary>
        ''' When a response is read, a notifytime ending in Z comes back with Kind Utc, and one with
        ''' an offset such as +02:00 is converted to the machine's local time with Kind Local. One
        ''' with neither keeps Kind Unspecified.
        ''' </summary>
        Public Property notifytime() As Date
            Get
                Return Me.notifytimeField
            End Get
            Set(ByVal value As Date)
                Me.notifytimeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property notifytimeSpecified() As Boolean
            Get
                Return Me.notifytimeFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.notifytimeFieldSpecified = value
            End Set
        End Property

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

        ''' <summary>
        ''' On a record read back from the service, opportunityidSpecified False means the response
        ''' carried no opportunityid. The 0 here is then only the Integer default.
        ''' </summary>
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

        Public Property primaryaccountid() As Integer
            Get
                Return Me.primaryaccountidField
            End Get
            Set(ByVal value As Integer)
                Me.primaryaccountidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property primaryaccountidSpecified() As Boolean
            Get
                Return Me.primaryaccountidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.primaryaccountidFieldSpecified = value
            End Set
        End Property

        Public Property primarycompanyid() As Integer
            Get
                Return Me.primarycompanyidField
            End Get
            Set(ByVal value As Integer)
                Me.primarycompanyidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property primarycompanyidSpecified() As Boolean
            Get
                Return Me.primarycompanyidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.primarycompanyidFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' primarypersonid accepts 0 and negative numbers like any other Integer here. No check in
        ''' this class rejects an id, so a flagged 0 is written as a real value.
        ''' </summary>
        Public Property primarypersonid() As Integer
            Get
                Return Me.primarypersonidField
            End Get
            Set(ByVal value As Integer)
                Me.primarypersonidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property primarypersonidSpecified() As Boolean
            Get
                Return Me.primarypersonidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.primarypersonidFieldSpecified = value
            End Set
        End Property

        Public Property priority() As String
            Get
                Return Me.priorityField
            End Get
            Set(ByVal value As String)
                Me.priorityField = value
            End Set
        End Property

        ''' <summary>
        ''' product is Nothing on a new opportunity, so it is left out of a request until some value
        ''' is assigned. Even an empty string counts as a value.
        ''' </summary>
        Public Property product() As String
            Get
                Return Me.productField
            End Get
            Set(ByVal value As String)
                Me.productField = value
            End Set
        End Property

        Public Property scenario() As String
            Get
                Return Me.scenarioField
            End Get
            Set(ByVal value As String)
                Me.scenarioField = value
            End Set
        End Property

        ''' <summary>
        ''' There is no scrmcompetitorSpecified, so whether this element is written depends only on
        ''' the value assigned here.
        ''' </summary>
        Public Property scrmcompetitor() As multiselectfield
            Get
                Return Me.scrmcompetitorField
            End Get
            Set(ByVal value As multiselectfield)
                Me.scrmcompetitorField = value
            End Set
        End Property

        Public Property scrmiscrosssell() As String
            Get
                Return Me.scrmiscrosssellField
            End Get
            Set(ByVal value As String)
                Me.scrmiscrosssellField = value
            End Set
        End Property

        ''' <summary>
        ''' scrmoriginaloppoid is a separate number from opportunityid. Setting one does not set the
        ''' other, and each needs its own flag to be written.
        ''' </summary>
        Public Property scrmoriginaloppoid() As Integer
            Get
                Return Me.scrmoriginaloppoidField
            End Get
            Set(ByVal value As Integer)
                Me.scrmoriginaloppoidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property scrmoriginaloppoidSpecified() As Boolean
            Get
                Return Me.scrmoriginaloppoidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.scrmoriginaloppoidFieldSpecified = value
            End Set
        End Property

        Public Property scrmreasonforloss() As String
            Get
                Return Me.scrmreasonforlossField
            End Get
            Set(ByVal value As String)
                Me.scrmreasonforlossField = value
            End Set
        End Property

        Public Property scrmwinner() As String
            Get
                Return Me.scrmwinnerField
            End Get
            Set(ByVal value As String)
                Me.scrmwinnerField = value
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

        Public Property smssent() As String
            Get
                Return Me.smssentField
            End Get
            Set(ByVal value As String)
                Me.smssentField = value
            End Set
        End Property

        ''' <summary>
        ''' In Visual Basic, source = "" is True both for Nothing and for an empty string, so that
        ''' test cannot tell an absent element from an empty one. source Is Nothing can.
        ''' </summary>
        Public Property source() As String
            Get
                Return Me.sourceField
            End Get
            Set(ByVal value As String)
                Me.sourceField = value
            End Set
        End Property

        ''' <summary>
        ''' stage and status are independent strings. Assigning a new stage leaves status as it was,
        ''' and each is sent as whatever text it holds, or left out when it is Nothing.
        ''' </summary>
        Public Property stage() As String
            Get
                Return Me.stageField
            End Get
            Set(ByVal value As String)
                Me.stageField = value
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

        Public Property targetclose() As Date
            Get
                Return Me.targetcloseField
            End Get
            Set(ByVal value As Date)
                Me.targetcloseField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property targetcloseSpecified() As Boolean
            Get
                Return Me.targetcloseFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.targetcloseFieldSpecified = value
            End Set
        End Property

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
        ''' total does no rounding. Assigning 10 / 3 stores 3.3333333333333335, and that full value
        ''' is written, not a two-decimal amount.
        ''' </summary>
        Public Property total() As Double
            Get
                Return Me.totalField
            End Get
            Set(ByVal value As Double)
                Me.totalField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property totalSpecified() As Boolean
            Get
                Return Me.totalFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.totalFieldSpecified = value
            End Set
        End Property

        Public Property total_cid() As Integer
            Get
                Return Me.total_cidField
            End Get
            Set(ByVal value As Integer)
                Me.total_cidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property total_cidSpecified() As Boolean
            Get
                Return Me.total_cidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.total_cidFieldSpecified = value
            End Set
        End Property

        Public Property totalorders() As Double
            Get
                Return Me.totalordersField
            End Get
            Set(ByVal value As Double)
                Me.totalordersField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property totalordersSpecified() As Boolean
            Get
                Return Me.totalordersFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.totalordersFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' A flagged totalorders_cid of 0 is written as 0, like any other flagged Integer here.
        ''' Only the flag, not the number, decides whether the element is present.
        ''' </summary>
        Public Property totalorders_cid() As Integer
            Get
                Return Me.totalorders_cidField
            End Get
            Set(ByVal value As Integer)
                Me.totalorders_cidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property totalorders_cidSpecified() As Boolean
            Get
                Return Me.totalorders_cidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.totalorders_cidFieldSpecified = value
            End Set
        End Property

        Public Property totalquotes() As Double
            Get
                Return Me.totalquotesField
            End Get
            Set(ByVal value As Double)
                Me.totalquotesField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property totalquotesSpecified() As Boolean
            Get
                Return Me.totalquotesFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.totalquotesFieldSpecified = value
            End Set
        End Property

        Public Property totalquotes_cid() As Integer
            Get
                Return Me.totalquotes_cidField
            End Get
            Set(ByVal value As Integer)
                Me.totalquotes_cidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property totalquotes_cidSpecified() As Boolean
            Get
                Return Me.totalquotes_cidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.totalquotes_cidFieldSpecified = value
            End Set
        End Property

        Public Property type() As String
            Get
                Return Me.typeField
            End Get
            Set(ByVal value As String)
                Me.typeField = value
            End Set
        End Property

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

        Public Property waveitemid() As Integer
            Get
                Return Me.waveitemidField
            End Get
            Set(ByVal value As Integer)
                Me.waveitemidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property waveitemidSpecified() As Boolean
            Get
                Return Me.waveitemidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.waveitemidFieldSpecified = value
            End Set
        End Property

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
                ' This is the last flag on opportunity. A new Integer, Double or Date member needs
                ' a matching XmlIgnore'd Specified property to be left out of the XML. Without
                ' one, its default value is always written.
                Me.workflowidFieldSpecified = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' This is the lead record as it travels to and from the CRM web service. The rules for
    ''' opportunity hold here too: each property maps to an element of the same name, each Integer
    ''' and Date member has a separate Specified flag, and Strings are left out by being Nothing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class lead
        Inherits ewarebase

        ''' <summary>
        ''' Like every String member of lead, this has no flag. Nothing leaves it out, and an empty
        ''' string is written as an empty element.
        ''' </summary>
        Private addressuszipplusfourField As String

        ''' <summary>
        ''' lead has no Double members. Each of its numeric values is an Integer with its own
        ''' Specified flag, and none of its members follow the amount and _cid pairing used on
        ''' opportunity.
        ''' </summary>
        Private assigneduseridField As Integer

        Private assigneduseridFieldSpecified As Boolean

        Private channelidField As Integer

        Private channelidFieldSpecified As Boolean

        ''' <summary>
        ''' closed on lead is a Date pair like the one on opportunity, but the two classes hold
        ''' separate fields. Setting it on a lead object changes nothing on any opportunity object.
        ''' </summary>
        Private closedField As Date

        Private closedFieldSpecified As Boolean

        Private companyaddress1Field As String

        Private companyaddress2Field As String

        Private companyaddress3Field As String

        Private companyaddress4Field As String

        Private companycityField As String

        ''' <summary>
        ''' companycountry is free text. This class does not check it against any list of country
        ''' names or codes.
        ''' </summary>
        Private companycountryField As String

        ''' <summary>
        ''' companyemployees and companyrevenue are Strings, not numbers. A count or a range written
        ''' as text is kept exactly as assigned, and nothing here parses it.
        ''' </summary>
        Private companyemployeesField As String

        Private companyindustryField As String

        Private companymatchField As String

        ''' <summary>
        ''' companyname has no length limit in this class. A name of any length is stored and
        ''' written whole.
        ''' </summary>
        Private companynameField As String

        ''' <summary>
        ''' companypostcode and addressuszipplusfour are separate strings. Setting one does not fill
        ''' or check the other, and because both are text, a leading zero is kept.
        ''' </summary>
        Private companypostcodeField As String

        Private companyrevenueField As String

        Private companystateField As String

        ''' <summary>
        ''' companywebsite is plain text. The class does not check that it is a well-formed web
        ''' address.
        ''' </summary>
        Private companywebsiteField As String

        Private createdbyField As Integer

        Private createdbyFieldSpecified As Boolean

        Private createddateField As Date

        Private createddateFieldSpecified As Boolean

        ''' <summary>
        ''' datauploadid is written only when datauploadidSpecified is True. Reading a lead without
        ''' that element leaves 0 here and the flag False.
        ''' </summary>
        Private datauploadidField As Integer

        Private datauploadidFieldSpecified As Boolean

        Private decisiontimeframeField As String

        Private descriptionField As String

        Private detailsField As String

        ''' <summary>
        ''' Both lead and opportunity carry leadid and opportunityid, each with its own flag on each
        ''' record. Setting an id on one record affects only the XML written for that record.
        ''' </summary>
        Private leadidField As Integer

        Private leadidFieldSpecified As Boolean

        Private mailrestrictionField As String

        ''' <summary>
        ''' mainproductinterest is a single String on lead. It has no link to the product member of
        ''' opportunity, so setting one does not change the other.
        ''' </summary>
        Private mainproductinterestField As String

        Private notifytimeField As Date

        Private notifytimeFieldSpecified As Boolean

        Private openedField As Date

        Private openedFieldSpecified As Boolean

        Private opportunityidField As Integer

        Private opportunityidFieldSpecified As Boolean

        ''' <summary>
        ''' optout and mailrestriction are plain strings with no flag. Leaving them Nothing omits
        ''' the element, which is not the same as sending an empty value.
        ''' </summary>
        Private optoutField As String

        ''' <summary>
        ''' personemail is stored with no format check. A value that contains spaces or lacks an at
        ''' sign is kept and written as given.
        ''' </summary>
        Private personemailField As String

        ''' <summary>
        ''' The fax and phone numbers are each split into country code, area code and number
        ''' strings. Each part is optional by itself, so a number can be sent without its area code
        ''' or its country code.
        ''' </summary>
        Private personfaxareacodeField As String

        Private personfaxcountrycodeField As String

        Private personfaxnumberField As String

        ''' <summary>
        ''' personfirstname, personmiddlename and personlastname are separate strings. The class
        ''' does not join them into a full name and does not require any one of them.
        ''' </summary>
        Private personfirstnameField As String

        Private personlastnameField As String

        Private personmiddlenameField As String

        Private personphoneareacodeField As String

        Private personphonecountrycodeField As String

        Private personphonenumberField As String

        Private personsalutationField As String

        Private persontitleField As String

        ''' <summary>
        ''' primarycompanyid and primarypersonid are Integer pairs that sit beside the company and
        ''' person text fields. Nothing in lead keeps an id and its matching text in step.
        ''' </summary>
        Private primarycompanyidField As Integer

        Private primarycompanyidFieldSpecified As Boolean

        Private primarypersonidField As Integer

        Private primarypersonidFieldSpecified As Boolean

        Private priorityField As String

        ''' <summary>
        ''' rateddate, uploaddate and the other Date members hold Date.MinValue until set or read.
        ''' Their Specified flag, not the date, tells whether a value was present.
        ''' </summary>
        Private rateddateField As Date

        Private rateddateFieldSpecified As Boolean

        ''' <summary>
        ''' rating is text, separate from rateddate. Setting rating does not set rateddate or its
        ''' flag, so a rating can be sent with no date beside it.
        ''' </summary>
        Private ratingField As String

        Private reasonnotinterestedField As String

        Private secterrField As String

        ''' <summary>
        ''' sector and secterr are two different strings on lead. Assigning one leaves the other as
        ''' it was.
        ''' </summary>
        Private sectorField As String

        Private sourceField As String

        Private stageField As String

        Private statusField As String

        Private timestampField As Date

        Private timestampFieldSpecified As Boolean

        Private typeField As String

        Private updatedbyField As Integer

        Private updatedbyFieldSpecified As Boolean

        Private updateddateField As Date

        Private updateddateFieldSpecified As Boolean

        ''' <summary>
        ''' uploaddate and datauploadid are separate pairs. A request can carry one without the
        ''' other when only one of the two flags is set.
        ''' </summary>
        Private uploaddateField As Date

        Private uploaddateFieldSpecified As Boolean

        Private waveitemidField As Integer

        Private waveitemidFieldSpecified As Boolean

        Private workflowidField As Integer

        Private workflowidFieldSpecified As Boolean

        Public Property addressuszipplusfour() As String
            Get
                Return Me.addressuszipplusfourField
            End Get
            Set(ByVal value As String)
                Me.addressuszipplusfourField = value
            End Set
        End Property

        Public Property assigneduserid() As Integer
            Get
                Return Me.assigneduseridField
            End Get
            Set(ByVal value As Integer)
                Me.assigneduseridField = value
            End Set
        End Property

        ''' <summary>
        ''' As on opportunity, this flag is independent of assigneduserid. It must be set by hand
        ''' for the value to be written, and it reads False when a response omitted the element.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property assigneduseridSpecified() As Boolean
            Get
                Return Me.assigneduseridFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.assigneduseridFieldSpecified = value
            End Set
        End Property

        Public Property channelid() As Integer
            Get
                Return Me.channelidField
            End Get
            Set(ByVal value As Integer)
                Me.channelidField = value
            End Set
        End Property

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
        ''' Copying closed from a received lead into another object also needs closedSpecified
        ''' copied. Otherwise the date is held, but the next request sends no closed element.
        ''' </summary>
        Public Property closed() As Date
            Get
                Return Me.closedField
            End Get
            Set(ByVal value As Date)
                Me.closedField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property closedSpecified() As Boolean
            Get
                Return Me.closedFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.closedFieldSpecified = value
            End Set
        End Property

        Public Property companyaddress1() As String
            Get
                Return Me.companyaddress1Field
            End Get
            Set(ByVal value As String)
                Me.companyaddress1Field = value
            End Set
        End Property

        Public Property companyaddress2() As String
            Get
                Return Me.companyaddress2Field
            End Get
            Set(ByVal value As String)
                Me.companyaddress2Field = value
            End Set
        End Property

        Public Property companyaddress3() As String
            Get
                Return Me.companyaddress3Field
            End Get
            Set(ByVal value As String)
                Me.companyaddress3Field = value
            End Set
        End Property

        Public Property companyaddress4() As String
            Get
                Return Me.companyaddress4Field
            End Get
            Set(ByVal value As String)
                Me.companyaddress4Field = value
            End Set
        End Property

        ''' <summary>
        ''' companycity is Nothing on a lead read from a response without that element. Calling a
        ''' String method such as Trim directly on it then throws NullReferenceException, while
        ''' Visual Basic's Len function returns 0 for it.
        ''' </summary>
        Public Property companycity() As String
            Get
                Return Me.companycityField
            End Get
            Set(ByVal value As String)
                Me.companycityField = value
            End Set
        End Property

        Public Property companycountry() As String
            Get
                Return Me.companycountryField
            End Get
            Set(ByVal value As String)
                Me.companycountryField = value
            End Set
        End Property

        Public Property companyemployees() As String
            Get
                Return Me.companyemployeesField
            End Get
            Set(ByVal value As String)
                Me.companyemployeesField = value
            End Set
        End Property

        Public Property companyindustry() As String
            Get
                Return Me.companyindustryField
            End Get
            Set(ByVal value As String)
                Me.companyindustryField = value
            End Set
        End Property

        Public Property companymatch() As String
            Get
                Return Me.companymatchField
            End Get
            Set(ByVal value As String)
                Me.companymatchField = value
            End Set
        End Property

        Public Property companyname() As String
            Get
                Return Me.companynameField
            End Get
            Set(ByVal value As String)
                Me.companynameField = value
            End Set
        End Property

        Public Property companypostcode() As String
            Get
                Return Me.companypostcodeField
            End Get
            Set(ByVal value As String)
                Me.companypostcodeField = value
            End Set
        End Property

        Public Property companyrevenue() As String
            Get
                Return Me.companyrevenueField
            End Get
            Set(ByVal value As String)
                Me.companyrevenueField = value
            End Set
        End Property

        Public Property companystate() As String
            Get
                Return Me.companystateField
            End Get
            Set(ByVal value As String)
                Me.companystateField = value
            End Set
        End Property

        Public Property companywebsite() As String
            Get
                Return Me.companywebsiteField
            End Get
            Set(ByVal value As String)
                Me.companywebsiteField = value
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

        Public Property datauploadid() As Integer
            Get
                Return Me.datauploadidField
            End Get
            Set(ByVal value As Integer)
                Me.datauploadidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property datauploadidSpecified() As Boolean
            Get
                Return Me.datauploadidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.datauploadidFieldSpecified = value
            End Set
        End Property

        Public Property decisiontimeframe() As String
            Get
                Return Me.decisiontimeframeField
            End Get
            Set(ByVal value As String)
                Me.decisiontimeframeField = value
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

        Public Property details() As String
            Get
                Return Me.detailsField
            End Get
            Set(ByVal value As String)
                Me.detailsField = value
            End Set
        End Property

        ''' <summary>
        ''' For a lead to carry its own number in a request, both leadid and leadidSpecified have to
        ''' be set. With the flag False, the element is left out even when leadid is nonzero.
        ''' </summary>
        Public Property leadid() As Integer
            Get
                Return Me.leadidField
            End Get
            Set(ByVal value As Integer)
                Me.leadidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property leadidSpecified() As Boolean
            Get
                Return Me.leadidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.leadidFieldSpecified = value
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

        Public Property mainproductinterest() As String
            Get
                Return Me.mainproductinterestField
            End Get
            Set(ByVal value As String)
                Me.mainproductinterestField = value
            End Set
        End Property

        Public Property notifytime() As Date
            Get
                Return Me.notifytimeField
            End Get
            Set(ByVal value As Date)
                Me.notifytimeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property notifytimeSpecified() As Boolean
            Get
                Return Me.notifytimeFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.notifytimeFieldSpecified = value
            End Set
        End Property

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

        Public Property optout() As String
            Get
                Return Me.optoutField
            End Get
            Set(ByVal value As String)
                Me.optoutField = value
            End Set
        End Property

        Public Property personemail() As String
            Get
                Return Me.personemailField
            End Get
            Set(ByVal value As String)
                Me.personemailField = value
            End Set
        End Property

        Public Property personfaxareacode() As String
            Get
                Return Me.personfaxareacodeField
            End Get
            Set(ByVal value As String)
                Me.personfaxareacodeField = value
            End Set
        End Property

        Public Property personfaxcountrycode() As String
            Get
                Return Me.personfaxcountrycodeField
            End Get
            Set(ByVal value As String)
                Me.personfaxcountrycodeField = value
            End Set
        End Property

        Public Property personfaxnumber() As String
            Get
                Return Me.personfaxnumberField
            End Get
            Set(ByVal value As String)
                Me.personfaxnumberField = value
            End Set
        End Property

        Public Property personfirstname() As String
            Get
                Return Me.personfirstnameField
            End Get
            Set(ByVal value As String)
                Me.personfirstnameField = value
            End Set
        End Property

        Public Property personlastname() As String
            Get
                Return Me.personlastnameField
            End Get
            Set(ByVal value As String)
                Me.personlastnameField = value
            End Set
        End Property

        Public Property personmiddlename() As String
            Get
                Return Me.personmiddlenameField
            End Get
            Set(ByVal value As String)
                Me.personmiddlenameField = value
            End Set
        End Property

        ''' <summary>
        ''' The phone parts are written as separate elements, one for each part that is not Nothing.
        ''' A caller that puts a full number in personphonenumber and leaves the codes Nothing sends
        ''' only that one element.
        ''' </summary>
        Public Property personphoneareacode() As String
            Get
                Return Me.personphoneareacodeField
            End Get
            Set(ByVal value As String)
                Me.personphoneareacodeField = value
            End Set
        End Property

        Public Property personphonecountrycode() As String
            Get
                Return Me.personphonecountrycodeField
            End Get
            Set(ByVal value As String)
                Me.personphonecountrycodeField = value
            End Set
        End Property

        Public Property personphonenumber() As String
            Get
                Return Me.personphonenumberField
            End Get
            Set(ByVal value As String)
                Me.personphonenumberField = value
            End Set
        End Property

        Public Property personsalutation() As String
            Get
                Return Me.personsalutationField
            End Get
            Set(ByVal value As String)
                Me.personsalutationField = value
            End Set
        End Property

        Public Property persontitle() As String
            Get
                Return Me.persontitleField
            End Get
            Set(ByVal value As String)
                Me.persontitleField = value
            End Set
        End Property

        Public Property primarycompanyid() As Integer
            Get
                Return Me.primarycompanyidField
            End Get
            Set(ByVal value As Integer)
                Me.primarycompanyidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property primarycompanyidSpecified() As Boolean
            Get
                Return Me.primarycompanyidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.primarycompanyidFieldSpecified = value
            End Set
        End Property

        Public Property primarypersonid() As Integer
            Get
                Return Me.primarypersonidField
            End Get
            Set(ByVal value As Integer)
                Me.primarypersonidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property primarypersonidSpecified() As Boolean
            Get
                Return Me.primarypersonidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.primarypersonidFieldSpecified = value
            End Set
        End Property

        Public Property priority() As String
            Get
                Return Me.priorityField
            End Get
            Set(ByVal value As String)
                Me.priorityField = value
            End Set
        End Property

        ''' <summary>
        ''' rateddate is written only when rateddateSpecified is True. Assigning Date.Now to
        ''' rateddate alone changes nothing in the request.
        ''' </summary>
        Public Property rateddate() As Date
            Get
                Return Me.rateddateField
            End Get
            Set(ByVal value As Date)
                Me.rateddateField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property rateddateSpecified() As Boolean
            Get
                Return Me.rateddateFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.rateddateFieldSpecified = value
            End Set
        End Property

        Public Property rating() As String
            Get
                Return Me.ratingField
            End Get
            Set(ByVal value As String)
                Me.ratingField = value
            End Set
        End Property

        Public Property reasonnotinterested() As String
            Get
                Return Me.reasonnotinterestedField
            End Get
            Set(ByVal value As String)
                Me.reasonnotinterestedField = value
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

        Public Property sector() As String
            Get
                Return Me.sectorField
            End Get
            Set(ByVal value As String)
                Me.sectorField = value
            End Set
        End Property

        Public Property source() As String
            Get
                Return Me.sourceField
            End Get
            Set(ByVal value As String)
                Me.sourceField = value
            End Set
        End Property

        Public Property stage() As String
            Get
                Return Me.stageField
            End Get
            Set(ByVal value As String)
                Me.stageField = value
            End Set
        End Property

        ''' <summary>
        ''' status on lead is text, like stage. The class does not move stage when status changes
        ''' and does not check that the two make sense together.
        ''' </summary>
        Public Property status() As String
            Get
                Return Me.statusField
            End Get
            Set(ByVal value As String)
                Me.statusField = value
            End Set
        End Property

        ''' <summary>
        ''' On lead, as on opportunity, timestamp carries no flag of its own beyond
        ''' timestampSpecified. Read that flag before relying on the date.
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

        Public Property type() As String
            Get
                Return Me.typeField
            End Get
            Set(ByVal value As String)
                Me.typeField = value
            End Set
        End Property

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
        ''' waveitemid on lead and waveitemid on opportunity are unrelated fields on different
        ''' objects. Copying a number from one record to the other also needs the flag copied before
        ''' it is written.
        ''' </summary>
        Public Property waveitemid() As Integer
            Get
                Return Me.waveitemidField
            End Get
            Set(ByVal value As Integer)
                Me.waveitemidField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property waveitemidSpecified() As Boolean
            Get
                Return Me.waveitemidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.waveitemidFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' When a lead is read from a response without a workflowid element, workflowid stays 0 and
        ''' workflowidSpecified stays False, just as on a freshly created lead.
        ''' </summary>
        Public Property workflowid() As Integer
            Get
                Return Me.workflowidField
            End Get
            Set(ByVal value As Integer)
                Me.workflowidField = value
            End Set
        End Property

        ''' <summary>
        ''' This is the last flag on lead. Every Integer and Date member of the record ends with a
        ''' pair like this one, and a new value-typed member needs the same pairing to be optional
        ''' in the XML.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property workflowidSpecified() As Boolean
            Get
                Return Me.workflowidFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                ' Setting this flag to False after a response has been read drops workflowid from
                ' the next request built from the same object. The number itself stays in
                ' workflowid and is sent again if the flag is turned back on.
                Me.workflowidFieldSpecified = value
            End Set
        End Property
    End Class

End Namespace
