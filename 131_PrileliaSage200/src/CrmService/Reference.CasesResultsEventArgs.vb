' Defines the XML data shapes exchanged with a SOAP web service, and the event-argument classes
' that deliver the results of its asynchronous calls. The data classes are field-backed property
' bags with no logic. XmlSerializer reads and writes them through their public properties, and all
' of them share one XML type namespace, so request and response schemas resolve to the same types.
' Many value-type members have a companion Boolean ending in Specified, which decides whether the
' element is written and records whether it was read. Each CompletedEventArgs class keeps the
' object array handed to it and exposes its first element, cast to one result class, through
' Result. Result rethrows a stored error or a cancellation before it returns anything.
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace CrmService
    
    ''' <summary>
    ''' Flat record of one case as the service sends and receives it. It inherits ewarebase, so a
    ''' cases instance can fill any slot typed ewarebase, such as an entry of queryresult.records or
    ''' the single queryentityresult.records. Strings go out as text and are left out when Nothing.
    ''' Each Integer and Date member instead has its own Specified flag, because a value type has no
    ''' Nothing to mark absence. Serializable also puts the private fields, flags included, into
    ''' runtime serialization, which is separate from the XmlSerializer rules on the public
    ''' properties.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class cases
        Inherits ewarebase
        
        ''' <summary>
        ''' The backing fields hold raw values with no validation, and the properties below are
        ''' straight pass-throughs. Any range or consistency rule for these values has to be
        ''' enforced by the code that fills them.
        ''' </summary>
        Private assigneduseridField As Integer
        
        ''' <summary>
        ''' Flag paired with assigneduseridField. XmlSerializer looks for a public Boolean named
        ''' after the member plus Specified. When writing, it emits the assigneduserid element only
        ''' if this flag is True. When reading, it sets the flag True if the element was present.
        ''' Left False, the Integer is silently omitted from outgoing XML.
        ''' </summary>
        Private assigneduseridFieldSpecified As Boolean
        
        Private caseidField As Integer
        
        Private caseidFieldSpecified As Boolean
        
        Private channelidField As Integer
        
        Private channelidFieldSpecified As Boolean
        
        Private closedField As Date
        
        Private closedFieldSpecified As Boolean
        
        Private closedbyField As Integer
        
        Private closedbyFieldSpecified As Boolean
        
        Private createdbyField As Integer
        
        Private createdbyFieldSpecified As Boolean
        
        Private createddateField As Date
        
        Private createddateFieldSpecified As Boolean
        
        Private customerrefField As String
        
        Private descriptionField As String
        
        Private foundverField As String
        
        Private notifytimeField As Date
        
        Private notifytimeFieldSpecified As Boolean
        
        Private openedField As Date
        
        Private openedFieldSpecified As Boolean
        
        Private openedbyField As Integer
        
        Private openedbyFieldSpecified As Boolean
        
        Private primaryaccountidField As Integer
        
        Private primaryaccountidFieldSpecified As Boolean
        
        Private primarycompanyidField As Integer
        
        Private primarycompanyidFieldSpecified As Boolean
        
        Private primarypersonidField As Integer
        
        Private primarypersonidFieldSpecified As Boolean
        
        Private priorityField As String
        
        Private problemnoteField As String
        
        Private problemtypeField As String
        
        Private productField As String
        
        Private productareaField As String
        
        Private productidField As Integer
        
        Private productidFieldSpecified As Boolean
        
        Private referenceidField As String
        
        Private secterrField As String
        
        Private serialnumberField As String
        
        Private slaamberclosebyField As Date
        
        Private slaamberclosebyFieldSpecified As Boolean
        
        Private slaclosebyField As Date
        
        Private slaclosebyFieldSpecified As Boolean
        
        Private slaidField As String
        
        Private slaseverityField As String
        
        Private solutionnoteField As String
        
        Private solutiontypeField As String
        
        Private sourceField As String
        
        Private stageField As String
        
        Private statusField As String
        
        Private targetcloseField As Date
        
        Private targetcloseFieldSpecified As Boolean
        
        Private targetverField As String
        
        Private timestampField As Date
        
        Private timestampFieldSpecified As Boolean
        
        Private updatedbyField As Integer
        
        Private updatedbyFieldSpecified As Boolean
        
        Private updateddateField As Date
        
        Private updateddateFieldSpecified As Boolean
        
        Private workflowidField As Integer
        
        Private workflowidFieldSpecified As Boolean
        
        ''' <summary>
        ''' Setting assigneduserid = 7 alone sends nothing, because assigneduseridSpecified is still
        ''' False; set the value to 7 and the flag to True to transmit it. If a reply lacks the
        ''' element, this reads 0 and the flag reads False. Checking the flag is the only way to
        ''' tell a missing value from a real 0.
        ''' </summary>
        Public Property assigneduserid() As Integer
            Get
                Return Me.assigneduseridField
            End Get
            Set
                Me.assigneduseridField = value
            End Set
        End Property
        
        ''' <summary>
        ''' XmlIgnore keeps this flag out of the XML as an element of its own, while the serializer
        ''' still finds it by name to gate assigneduserid.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property assigneduseridSpecified() As Boolean
            Get
                Return Me.assigneduseridFieldSpecified
            End Get
            Set
                Me.assigneduseridFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' caseid follows the same pairing. A caseid of 0 with caseidSpecified False produces no
        ''' element at all, whereas 0 with the flag True is written as an explicit zero.
        ''' </summary>
        Public Property caseid() As Integer
            Get
                Return Me.caseidField
            End Get
            Set
                Me.caseidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property caseidSpecified() As Boolean
            Get
                Return Me.caseidFieldSpecified
            End Get
            Set
                Me.caseidFieldSpecified = value
            End Set
        End Property
        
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
        
        ''' <summary>
        ''' Date members hold Date.MinValue when never set or when a reply omits them. Check
        ''' closedSpecified before treating closed as a real value.
        ''' </summary>
        Public Property closed() As Date
            Get
                Return Me.closedField
            End Get
            Set
                Me.closedField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property closedSpecified() As Boolean
            Get
                Return Me.closedFieldSpecified
            End Get
            Set
                Me.closedFieldSpecified = value
            End Set
        End Property
        
        Public Property closedby() As Integer
            Get
                Return Me.closedbyField
            End Get
            Set
                Me.closedbyField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property closedbySpecified() As Boolean
            Get
                Return Me.closedbyFieldSpecified
            End Get
            Set
                Me.closedbyFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' createdby, createddate, updatedby and updateddate are set like any other member, and
        ''' nothing in this class stamps them. Unless a caller or a deserialized reply fills them,
        ''' they stay at 0 or Date.MinValue with their flags False.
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
        ''' String members have no Specified companion. XmlSerializer drops an element whose value
        ''' is Nothing but writes an empty string as an empty element, so Nothing and "" reach the
        ''' service differently.
        ''' </summary>
        Public Property customerref() As String
            Get
                Return Me.customerrefField
            End Get
            Set
                Me.customerrefField = value
            End Set
        End Property
        
        Public Property description() As String
            Get
                Return Me.descriptionField
            End Get
            Set
                Me.descriptionField = value
            End Set
        End Property
        
        Public Property foundver() As String
            Get
                Return Me.foundverField
            End Get
            Set
                Me.foundverField = value
            End Set
        End Property
        
        Public Property notifytime() As Date
            Get
                Return Me.notifytimeField
            End Get
            Set
                Me.notifytimeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property notifytimeSpecified() As Boolean
            Get
                Return Me.notifytimeFieldSpecified
            End Get
            Set
                Me.notifytimeFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' opened and openedby are independent members with independent flags. Setting openedby
        ''' without openedbySpecified True drops it even when opened is sent.
        ''' </summary>
        Public Property opened() As Date
            Get
                Return Me.openedField
            End Get
            Set
                Me.openedField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property openedSpecified() As Boolean
            Get
                Return Me.openedFieldSpecified
            End Get
            Set
                Me.openedFieldSpecified = value
            End Set
        End Property
        
        Public Property openedby() As Integer
            Get
                Return Me.openedbyField
            End Get
            Set
                Me.openedbyField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property openedbySpecified() As Boolean
            Get
                Return Me.openedbyFieldSpecified
            End Get
            Set
                Me.openedbyFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' primaryaccountid, primarycompanyid and primarypersonid are unrelated as far as this
        ''' class goes: setting one neither sets nor clears the others or their flags.
        ''' </summary>
        Public Property primaryaccountid() As Integer
            Get
                Return Me.primaryaccountidField
            End Get
            Set
                Me.primaryaccountidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property primaryaccountidSpecified() As Boolean
            Get
                Return Me.primaryaccountidFieldSpecified
            End Get
            Set
                Me.primaryaccountidFieldSpecified = value
            End Set
        End Property
        
        Public Property primarycompanyid() As Integer
            Get
                Return Me.primarycompanyidField
            End Get
            Set
                Me.primarycompanyidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property primarycompanyidSpecified() As Boolean
            Get
                Return Me.primarycompanyidFieldSpecified
            End Get
            Set
                Me.primarycompanyidFieldSpecified = value
            End Set
        End Property
        
        Public Property primarypersonid() As Integer
            Get
                Return Me.primarypersonidField
            End Get
            Set
                Me.primarypersonidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property primarypersonidSpecified() As Boolean
            Get
                Return Me.primarypersonidFieldSpecified
            End Get
            Set
                Me.primarypersonidFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' priority, slaseverity, stage and status are free strings here. This class enforces no
        ''' list of allowed values, so any such rule must be checked before sending.
        ''' </summary>
        Public Property priority() As String
            Get
                Return Me.priorityField
            End Get
            Set
                Me.priorityField = value
            End Set
        End Property
        
        Public Property problemnote() As String
            Get
                Return Me.problemnoteField
            End Get
            Set
                Me.problemnoteField = value
            End Set
        End Property
        
        Public Property problemtype() As String
            Get
                Return Me.problemtypeField
            End Get
            Set
                Me.problemtypeField = value
            End Set
        End Property
        
        Public Property product() As String
            Get
                Return Me.productField
            End Get
            Set
                Me.productField = value
            End Set
        End Property
        
        Public Property productarea() As String
            Get
                Return Me.productareaField
            End Get
            Set
                Me.productareaField = value
            End Set
        End Property
        
        ''' <summary>
        ''' productid is an Integer with its own flag, while product and productarea beside it are
        ''' strings. Nothing here ties the id to either string, so changing one leaves the others as
        ''' they were.
        ''' </summary>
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
        
        Public Property referenceid() As String
            Get
                Return Me.referenceidField
            End Get
            Set
                Me.referenceidField = value
            End Set
        End Property
        
        Public Property secterr() As String
            Get
                Return Me.secterrField
            End Get
            Set
                Me.secterrField = value
            End Set
        End Property
        
        Public Property serialnumber() As String
            Get
                Return Me.serialnumberField
            End Get
            Set
                Me.serialnumberField = value
            End Set
        End Property
        
        ''' <summary>
        ''' slaambercloseby and slacloseby each need their own Specified flag set to True. Raising
        ''' one flag still leaves the other date out of the XML.
        ''' </summary>
        Public Property slaambercloseby() As Date
            Get
                Return Me.slaamberclosebyField
            End Get
            Set
                Me.slaamberclosebyField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property slaamberclosebySpecified() As Boolean
            Get
                Return Me.slaamberclosebyFieldSpecified
            End Get
            Set
                Me.slaamberclosebyFieldSpecified = value
            End Set
        End Property
        
        Public Property slacloseby() As Date
            Get
                Return Me.slaclosebyField
            End Get
            Set
                Me.slaclosebyField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property slaclosebySpecified() As Boolean
            Get
                Return Me.slaclosebyFieldSpecified
            End Get
            Set
                Me.slaclosebyFieldSpecified = value
            End Set
        End Property
        
        Public Property slaid() As String
            Get
                Return Me.slaidField
            End Get
            Set
                Me.slaidField = value
            End Set
        End Property
        
        Public Property slaseverity() As String
            Get
                Return Me.slaseverityField
            End Get
            Set
                Me.slaseverityField = value
            End Set
        End Property
        
        Public Property solutionnote() As String
            Get
                Return Me.solutionnoteField
            End Get
            Set
                Me.solutionnoteField = value
            End Set
        End Property
        
        Public Property solutiontype() As String
            Get
                Return Me.solutiontypeField
            End Get
            Set
                Me.solutiontypeField = value
            End Set
        End Property
        
        Public Property source() As String
            Get
                Return Me.sourceField
            End Get
            Set
                Me.sourceField = value
            End Set
        End Property
        
        Public Property stage() As String
            Get
                Return Me.stageField
            End Get
            Set
                Me.stageField = value
            End Set
        End Property
        
        Public Property status() As String
            Get
                Return Me.statusField
            End Get
            Set
                Me.statusField = value
            End Set
        End Property
        
        Public Property targetclose() As Date
            Get
                Return Me.targetcloseField
            End Get
            Set
                Me.targetcloseField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property targetcloseSpecified() As Boolean
            Get
                Return Me.targetcloseFieldSpecified
            End Get
            Set
                Me.targetcloseFieldSpecified = value
            End Set
        End Property
        
        Public Property targetver() As String
            Get
                Return Me.targetverField
            End Get
            Set
                Me.targetverField = value
            End Set
        End Property
        
        ''' <summary>
        ''' timestamp is an ordinary Date element with the same Specified gating; the class attaches
        ''' no further behaviour to it.
        ''' </summary>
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
        
        ''' <summary>
        ''' workflowid and its flag complete the pattern. A new value-type member added to this
        ''' class needs the same trio of field, property and XmlIgnore'd Specified property; without
        ''' it the member is written on every send, even when never set.
        ''' </summary>
        Public Property workflowid() As Integer
            Get
                Return Me.workflowidField
            End Get
            Set
                Me.workflowidField = value
            End Set
        End Property
        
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
    
    ''' <summary>
    ''' Abstract base for the id shapes returned in records arrays typed idbase. The two XmlInclude
    ''' attributes register crmid and aresourceid with XmlSerializer, so an idbase slot can hold
    ''' either, with an xsi:type attribute naming the concrete class. Because idbase is MustInherit,
    ''' every instance is one of the derived classes. A further derived type needs its own
    ''' XmlInclude here, or the serializer rejects it as an unexpected type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(crmid)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(aresourceid))>  _
    Public MustInherit Class idbase
        Inherits ewarebase
    End Class
    
    ''' <summary>
    ''' Id shape holding a single Integer. Like every class deriving from idbase, it is identified
    ''' in the XML by its xsi:type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class crmid
        Inherits idbase
        
        Private crmid1Field As Integer
        
        ''' <summary>
        ''' The XmlElement attribute names the element crmid on the wire, not crmid1. The property
        ''' can be renamed freely only while this attribute keeps the element name fixed.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("crmid")>  _
        Public Property crmid1() As Integer
            Get
                Return Me.crmid1Field
            End Get
            Set
                Me.crmid1Field = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Id shape carrying a numeric resourceid plus firstname, lastname and logon strings. Unlike
    ''' the Integers in cases, resourceid has no Specified flag, so it is written even when 0 and
    ''' reads 0 when a reply omits it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class aresourceid
        Inherits idbase
        
        Private resourceidField As Integer
        
        Private firstnameField As String
        
        Private lastnameField As String
        
        Private logonField As String
        
        Public Property resourceid() As Integer
            Get
                Return Me.resourceidField
            End Get
            Set
                Me.resourceidField = value
            End Set
        End Property
        
        Public Property firstname() As String
            Get
                Return Me.firstnameField
            End Get
            Set
                Me.firstnameField = value
            End Set
        End Property
        
        Public Property lastname() As String
            Get
                Return Me.lastnameField
            End Get
            Set
                Me.lastnameField = value
            End Set
        End Property
        
        Public Property logon() As String
            Get
                Return Me.logonField
            End Get
            Set
                Me.logonField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Response wrapper pairing an array of tableinfo entries with an Integer size. The two are set
    ''' independently and neither property derives one from the other, so code should not assume
    ''' size equals tables.Length.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class getallmetadataresult
        
        Private tablesField() As tableinfo
        
        Private sizeField As Integer
        
        ''' <summary>
        ''' XmlElement on an array makes each entry a repeated sibling tables element directly
        ''' inside the result, with no wrapper element around them. Check tables for Nothing before
        ''' reading its Length when a reply may carry no entries.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("tables")>  _
        Public Property tables() As tableinfo()
            Get
                Return Me.tablesField
            End Get
            Set
                Me.tablesField = value
            End Set
        End Property
        
        Public Property size() As Integer
            Get
                Return Me.sizeField
            End Get
            Set
                Me.sizeField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Same records-plus-size layout as getallmetadataresult, but holding crmfield entries as
    ''' repeated records elements.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class getmetadataresult
        
        Private recordsField() As crmfield
        
        Private sizeField As Integer
        
        <System.Xml.Serialization.XmlElementAttribute("records")>  _
        Public Property records() As crmfield()
            Get
                Return Me.recordsField
            End Get
            Set
                Me.recordsField = value
            End Set
        End Property
        
        Public Property size() As Integer
            Get
                Return Me.sizeField
            End Get
            Set
                Me.sizeField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Carries one Boolean outcome. Because successSpecified exists, a reply without a success
    ''' element can be detected: success then reads False and successSpecified False, whereas an
    ''' explicit false sets the flag True.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class columnwidthresult
        
        Private successField As Boolean
        
        Private successFieldSpecified As Boolean
        
        Public Property success() As Boolean
            Get
                Return Me.successField
            End Get
            Set
                Me.successField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property successSpecified() As Boolean
            Get
                Return Me.successFieldSpecified
            End Get
            Set
                Me.successFieldSpecified = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Returns ids typed idbase, so each entry is a crmid or an aresourceid at run time. Callers
    ''' need a TypeOf check before reading crmid1 or resourceid.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class addresourceresult
        
        Private recordsField() As idbase
        
        Private sizeField As Integer
        
        <System.Xml.Serialization.XmlElementAttribute("records")>  _
        Public Property records() As idbase()
            Get
                Return Me.recordsField
            End Get
            Set
                Me.recordsField = value
            End Set
        End Property
        
        Public Property size() As Integer
            Get
                Return Me.sizeField
            End Get
            Set
                Me.sizeField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' deletesuccess has a Specified flag but numberdeleted does not. A missing count therefore
    ''' reads as 0 and cannot be told apart from an explicit 0.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class deleteresult
        
        Private deletesuccessField As Boolean
        
        Private deletesuccessFieldSpecified As Boolean
        
        Private numberdeletedField As Integer
        
        Public Property deletesuccess() As Boolean
            Get
                Return Me.deletesuccessField
            End Get
            Set
                Me.deletesuccessField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property deletesuccessSpecified() As Boolean
            Get
                Return Me.deletesuccessFieldSpecified
            End Get
            Set
                Me.deletesuccessFieldSpecified = value
            End Set
        End Property
        
        Public Property numberdeleted() As Integer
            Get
                Return Me.numberdeletedField
            End Get
            Set
                Me.numberdeletedField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Unlike deleteresult, neither member here has a Specified flag. Both are written on every
    ''' send and read as False and 0 when absent from a reply.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class updateresult
        
        Private updatesuccessField As Boolean
        
        Private numberupdatedField As Integer
        
        Public Property updatesuccess() As Boolean
            Get
                Return Me.updatesuccessField
            End Get
            Set
                Me.updatesuccessField = value
            End Set
        End Property
        
        Public Property numberupdated() As Integer
            Get
                Return Me.numberupdatedField
            End Get
            Set
                Me.numberupdatedField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Same layout as addresourceresult. Since records is typed idbase, the XmlInclude list on
    ''' idbase bounds which concrete id classes it can hold.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class addresult
        
        Private recordsField() As idbase
        
        Private sizeField As Integer
        
        <System.Xml.Serialization.XmlElementAttribute("records")>  _
        Public Property records() As idbase()
            Get
                Return Me.recordsField
            End Get
            Set
                Me.recordsField = value
            End Set
        End Property
        
        Public Property size() As Integer
            Get
                Return Me.sizeField
            End Get
            Set
                Me.sizeField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Identical in layout to queryidresult: aisid entries as repeated records elements, plus a
    ''' size and a more flag. The two remain separate types, so one cannot be passed where the other
    ''' is expected.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class queryidnodateresult
        
        Private recordsField() As aisid
        
        Private sizeField As Integer
        
        ''' <summary>
        ''' more is a plain Boolean with no Specified flag, so a reply lacking it reads as False.
        ''' </summary>
        Private moreField As Boolean
        
        <System.Xml.Serialization.XmlElementAttribute("records")>  _
        Public Property records() As aisid()
            Get
                Return Me.recordsField
            End Get
            Set
                Me.recordsField = value
            End Set
        End Property
        
        Public Property size() As Integer
            Get
                Return Me.sizeField
            End Get
            Set
                Me.sizeField = value
            End Set
        End Property
        
        Public Property more() As Boolean
            Get
                Return Me.moreField
            End Get
            Set
                Me.moreField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class queryidresult
        
        Private recordsField() As aisid
        
        Private sizeField As Integer
        
        ''' <summary>
        ''' As in queryidnodateresult, more has no Specified companion, so an absent element reads
        ''' as False.
        ''' </summary>
        Private moreField As Boolean
        
        <System.Xml.Serialization.XmlElementAttribute("records")>  _
        Public Property records() As aisid()
            Get
                Return Me.recordsField
            End Get
            Set
                Me.recordsField = value
            End Set
        End Property
        
        Public Property size() As Integer
            Get
                Return Me.sizeField
            End Get
            Set
                Me.sizeField = value
            End Set
        End Property
        
        Public Property more() As Boolean
            Get
                Return Me.moreField
            End Get
            Set
                Me.moreField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Unlike the other query results, records here is one ewarebase rather than an array, and it
    ''' carries no XmlElement attribute, so it maps to a single records element. Reading it as a
    ''' cases needs a TypeOf check first.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class queryentityresult
        
        Private recordsField As ewarebase
        
        Private sizeField As Integer
        
        Public Property records() As ewarebase
            Get
                Return Me.recordsField
            End Get
            Set
                Me.recordsField = value
            End Set
        End Property
        
        Public Property size() As Integer
            Get
                Return Me.sizeField
            End Get
            Set
                Me.sizeField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Holds crmrecord entries with size and more. Both queryrecordCompletedEventArgs and
    ''' nextqueryrecordCompletedEventArgs deliver this type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class queryrecordresult
        
        Private recordsField() As crmrecord
        
        Private sizeField As Integer
        
        Private moreField As Boolean
        
        <System.Xml.Serialization.XmlElementAttribute("records")>  _
        Public Property records() As crmrecord()
            Get
                Return Me.recordsField
            End Get
            Set
                Me.recordsField = value
            End Set
        End Property
        
        Public Property size() As Integer
            Get
                Return Me.sizeField
            End Get
            Set
                Me.sizeField = value
            End Set
        End Property
        
        Public Property more() As Boolean
            Get
                Return Me.moreField
            End Get
            Set
                Me.moreField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Entries are typed ewarebase, so each may be a cases or any other ewarebase descendant. Both
    ''' queryCompletedEventArgs and nextCompletedEventArgs return this type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class queryresult
        
        Private recordsField() As ewarebase
        
        Private sizeField As Integer
        
        Private moreField As Boolean
        
        <System.Xml.Serialization.XmlElementAttribute("records")>  _
        Public Property records() As ewarebase()
            Get
                Return Me.recordsField
            End Get
            Set
                Me.recordsField = value
            End Set
        End Property
        
        Public Property size() As Integer
            Get
                Return Me.sizeField
            End Get
            Set
                Me.sizeField = value
            End Set
        End Property
        
        Public Property more() As Boolean
            Get
                Return Me.moreField
            End Get
            Set
                Me.moreField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' A single success flag with no Specified companion, unlike columnwidthresult, so an absent
    ''' element and an explicit false both read as False.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class logoffresult
        
        Private successField As Boolean
        
        Public Property success() As Boolean
            Get
                Return Me.successField
            End Get
            Set
                Me.successField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Carries only the sessionid string, which is Nothing when a reply has no sessionid element.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class logonresult
        
        Private sessionidField As String
        
        Public Property sessionid() As String
            Get
                Return Me.sessionidField
            End Get
            Set
                Me.sessionidField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Delivers the outcome of an asynchronous logon call. Error, Cancelled and UserState come from
    ''' AsyncCompletedEventArgs, while the payload sits in the results array, of which only the
    ''' first element is read. DebuggerStepThrough makes the debugger step over these members.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class logonCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the array reference passed to the constructor, so later changes the creator makes
        ''' to that array's elements show through Result.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend limits construction to code in the same assembly. exception, cancelled and
        ''' userState go straight to the base class, which exposes them as Error, Cancelled and
        ''' UserState.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As logonresult
            Get
                ' RaiseExceptionIfNecessary throws a TargetInvocationException wrapping Error when
                ' the call failed, or an InvalidOperationException when it was cancelled, so the
                ' cast below runs only for a completed call. Read Error or Cancelled first to
                ' avoid the throw.
                Me.RaiseExceptionIfNecessary
                ' A Nothing first element yields Nothing, and an element of another type throws
                ' InvalidCastException. A results array that is Nothing or empty throws before the
                ' cast is reached.
                Return CType(Me.results(0),logonresult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same pattern as logonCompletedEventArgs, typed for the Boolean-only logoffresult.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class logoffCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As logoffresult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),logoffresult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Result is a queryresult, the same type queryCompletedEventArgs returns, so one routine can
    ''' process the payload of both.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class nextCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As queryresult
            Get
                Me.RaiseExceptionIfNecessary
                ' The error and cancellation checks run before the cast here as well, so a failed
                ' call never yields a partial queryresult.
                Return CType(Me.results(0),queryresult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Result is a queryrecordresult, the same type queryrecordCompletedEventArgs returns, so both
    ''' payloads can be handled alike.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class nextqueryrecordCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As queryrecordresult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),queryrecordresult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Returns queryresult, whose records array is typed ewarebase and may hold cases entries.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class queryCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As queryresult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),queryresult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Result is a queryentityresult, whose records is a single ewarebase rather than an array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class queryentityCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As queryentityresult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),queryentityresult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Returns queryidresult. Although its layout matches queryidnodateresult, the types differ, so
    ''' the two handlers cannot share a Result variable of one type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class queryidCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As queryidresult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),queryidresult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Returns queryidnodateresult, kept distinct from queryidresult despite the identical fields.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class queryidnodateCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As queryidnodateresult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),queryidnodateresult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Result is a queryrecordresult of crmrecord entries, matching
    ''' nextqueryrecordCompletedEventArgs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class queryrecordCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As queryrecordresult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),queryrecordresult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Both this class and addrecordCompletedEventArgs cast to addresult, so either handler
    ''' receives idbase records that need TypeOf checks.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class addCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As addresult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),addresult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Casts to addresult, the same type as addCompletedEventArgs, so its records entries are crmid
    ''' or aresourceid instances.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class addrecordCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As addresult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),addresult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Casts to updateresult. Its updatesuccess and numberupdated lack Specified flags, so False
    ''' and 0 are what a reply missing them produces.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class updaterecordCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As updateresult
            Get
                Me.RaiseExceptionIfNecessary
                ' As in the other classes, an error or a cancellation surfaces as an exception
                ' here rather than as a Nothing result.
                Return CType(Me.results(0),updateresult)
            End Get
        End Property
    End Class
End Namespace
