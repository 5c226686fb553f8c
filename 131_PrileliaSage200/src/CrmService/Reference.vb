' Defines the XML data shapes exchanged with a SOAP web service: a header class that carries a
' session identifier, and plain classes whose public properties map one to one onto XML elements
' in a single shared type namespace. XmlSerializer reads and writes them by reflecting over these
' properties, so each property's name, type and attributes fix the wire format. Record classes
' derive from the abstract ewarebase, whose XmlInclude list lets slots typed as ewarebase hold any
' listed subtype, tagged with its concrete type on the wire. Value-typed members are paired with a
' hidden Boolean companion that decides whether the element is sent at all, so callers must set
' both.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace CrmService
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://tempuri.org/type"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://tempuri.org/type", IsNullable:=false)>  _
    Public Class SessionHeader
        Inherits System.Web.Services.Protocols.SoapHeader
        
        ''' <summary>
        ''' Holds the identifier this header carries. Deriving from SoapHeader puts an instance in
        ''' the envelope's Header element rather than the Body, and only for proxy methods declared
        ''' to send this header type, so the value has to be assigned before such a call is made.
        ''' </summary>
        Private sessionIdField As String
        
        '''<remarks/>
        Public Property sessionId() As String
            Get
                ' Returns whatever was last stored, or the text the serializer read from an
                ' incoming header; nothing here refreshes, checks or expires it.
                Return Me.sessionIdField
            End Get
            Set
                ' No validation runs here. Nothing leaves the sessionId element out entirely,
                ' while an empty string still writes an empty element, so the two are not
                ' equivalent on the wire.
                Me.sessionIdField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class getversionstringresult
        
        ''' <summary>
        ''' Carries the single string payload of this result type. When the incoming XML has no
        ''' versionstring element the field stays Nothing, so readers should test for Nothing before
        ''' using it.
        ''' </summary>
        Private versionstringField As String
        
        '''<remarks/>
        Public Property versionstring() As String
            Get
                Return Me.versionstringField
            End Get
            Set
                ' Plain assignment with no parsing. The text is kept exactly as set or received,
                ' so any comparison between version strings has to be done by the caller.
                Me.versionstringField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class dropdownvalues
        
        ''' <summary>
        ''' Backing array for the repeated records elements. The named XmlElement attribute flattens
        ''' the array, so each string becomes its own sibling records element with no wrapping
        ''' element around the group.
        ''' </summary>
        Private recordsField() As String
        
        ''' <summary>
        ''' String with no Specified companion: String is a reference type, so Nothing alone marks
        ''' it absent and is simply left out of the XML, and a missing element on input leaves the
        ''' field Nothing.
        ''' </summary>
        Private fieldnameField As String
        
        ''' <summary>
        ''' Nothing in the class links this name to fieldname or to the entries in records; any
        ''' pairing between them is up to the code that fills the object.
        ''' </summary>
        Private entitynameField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("records")>  _
        Public Property records() As String()
            Get
                ' Returns the stored array itself rather than a copy, so a caller that changes its
                ' elements changes this object as well.
                Return Me.recordsField
            End Get
            Set
                ' Stores the caller's array reference, so later edits to that array change what
                ' gets serialized. A Nothing array and a zero-length array both produce no records
                ' elements, so a receiver cannot tell them apart.
                Me.recordsField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property fieldname() As String
            Get
                Return Me.fieldnameField
            End Get
            Set
                Me.fieldnameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property entityname() As String
            Get
                Return Me.entitynameField
            End Get
            Set
                Me.entitynameField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class tableinfo
        
        ''' <summary>
        ''' Serialized as its own child element; a Nothing value omits the element rather than
        ''' sending an empty one.
        ''' </summary>
        Private tablenameField As String
        
        ''' <summary>
        ''' Kept as an independent string; the class never combines it with tablename or with the
        ''' names inside records, so any prefixing rule lives outside this type.
        ''' </summary>
        Private prefixField As String
        
        ''' <summary>
        ''' Field descriptions, each written as a sibling records element. Other classes in this
        ''' namespace use the same records element name for different item types, so only the
        ''' enclosing element tells which kind of list is being read.
        ''' </summary>
        Private recordsField() As crmfield
        
        ''' <summary>
        ''' Integer with no Specified companion, so it is written on every serialization and sent as
        ''' 0 when never set. Nothing keeps it equal to records.Length: three records with size left
        ''' unset still send size 0.
        ''' </summary>
        Private sizeField As Integer
        
        '''<remarks/>
        Public Property tablename() As String
            Get
                Return Me.tablenameField
            End Get
            Set
                Me.tablenameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property prefix() As String
            Get
                Return Me.prefixField
            End Get
            Set
                Me.prefixField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("records")>  _
        Public Property records() As crmfield()
            Get
                Return Me.recordsField
            End Get
            Set
                ' Stores the reference as given; replacing the array does not update size, which
                ' has to be kept in step by the caller if it matters.
                Me.recordsField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property size() As Integer
            Get
                Return Me.sizeField
            End Get
            Set
                ' Accepts any Integer, including negative values; no range check happens here or
                ' against the records array.
                Me.sizeField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class crmfield
        Inherits ewarebase
        
        ''' <summary>
        ''' Backing value for length, 0 by default. It reaches the XML only while
        ''' lengthFieldSpecified is True.
        ''' </summary>
        Private lengthField As Integer
        
        ''' <summary>
        ''' Companion flag found by the serializer through its naming convention, the member name
        ''' plus Specified. False leaves length out of the XML; when reading, it becomes True only
        ''' if a length element was present.
        ''' </summary>
        Private lengthFieldSpecified As Boolean
        
        ''' <summary>
        ''' A Boolean with its own presence flag gives three distinguishable states on the wire:
        ''' omitted, explicit false and explicit true.
        ''' </summary>
        Private requiredField As Boolean
        
        ''' <summary>
        ''' While this is False, required is not sent even if it holds True. After reading XML with
        ''' no required element, both the value and this flag remain False.
        ''' </summary>
        Private requiredFieldSpecified As Boolean
        
        ''' <summary>
        ''' Name of the described field; the class does not check it for uniqueness within a
        ''' tableinfo, so duplicate names pass through unchanged.
        ''' </summary>
        Private nameField As String
        
        ''' <summary>
        ''' The field type travels as free text rather than an enumeration, so no value is rejected
        ''' during serialization and interpreting it is left to callers.
        ''' </summary>
        Private typeField As String
        
        '''<remarks/>
        Public Property length() As Integer
            Get
                Return Me.lengthField
            End Get
            Set
                ' Setting length does not raise lengthSpecified. For example, assigning 50 alone
                ' sends no length element, so callers must also set lengthSpecified to True.
                Me.lengthField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property lengthSpecified() As Boolean
            Get
                Return Me.lengthFieldSpecified
            End Get
            Set
                ' XmlIgnore keeps this flag from appearing as an element of its own; its only
                ' effect on the XML is steering whether length is written.
                Me.lengthFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property required() As Boolean
            Get
                Return Me.requiredField
            End Get
            Set
                Me.requiredField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property requiredSpecified() As Boolean
            Get
                Return Me.requiredFieldSpecified
            End Get
            Set
                ' Like lengthSpecified, raising this flag is the only way to get required onto the
                ' wire.
                Me.requiredFieldSpecified = value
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
        Public Property type() As String
            Get
                Return Me.typeField
            End Get
            Set
                Me.typeField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(aresource)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(crmfield)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(recordfield)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(crmrecord)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(aisid)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(users)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(uomfamily)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(uom)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(quoteitems)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(productfamily)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(pricinglist)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(pricing)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(phone)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(orderitems)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(opportunityitem)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(notes)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(newproduct)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(erpintegrations)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(email)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(currency)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(comm_link)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(address)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(quotes)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(person)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(orders)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(multiselectfield)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(opportunity)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(lead)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(company)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(communication)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(cases)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(idbase)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(crmid)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(aresourceid)),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public MustInherit Class ewarebase
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class aresource
        Inherits ewarebase
        
        ''' <summary>
        ''' One of two name parts kept separately; the class never joins them or requires either to
        ''' be present.
        ''' </summary>
        Private firstnameField As String
        
        ''' <summary>
        ''' Nothing omits lastname, so an aresource with both names unset serializes with no child
        ''' elements.
        ''' </summary>
        Private lastnameField As String
        
        '''<remarks/>
        Public Property firstname() As String
            Get
                Return Me.firstnameField
            End Get
            Set
                Me.firstnameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property lastname() As String
            Get
                Return Me.lastnameField
            End Get
            Set
                Me.lastnameField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class recordfield
        Inherits ewarebase
        
        ''' <summary>
        ''' Key of this field within its crmrecord; no uniqueness is enforced among siblings, so
        ''' duplicate names are written and read back as they are.
        ''' </summary>
        Private nameField As String
        
        ''' <summary>
        ''' Enumeration-typed, so the serializer writes the member's XML name. An incoming value
        ''' that matches no enumeration member makes deserialization throw instead of falling back
        ''' to a default.
        ''' </summary>
        Private typeField As crmrecordtype
        
        ''' <summary>
        ''' Presence flag for type. While False the type element is skipped, so a type left at its
        ''' default value is not sent unless this flag is raised.
        ''' </summary>
        Private typeFieldSpecified As Boolean
        
        ''' <summary>
        ''' The class holds both this text value and a nested records array with no rule choosing
        ''' between them; either, both or neither may be filled, and whatever is filled is
        ''' serialized.
        ''' </summary>
        Private valueField As String
        
        ''' <summary>
        ''' Nested crmrecord entries. Since crmrecord.records holds recordfield items in turn, the
        ''' two classes form a tree of any depth; the serializer walks it recursively, so an object
        ''' graph that loops back on itself cannot be written.
        ''' </summary>
        Private recordsField() As crmrecord
        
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
        Public Property type() As crmrecordtype
            Get
                Return Me.typeField
            End Get
            Set
                ' Assigning type leaves typeSpecified untouched; set both, or the type is dropped
                ' when the object is serialized.
                Me.typeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property typeSpecified() As Boolean
            Get
                Return Me.typeFieldSpecified
            End Get
            Set
                Me.typeFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property value() As String
            Get
                Return Me.valueField
            End Get
            Set
                ' Inside this setter the bare name resolves to the implicit Set parameter, which
                ' shadows the property of the same name, so this stores the incoming value and
                ' does not call the property again.
                Me.valueField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("records")>  _
        Public Property records() As crmrecord()
            Get
                Return Me.recordsField
            End Get
            Set
                ' Stores the reference as given. Sharing one array between two recordfield objects
                ' writes its records twice as separate copies, because XML serialization keeps no
                ' shared references.
                Me.recordsField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class crmrecord
        Inherits ewarebase
        
        ''' <summary>
        ''' Free text naming the record's kind; the fields in records are not checked against it.
        ''' </summary>
        Private entitynameField As String
        
        ''' <summary>
        ''' Fields of this record, each written as a sibling records element; array order is the
        ''' order written and the order read back.
        ''' </summary>
        Private recordsField() As recordfield
        
        '''<remarks/>
        Public Property entityname() As String
            Get
                Return Me.entitynameField
            End Get
            Set
                Me.entitynameField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("records")>  _
        Public Property records() As recordfield()
            Get
                Return Me.recordsField
            End Get
            Set
                ' A Nothing array and an empty one both write no records elements, so a receiver
                ' cannot tell a record with no fields from one whose fields were never set.
                Me.recordsField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class aisid
        Inherits ewarebase
        
        ''' <summary>
        ''' Date defaults to 1/1/0001 00:00:00, Date.MinValue. It is written only while
        ''' createddateFieldSpecified is True, so an unset date is not sent as that minimum.
        ''' </summary>
        Private createddateField As Date
        
        ''' <summary>
        ''' Raising this flag without assigning createddate sends the minimum date. On reading, it
        ''' turns True only when a createddate element was present.
        ''' </summary>
        Private createddateFieldSpecified As Boolean
        
        ''' <summary>
        ''' Same pairing as createddate. The Date's Kind decides whether a zone designator or offset
        ''' appears in the written date-time text, so Local, Utc and Unspecified values of the same
        ''' clock time serialize differently.
        ''' </summary>
        Private updateddateField As Date
        
        Private updateddateFieldSpecified As Boolean
        
        ''' <summary>
        ''' Integer identifier, 0 by default. Pairing it with idSpecified lets 0 be sent on purpose
        ''' as a real value or left out entirely.
        ''' </summary>
        Private idField As Integer
        
        Private idFieldSpecified As Boolean
        
        ''' <summary>
        ''' The deleted, updated and added members are three independent Booleans, each with its own
        ''' presence companion; the class does not stop more than one of them from being True at
        ''' once.
        ''' </summary>
        Private deletedField As Boolean
        
        Private deletedFieldSpecified As Boolean
        
        ''' <summary>
        ''' As with deleted, a True value is transmitted only when updatedSpecified is also True.
        ''' </summary>
        Private updatedField As Boolean
        
        Private updatedFieldSpecified As Boolean
        
        ''' <summary>
        ''' When addedSpecified is False after a read, the element was absent; that is different
        ''' from an explicit false.
        ''' </summary>
        Private addedField As Boolean
        
        Private addedFieldSpecified As Boolean
        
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
        Public Property id() As Integer
            Get
                Return Me.idField
            End Get
            Set
                ' Assigning id does not raise idSpecified, so a newly set id is not sent until the
                ' flag is also set.
                Me.idField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property idSpecified() As Boolean
            Get
                Return Me.idFieldSpecified
            End Get
            Set
                Me.idFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property deleted() As Boolean
            Get
                Return Me.deletedField
            End Get
            Set
                Me.deletedField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property deletedSpecified() As Boolean
            Get
                Return Me.deletedFieldSpecified
            End Get
            Set
                Me.deletedFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property updated() As Boolean
            Get
                Return Me.updatedField
            End Get
            Set
                Me.updatedField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property updatedSpecified() As Boolean
            Get
                Return Me.updatedFieldSpecified
            End Get
            Set
                Me.updatedFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property added() As Boolean
            Get
                Return Me.addedField
            End Get
            Set
                Me.addedField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property addedSpecified() As Boolean
            Get
                Return Me.addedFieldSpecified
            End Get
            Set
                ' Clearing this flag after a read suppresses added when the object is serialized
                ' again, even though the stored value is kept.
                Me.addedFieldSpecified = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class users
        Inherits ewarebase
        
        ''' <summary>
        ''' Creation date, sent only while createddateSpecified is True, with the same default and
        ''' time-zone handling as the Date members of aisid.
        ''' </summary>
        Private createddateField As Date
        
        Private createddateFieldSpecified As Boolean
        
        ''' <summary>
        ''' The name parts are plain strings omitted when Nothing; there is no combined display name
        ''' in this class.
        ''' </summary>
        Private firstnameField As String
        
        Private lastnameField As String
        
        ''' <summary>
        ''' Kept exactly as set or received; nothing here trims it or changes its case, so
        ''' comparisons against it are exact unless the caller normalizes.
        ''' </summary>
        Private logonField As String
        
        ''' <summary>
        ''' Last-change date with its own presence flag; it is neither compared with createddate nor
        ''' updated automatically when other members change.
        ''' </summary>
        Private updateddateField As Date
        
        Private updateddateFieldSpecified As Boolean
        
        ''' <summary>
        ''' Integer key whose default 0 stays unsent until useridSpecified is set.
        ''' </summary>
        Private useridField As Integer
        
        Private useridFieldSpecified As Boolean
        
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
        Public Property firstname() As String
            Get
                Return Me.firstnameField
            End Get
            Set
                Me.firstnameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property lastname() As String
            Get
                Return Me.lastnameField
            End Get
            Set
                Me.lastnameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property logon() As String
            Get
                Return Me.logonField
            End Get
            Set
                Me.logonField = value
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
        Public Property userid() As Integer
            Get
                Return Me.useridField
            End Get
            Set
                Me.useridField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property useridSpecified() As Boolean
            Get
                Return Me.useridFieldSpecified
            End Get
            Set
                ' Like every Specified flag in this namespace, XmlIgnore keeps this property out
                ' of the XML itself.
                Me.useridFieldSpecified = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class uomfamily
        Inherits ewarebase
        
        ''' <summary>
        ''' Nested list typed as ewarebaselist. XmlElement with IsNullable True writes a Nothing
        ''' value as an element marked xsi:nil instead of omitting it, so receivers see a uoms
        ''' element either way.
        ''' </summary>
        Private uomsField As ewarebaselist
        
        ''' <summary>
        ''' A String rather than a Boolean, so any text is accepted and sent; the class defines no
        ''' allowed values.
        ''' </summary>
        Private activeField As String
        
        ''' <summary>
        ''' With createdbySpecified True, a 0 here is sent as a value; with the flag False, no
        ''' createdby element is written at all.
        ''' </summary>
        Private createdbyField As Integer
        
        Private createdbyFieldSpecified As Boolean
        
        Private createddateField As Date
        
        Private createddateFieldSpecified As Boolean
        
        ''' <summary>
        ''' Held as text, unlike the typed numeric and date members; no conversion is attempted
        ''' here.
        ''' </summary>
        Private defaultvalueField As String
        
        Private descriptionField As String
        
        ''' <summary>
        ''' Integer id paired with familyidSpecified; no code here ties it to the uoms entries.
        ''' </summary>
        Private familyidField As Integer
        
        Private familyidFieldSpecified As Boolean
        
        ''' <summary>
        ''' Integer with its own presence flag, independent of intid and intforeignid; nothing in
        ''' the class keeps these three consistent with one another.
        ''' </summary>
        Private integrationidField As Integer
        
        Private integrationidFieldSpecified As Boolean
        
        ''' <summary>
        ''' Unlike the Integer ids, this is a String, so it has no Specified flag and Nothing omits
        ''' it.
        ''' </summary>
        Private intforeignidField As String
        
        Private intidField As Integer
        
        Private intidFieldSpecified As Boolean
        
        ''' <summary>
        ''' Date with a presence flag; leaving intlastsyncdateSpecified False sends a missing date
        ''' as absent rather than as 1/1/0001.
        ''' </summary>
        Private intlastsyncdateField As Date
        
        Private intlastsyncdateFieldSpecified As Boolean
        
        Private nameField As String
        
        ''' <summary>
        ''' Free text like active; it is neither parsed nor limited to any values.
        ''' </summary>
        Private promoteField As String
        
        ''' <summary>
        ''' A Date rather than a byte array, written as date-time text only while timestampSpecified
        ''' is True.
        ''' </summary>
        Private timestampField As Date
        
        Private timestampFieldSpecified As Boolean
        
        ''' <summary>
        ''' Integer with a presence flag; 0 with the flag False means no updatedby element is
        ''' written.
        ''' </summary>
        Private updatedbyField As Integer
        
        Private updatedbyFieldSpecified As Boolean
        
        Private updateddateField As Date
        
        Private updateddateFieldSpecified As Boolean
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property uoms() As ewarebaselist
            Get
                Return Me.uomsField
            End Get
            Set
                ' Stores the list by reference. One ewarebaselist attached to several families is
                ' written once per family as an independent copy.
                Me.uomsField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property active() As String
            Get
                Return Me.activeField
            End Get
            Set
                Me.activeField = value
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
        Public Property defaultvalue() As String
            Get
                Return Me.defaultvalueField
            End Get
            Set
                Me.defaultvalueField = value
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
        Public Property familyid() As Integer
            Get
                Return Me.familyidField
            End Get
            Set
                Me.familyidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property familyidSpecified() As Boolean
            Get
                Return Me.familyidFieldSpecified
            End Get
            Set
                Me.familyidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property integrationid() As Integer
            Get
                Return Me.integrationidField
            End Get
            Set
                Me.integrationidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property integrationidSpecified() As Boolean
            Get
                Return Me.integrationidFieldSpecified
            End Get
            Set
                Me.integrationidFieldSpecified = value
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
        Public Property name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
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
                ' Raising this flag without setting updateddate sends Date.MinValue, 1/1/0001.
                Me.updateddateFieldSpecified = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class ewarebaselist
        
        ''' <summary>
        ''' Text naming the kind of the listed records; the serializer does not compare it with the
        ''' runtime types held in records, so a mismatch passes through unchanged.
        ''' </summary>
        Private entitynameField As String
        
        ''' <summary>
        ''' Typed as the abstract ewarebase, so each element is written with an xsi:type attribute
        ''' naming its concrete class. Storing an instance of a class missing from ewarebase's
        ''' XmlInclude list makes serialization throw InvalidOperationException.
        ''' </summary>
        Private recordsField() As ewarebase
        
        '''<remarks/>
        Public Property entityname() As String
            Get
                Return Me.entitynameField
            End Get
            Set
                Me.entitynameField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("records")>  _
        Public Property records() As ewarebase()
            Get
                Return Me.recordsField
            End Get
            Set
                ' The array may mix subtypes, for example one uom and one users entry; each is
                ' read back as its own class, chosen by its xsi:type attribute.
                Me.recordsField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class uom
        Inherits ewarebase
        
        ''' <summary>
        ''' Carries the same members as uomfamily except the nested uoms list, plus units and uomid.
        ''' The two classes share no base beyond ewarebase, so changes to the common members of one
        ''' are not picked up by the other.
        ''' </summary>
        Private activeField As String
        
        Private createdbyField As Integer
        
        Private createdbyFieldSpecified As Boolean
        
        Private createddateField As Date
        
        Private createddateFieldSpecified As Boolean
        
        Private defaultvalueField As String
        
        Private descriptionField As String
        
        ''' <summary>
        ''' Integer family id with a presence flag; nothing here checks it against any uomfamily's
        ''' familyid.
        ''' </summary>
        Private familyidField As Integer
        
        Private familyidFieldSpecified As Boolean
        
        Private integrationidField As Integer
        
        Private integrationidFieldSpecified As Boolean
        
        Private intforeignidField As String
        
        Private intidField As Integer
        
        Private intidFieldSpecified As Boolean
        
        Private intlastsyncdateField As Date
        
        Private intlastsyncdateFieldSpecified As Boolean
        
        Private nameField As String
        
        Private promoteField As String
        
        Private timestampField As Date
        
        Private timestampFieldSpecified As Boolean
        
        ''' <summary>
        ''' A Double written in XML Schema number form regardless of the current culture: 2.5 is
        ''' sent as 2.5 even where the local decimal separator is a comma. Omitted unless
        ''' unitsSpecified is True.
        ''' </summary>
        Private unitsField As Double
        
        ''' <summary>
        ''' While False, a units value of 0 is not sent; a real zero quantity has to be sent by
        ''' raising this flag explicitly.
        ''' </summary>
        Private unitsFieldSpecified As Boolean
        
        ''' <summary>
        ''' Integer id for this unit, separate from familyid and intid; with uomidSpecified False it
        ''' is left out even when it holds a non-zero value.
        ''' </summary>
        Private uomidField As Integer
        
        Private uomidFieldSpecified As Boolean
        
        Private updatedbyField As Integer
        
        Private updatedbyFieldSpecified As Boolean
        
        Private updateddateField As Date
        
        Private updateddateFieldSpecified As Boolean
        
        '''<remarks/>
        Public Property active() As String
            Get
                Return Me.activeField
            End Get
            Set
                Me.activeField = value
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
        Public Property defaultvalue() As String
            Get
                Return Me.defaultvalueField
            End Get
            Set
                Me.defaultvalueField = value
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
        Public Property familyid() As Integer
            Get
                Return Me.familyidField
            End Get
            Set
                Me.familyidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property familyidSpecified() As Boolean
            Get
                Return Me.familyidFieldSpecified
            End Get
            Set
                Me.familyidFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property integrationid() As Integer
            Get
                Return Me.integrationidField
            End Get
            Set
                Me.integrationidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property integrationidSpecified() As Boolean
            Get
                Return Me.integrationidFieldSpecified
            End Get
            Set
                Me.integrationidFieldSpecified = value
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
        Public Property name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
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
        Public Property units() As Double
            Get
                Return Me.unitsField
            End Get
            Set
                ' No range check: negative values, zero, NaN and infinities are all stored, and
                ' the serializer writes NaN and the infinities as NaN, INF and -INF.
                Me.unitsField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property unitsSpecified() As Boolean
            Get
                Return Me.unitsFieldSpecified
            End Get
            Set
                Me.unitsFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property uomid() As Integer
            Get
                Return Me.uomidField
            End Get
            Set
                Me.uomidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property uomidSpecified() As Boolean
            Get
                Return Me.uomidFieldSpecified
            End Get
            Set
                Me.uomidFieldSpecified = value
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
                ' Plain assignment with no link to timestamp or updatedby; each of these has to be
                ' set, with its Specified flag, on its own.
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
                ' The last of the presence flags; as with the others, setting it is independent of
                ' assigning updateddate.
                Me.updateddateFieldSpecified = value
            End Set
        End Property
    End Class
    
End Namespace
