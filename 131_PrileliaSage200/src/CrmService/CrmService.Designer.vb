Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


Namespace CrmService
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class quoteitems
        Inherits ewarebase
        
        Private createdbyField As Integer
        
        Private createdbyFieldSpecified As Boolean
        
        Private createddateField As Date
        
        Private createddateFieldSpecified As Boolean
        
        Private descriptionField As String
        
        Private discountField As Double
        
        Private discountFieldSpecified As Boolean
        
        Private discountrateField As Double
        
        Private discountrateFieldSpecified As Boolean
        
        Private discountsumField As Double
        
        Private discountsumFieldSpecified As Boolean
        
        Private donotrepriceField As String
        
        Private erplocationField As String
        
        Private intforeignidField As String
        
        Private intidField As Integer
        
        Private intidFieldSpecified As Boolean
        
        Private intlastsyncdateField As Date
        
        Private intlastsyncdateFieldSpecified As Boolean
        
        Private lineitemidField As Integer
        
        Private lineitemidFieldSpecified As Boolean
        
        Private linenumberField As Integer
        
        Private linenumberFieldSpecified As Boolean
        
        Private linetypeField As String
        
        Private listpriceField As Double
        
        Private listpriceFieldSpecified As Boolean
        
        Private orderquoteidField As Integer
        
        Private orderquoteidFieldSpecified As Boolean
        
        Private productfamilyidField As Integer
        
        Private productfamilyidFieldSpecified As Boolean
        
        Private productidField As Integer
        
        Private productidFieldSpecified As Boolean
        
        Private promoteField As String
        
        Private quantityField As Double
        
        Private quantityFieldSpecified As Boolean
        
        Private quotedpriceField As Double
        
        Private quotedpriceFieldSpecified As Boolean
        
        Private quotedpricetotalField As Double
        
        Private quotedpricetotalFieldSpecified As Boolean
        
        Private repricingstatusField As String
        
        Private sellingpriceunitidField As Integer
        
        Private sellingpriceunitidFieldSpecified As Boolean
        
        Private synchmessageField As String
        
        Private taxField As Double
        
        Private taxFieldSpecified As Boolean
        
        Private tax_cidField As Integer
        
        Private tax_cidFieldSpecified As Boolean
        
        Private taxcodeField As String
        
        Private taxrateField As Double
        
        Private taxrateFieldSpecified As Boolean
        
        Private taxrateidField As Integer
        
        Private taxrateidFieldSpecified As Boolean
        
        Private timestampField As Date
        
        Private timestampFieldSpecified As Boolean
        
        Private uomidField As String
        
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
        
        Public Property description() As String
            Get
                Return Me.descriptionField
            End Get
            Set
                Me.descriptionField = value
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
        
        Public Property discountrate() As Double
            Get
                Return Me.discountrateField
            End Get
            Set
                Me.discountrateField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property discountrateSpecified() As Boolean
            Get
                Return Me.discountrateFieldSpecified
            End Get
            Set
                Me.discountrateFieldSpecified = value
            End Set
        End Property
        
        Public Property discountsum() As Double
            Get
                Return Me.discountsumField
            End Get
            Set
                Me.discountsumField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property discountsumSpecified() As Boolean
            Get
                Return Me.discountsumFieldSpecified
            End Get
            Set
                Me.discountsumFieldSpecified = value
            End Set
        End Property
        
        Public Property donotreprice() As String
            Get
                Return Me.donotrepriceField
            End Get
            Set
                Me.donotrepriceField = value
            End Set
        End Property
        
        Public Property erplocation() As String
            Get
                Return Me.erplocationField
            End Get
            Set
                Me.erplocationField = value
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
        
        Public Property lineitemid() As Integer
            Get
                Return Me.lineitemidField
            End Get
            Set
                Me.lineitemidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property lineitemidSpecified() As Boolean
            Get
                Return Me.lineitemidFieldSpecified
            End Get
            Set
                Me.lineitemidFieldSpecified = value
            End Set
        End Property
        
        Public Property linenumber() As Integer
            Get
                Return Me.linenumberField
            End Get
            Set
                Me.linenumberField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property linenumberSpecified() As Boolean
            Get
                Return Me.linenumberFieldSpecified
            End Get
            Set
                Me.linenumberFieldSpecified = value
            End Set
        End Property
        
        Public Property linetype() As String
            Get
                Return Me.linetypeField
            End Get
            Set
                Me.linetypeField = value
            End Set
        End Property
        
        Public Property listprice() As Double
            Get
                Return Me.listpriceField
            End Get
            Set
                Me.listpriceField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property listpriceSpecified() As Boolean
            Get
                Return Me.listpriceFieldSpecified
            End Get
            Set
                Me.listpriceFieldSpecified = value
            End Set
        End Property
        
        Public Property orderquoteid() As Integer
            Get
                Return Me.orderquoteidField
            End Get
            Set
                Me.orderquoteidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property orderquoteidSpecified() As Boolean
            Get
                Return Me.orderquoteidFieldSpecified
            End Get
            Set
                Me.orderquoteidFieldSpecified = value
            End Set
        End Property
        
        Public Property productfamilyid() As Integer
            Get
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
        
        Public Property promote() As String
            Get
                Return Me.promoteField
            End Get
            Set
                Me.promoteField = value
            End Set
        End Property
        
        Public Property quantity() As Double
            Get
                Return Me.quantityField
            End Get
            Set
                Me.quantityField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property quantitySpecified() As Boolean
            Get
                Return Me.quantityFieldSpecified
            End Get
            Set
                Me.quantityFieldSpecified = value
            End Set
        End Property
        
        Public Property quotedprice() As Double
            Get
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
        
        Public Property quotedpricetotal() As Double
            Get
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
        
        Public Property repricingstatus() As String
            Get
                Return Me.repricingstatusField
            End Get
            Set
                Me.repricingstatusField = value
            End Set
        End Property
        
        Public Property sellingpriceunitid() As Integer
            Get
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
                Return Me.synchmessageField
            End Get
            Set
                Me.synchmessageField = value
            End Set
        End Property
        
        Public Property tax() As Double
            Get
                Return Me.taxField
            End Get
            Set
                Me.taxField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property taxSpecified() As Boolean
            Get
                Return Me.taxFieldSpecified
            End Get
            Set
                Me.taxFieldSpecified = value
            End Set
        End Property
        
        Public Property tax_cid() As Integer
            Get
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
        
        Public Property taxcode() As String
            Get
                Return Me.taxcodeField
            End Get
            Set
                Me.taxcodeField = value
            End Set
        End Property
        
        Public Property taxrate() As Double
            Get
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
        
        Public Property uomid() As String
            Get
                Return Me.uomidField
            End Get
            Set
                Me.uomidField = value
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
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class productfamily
        Inherits ewarebase
        
        Private activeField As String
        
        Private createdbyField As Integer
        
        Private createdbyFieldSpecified As Boolean
        
        Private createddateField As Date
        
        Private createddateFieldSpecified As Boolean
        
        Private descriptionField As String
        
        Private idField As Integer
        
        Private idFieldSpecified As Boolean
        
        Private integrationidField As Integer
        
        Private integrationidFieldSpecified As Boolean
        
        Private intforeignidField As String
        
        Private intidField As Integer
        
        Private intidFieldSpecified As Boolean
        
        Private intlastsyncdateField As Date
        
        Private intlastsyncdateFieldSpecified As Boolean
        
        Private nameField As String
        
        Private productfamilyidField As Integer
        
        Private productfamilyidFieldSpecified As Boolean
        
        Private promoteField As String
        
        Private timestampField As Date
        
        Private timestampFieldSpecified As Boolean
        
        Private updatedbyField As Integer
        
        Private updatedbyFieldSpecified As Boolean
        
        Private updateddateField As Date
        
        Private updateddateFieldSpecified As Boolean
        
        Public Property active() As String
            Get
                Return Me.activeField
            End Get
            Set
                Me.activeField = value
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
        
        Public Property description() As String
            Get
                Return Me.descriptionField
            End Get
            Set
                Me.descriptionField = value
            End Set
        End Property
        
        Public Property id() As Integer
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property idSpecified() As Boolean
            Get
                Return Me.idFieldSpecified
            End Get
            Set
                Me.idFieldSpecified = value
            End Set
        End Property
        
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
        
        Public Property intforeignid() As String
            Get
                Return Me.intforeignidField
            End Get
            Set
                Me.intforeignidField = value
            End Set
        End Property
        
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
        
        Public Property name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        Public Property productfamilyid() As Integer
            Get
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
        
        Public Property promote() As String
            Get
                Return Me.promoteField
            End Get
            Set
                Me.promoteField = value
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
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class pricinglist
        Inherits ewarebase
        
        Private activeField As String
        
        Private createdbyField As Integer
        
        Private createdbyFieldSpecified As Boolean
        
        Private createddateField As Date
        
        Private createddateFieldSpecified As Boolean
        
        Private defaultvalueField As String
        
        Private descriptionField As String
        
        Private erpdefaultvalueField As String
        
        Private integrationidField As Integer
        
        Private integrationidFieldSpecified As Boolean
        
        Private intforeignidField As String
        
        Private intidField As Integer
        
        Private intidFieldSpecified As Boolean
        
        Private intlastsyncdateField As Date
        
        Private intlastsyncdateFieldSpecified As Boolean
        
        Private nameField As String
        
        Private pricinglistidField As Integer
        
        Private pricinglistidFieldSpecified As Boolean
        
        Private promoteField As String
        
        Private timestampField As Date
        
        Private timestampFieldSpecified As Boolean
        
        Private updatedbyField As Integer
        
        Private updatedbyFieldSpecified As Boolean
        
        Private updateddateField As Date
        
        Private updateddateFieldSpecified As Boolean
        
        Public Property active() As String
            Get
                Return Me.activeField
            End Get
            Set
                Me.activeField = value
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
        
        Public Property defaultvalue() As String
            Get
                Return Me.defaultvalueField
            End Get
            Set
                Me.defaultvalueField = value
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
        
        Public Property erpdefaultvalue() As String
            Get
                Return Me.erpdefaultvalueField
            End Get
            Set
                Me.erpdefaultvalueField = value
            End Set
        End Property
        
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
        
        Public Property intforeignid() As String
            Get
                Return Me.intforeignidField
            End Get
            Set
                Me.intforeignidField = value
            End Set
        End Property
        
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
        
        Public Property name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        Public Property pricinglistid() As Integer
            Get
                Return Me.pricinglistidField
            End Get
            Set
                Me.pricinglistidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property pricinglistidSpecified() As Boolean
            Get
                Return Me.pricinglistidFieldSpecified
            End Get
            Set
                Me.pricinglistidFieldSpecified = value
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
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class pricing
        Inherits ewarebase
        
        Private pricingfamilynameField As String
        
        Private uomnameField As String
        
        Private activeField As String
        
        Private createdbyField As Integer
        
        Private createdbyFieldSpecified As Boolean
        
        Private createddateField As Date
        
        Private createddateFieldSpecified As Boolean
        
        Private intforeignidField As String
        
        Private intidField As Integer
        
        Private intidFieldSpecified As Boolean
        
        Private intlastsyncdateField As Date
        
        Private intlastsyncdateFieldSpecified As Boolean
        
        Private priceField As Double
        
        Private priceFieldSpecified As Boolean
        
        Private price_cidField As Integer
        
        Private price_cidFieldSpecified As Boolean
        
        Private pricingidField As Integer
        
        Private pricingidFieldSpecified As Boolean
        
        Private pricinglistidField As Integer
        
        Private pricinglistidFieldSpecified As Boolean
        
        Private productidField As Integer
        
        Private productidFieldSpecified As Boolean
        
        Private promoteField As String
        
        Private timestampField As Date
        
        Private timestampFieldSpecified As Boolean
        
        Private uomidField As Integer
        
        Private uomidFieldSpecified As Boolean
        
        Private updatedbyField As Integer
        
        Private updatedbyFieldSpecified As Boolean
        
        Private updateddateField As Date
        
        Private updateddateFieldSpecified As Boolean
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>  _
        Public Property pricingfamilyname() As String
            Get
                Return Me.pricingfamilynameField
            End Get
            Set
                Me.pricingfamilynameField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>  _
        Public Property uomname() As String
            Get
                Return Me.uomnameField
            End Get
            Set
                Me.uomnameField = value
            End Set
        End Property
        
        Public Property active() As String
            Get
                Return Me.activeField
            End Get
            Set
                Me.activeField = value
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
        
        Public Property intforeignid() As String
            Get
                Return Me.intforeignidField
            End Get
            Set
                Me.intforeignidField = value
            End Set
        End Property
        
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
        
        Public Property price() As Double
            Get
                Return Me.priceField
            End Get
            Set
                Me.priceField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property priceSpecified() As Boolean
            Get
                Return Me.priceFieldSpecified
            End Get
            Set
                Me.priceFieldSpecified = value
            End Set
        End Property
        
        Public Property price_cid() As Integer
            Get
                Return Me.price_cidField
            End Get
            Set
                Me.price_cidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property price_cidSpecified() As Boolean
            Get
                Return Me.price_cidFieldSpecified
            End Get
            Set
                Me.price_cidFieldSpecified = value
            End Set
        End Property
        
        Public Property pricingid() As Integer
            Get
                Return Me.pricingidField
            End Get
            Set
                Me.pricingidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property pricingidSpecified() As Boolean
            Get
                Return Me.pricingidFieldSpecified
            End Get
            Set
                Me.pricingidFieldSpecified = value
            End Set
        End Property
        
        Public Property pricinglistid() As Integer
            Get
                Return Me.pricinglistidField
            End Get
            Set
                Me.pricinglistidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property pricinglistidSpecified() As Boolean
            Get
                Return Me.pricinglistidFieldSpecified
            End Get
            Set
                Me.pricinglistidFieldSpecified = value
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
        
        Public Property promote() As String
            Get
                Return Me.promoteField
            End Get
            Set
                Me.promoteField = value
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
        
        Public Property uomid() As Integer
            Get
                Return Me.uomidField
            End Get
            Set
                Me.uomidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property uomidSpecified() As Boolean
            Get
                Return Me.uomidFieldSpecified
            End Get
            Set
                Me.uomidFieldSpecified = value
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
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Class phone
        Inherits ewarebase
        
        Private typeField As String
        
        Private areacodeField As String
        
        Private channelidField As Integer
        
        Private channelidFieldSpecified As Boolean
        
        Private countrycodeField As String
        
        Private createdbyField As Integer
        
        Private createdbyFieldSpecified As Boolean
        
        Private createddateField As Date
        
        Private createddateFieldSpecified As Boolean
        
        Private intforeignidField As String
        
        Private intidField As Integer
        
        Private intidFieldSpecified As Boolean
        
        Private intlastsyncdateField As Date
        
        Private intlastsyncdateFieldSpecified As Boolean
        
        Private numberField As String
        
        Private phoneidField As Integer
        
        Private phoneidFieldSpecified As Boolean
        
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
        
        Public Property areacode() As String
            Get
                Return Me.areacodeField
            End Get
            Set
                Me.areacodeField = value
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
        
        Public Property countrycode() As String
            Get
                Return Me.countrycodeField
            End Get
            Set
                Me.countrycodeField = value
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
        
        Public Property intforeignid() As String
            Get
                Return Me.intforeignidField
            End Get
            Set
                Me.intforeignidField = value
            End Set
        End Property
        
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
        
        Public Property number() As String
            Get
                Return Me.numberField
            End Get
            Set
                Me.numberField = value
            End Set
        End Property
        
        Public Property phoneid() As Integer
            Get
                Return Me.phoneidField
            End Get
            Set
                Me.phoneidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property phoneidSpecified() As Boolean
            Get
                Return Me.phoneidFieldSpecified
            End Get
            Set
                Me.phoneidFieldSpecified = value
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
    
End Namespace
