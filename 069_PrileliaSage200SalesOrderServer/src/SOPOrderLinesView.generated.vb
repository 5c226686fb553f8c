Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports Sage.ObjectStore
Imports Sage.ObjectStore.Builder

Namespace Prilelia.Sage200.SalesOrder.Server
''' <summary>
''' ObjectStore mapping of the SOPOrderLinesView view. Each property wraps a Field, and its
''' attribute gives the column's type, size and nullability.
''' </summary>
<PersistentObjectAttribute(TableName := "SOPOrderLinesView", Name := "SOPOrderLinesView")> _
Public Class PersistentSOPOrderLinesView
    Inherits PersistentObject

    ''' <summary>
    ''' Parameterless constructor, used when the collection creates its owner.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Passes the connection data and metadata type straight to the base and does no work of its
    ''' own. The collection's Owner getter below never uses this overload, only the parameterless
    ''' one.
    ''' </summary>
    Public Sub New(ByVal connectionData As ConnectionData, ByVal metaDataType As Type)
        MyBase.New(connectionData, metaDataType)
    End Sub

    ''' <summary>
    ''' The property name drops the ID suffix; ColumnName maps it to mmssool_SOPOrderReturnID. The
    ''' column is not nullable.
    ''' </summary>
    Public Const FIELD_MMSSOOL_SOPORDERRETURN As String = "mmssool_SOPOrderReturn"
    ''' <summary>
    ''' Every getter and setter in this class reads its Field with no Nothing check, so each Field
    ''' must hold an instance before any property is read or written. Each FIELD_ constant equals
    ''' the property name, not the column name. Here the constant is "mmssool_SOPOrderReturn" while
    ''' the column is "mmssool_SOPOrderReturnID", so a look-up by column name must use the
    ''' attribute's ColumnName.
    ''' </summary>
    Protected _mmssool_SOPOrderReturn As Field
    ''' <summary>
    ''' Hidden stops the Windows Forms designer from writing this property into generated designer
    ''' code, and every property here carries it. Precision 19 is the digit count of Int64.MaxValue,
    ''' 9223372036854775807, so the declared width covers every Int64.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <MetaDataFieldAttribute(ColumnName := "mmssool_SOPOrderReturnID", DbType := DbType.Int64, _
        Precision := 19, Scale := 0, FormatScale := 0)> _
    Public Overridable Property mmssool_SOPOrderReturn As Int64
        Get
            Return _mmssool_SOPOrderReturn.GetInt64
        End Get
        Set(ByVal Value As Int64)
            _mmssool_SOPOrderReturn.Value = Value
        End Set
    End Property
    ''' <summary>
    ''' The column is nullable, but the property is a plain Int32, so a null cannot be told apart
    ''' from a value here.
    ''' </summary>
    Public Const FIELD_MMSSOOL_PRINTSEQUENCENUMBER As String = "mmssool_PrintSequenceNumber"
    Protected _mmssool_PrintSequenceNumber As Field
    ''' <summary>
    ''' Precision 10 matches the ten digits of Int32.MaxValue, 2147483647.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <MetaDataFieldAttribute(IsNullable := True, DbType := DbType.Int32, _
        Precision := 10, Scale := 0, FormatScale := 0)> _
    Public Overridable Property mmssool_PrintSequenceNumber As Int32
        Get
            Return _mmssool_PrintSequenceNumber.GetInt32
        End Get
        Set(ByVal Value As Int32)
            _mmssool_PrintSequenceNumber.Value = Value
        End Set
    End Property
    ''' <summary>
    ''' Nullable ANSI text, at most 30 characters.
    ''' </summary>
    Public Const FIELD_MMSSOOL_ITEMCODE As String = "mmssool_ItemCode"
    Protected _mmssool_ItemCode As Field
    ''' <summary>
    ''' AnsiString is the non-Unicode string type, so characters outside the database code page may
    ''' not round-trip. For this type the Precision value carries the length, not a numeric
    ''' precision.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <MetaDataFieldAttribute(IsNullable := True, DbType := DbType.AnsiString, _
        Precision := 30)> _
    Public Overridable Property mmssool_ItemCode As String
        Get
            ' The string comes back as GetString supplies it. No trimming or null conversion
            ' happens in this property.
            Return _mmssool_ItemCode.GetString
        End Get
        Set(ByVal Value As String)
            _mmssool_ItemCode.Value = Value
        End Set
    End Property
    ''' <summary>
    ''' Not nullable. Its length is Int32.MaxValue, unlike the 30-character item code.
    ''' </summary>
    Public Const FIELD_MMSSOOL_ITEMDESCRIPTION As String = "mmssool_ItemDescription"
    Protected _mmssool_ItemDescription As Field
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <MetaDataFieldAttribute(DbType := DbType.AnsiString, Precision := 2147483647)> _
    Public Overridable Property mmssool_ItemDescription As String
        Get
            Return _mmssool_ItemDescription.GetString
        End Get
        Set(ByVal Value As String)
            _mmssool_ItemDescription.Value = Value
        End Set
    End Property
    ''' <summary>
    ''' Quantities, price, discount, totals and tax rate are all nullable Doubles declared with
    ''' precision 15 and scale 0.
    ''' </summary>
    Public Const FIELD_MMSSOOL_LINEQUANTITY As String = "mmssool_LineQuantity"
    ''' <summary>
    ''' The property type is Double, so a sum such as 0.1 + 0.2 is a binary approximation. Scale 0
    ''' is declared metadata only, because the getter and setter do no rounding.
    ''' </summary>
    Protected _mmssool_LineQuantity As Field
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <MetaDataFieldAttribute(IsNullable := True, DbType := DbType.[Double], Precision := 15, Scale := 0, _
        FormatScale := 0)> _
    Public Overridable Property mmssool_LineQuantity As [Double]
        Get
            Return _mmssool_LineQuantity.GetDouble
        End Get
        Set(ByVal Value As [Double])
            _mmssool_LineQuantity.Value = Value
        End Set
    End Property
    ''' <summary>
    ''' Each property reads and writes only its own Field. Setting price, discount or quantity
    ''' therefore does not recompute mmssool_LineTotalValue or mmssool_LineTaxValue.
    ''' </summary>
    Public Const FIELD_MMSSOOL_UNITSELLINGPRICE As String = "mmssool_UnitSellingPrice"
    Protected _mmssool_UnitSellingPrice As Field
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <MetaDataFieldAttribute(IsNullable := True, DbType := DbType.[Double], Precision := 15, Scale := 0, _
        FormatScale := 0)> _
    Public Overridable Property mmssool_UnitSellingPrice As [Double]
        Get
            Return _mmssool_UnitSellingPrice.GetDouble
        End Get
        Set(ByVal Value As [Double])
            _mmssool_UnitSellingPrice.Value = Value
        End Set
    End Property
    ''' <summary>
    ''' The value is stored as given, with no check that it lies between 0 and 100.
    ''' </summary>
    Public Const FIELD_MMSSOOL_UNITDISCOUNTPERCENT As String = "mmssool_UnitDiscountPercent"
    Protected _mmssool_UnitDiscountPercent As Field
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <MetaDataFieldAttribute(IsNullable := True, DbType := DbType.[Double], Precision := 15, Scale := 0, _
        FormatScale := 0)> _
    Public Overridable Property mmssool_UnitDiscountPercent As [Double]
        Get
            Return _mmssool_UnitDiscountPercent.GetDouble
        End Get
        Set(ByVal Value As [Double])
            _mmssool_UnitDiscountPercent.Value = Value
        End Set
    End Property
    Public Const FIELD_MMSSOOL_LINETOTALVALUE As String = "mmssool_LineTotalValue"
    Protected _mmssool_LineTotalValue As Field
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <MetaDataFieldAttribute(IsNullable := True, DbType := DbType.[Double], Precision := 15, Scale := 0, _
        FormatScale := 0)> _
    Public Overridable Property mmssool_LineTotalValue As [Double]
        Get
            Return _mmssool_LineTotalValue.GetDouble
        End Get
        Set(ByVal Value As [Double])
            _mmssool_LineTotalValue.Value = Value
        End Set
    End Property
    Public Const FIELD_MMSSOOL_LINETAXVALUE As String = "mmssool_LineTaxValue"
    Protected _mmssool_LineTaxValue As Field
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <MetaDataFieldAttribute(IsNullable := True, DbType := DbType.[Double], Precision := 15, Scale := 0, _
        FormatScale := 0)> _
    Public Overridable Property mmssool_LineTaxValue As [Double]
        Get
            Return _mmssool_LineTaxValue.GetDouble
        End Get
        Set(ByVal Value As [Double])
            _mmssool_LineTaxValue.Value = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored as given, like the discount. Nothing in this class applies the rate to
    ''' mmssool_LineTaxValue.
    ''' </summary>
    Public Const FIELD_MMSSOOL_TAXRATE As String = "mmssool_TaxRate"
    Protected _mmssool_TaxRate As Field
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <MetaDataFieldAttribute(IsNullable := True, DbType := DbType.[Double], Precision := 15, Scale := 0, _
        FormatScale := 0)> _
    Public Overridable Property mmssool_TaxRate As [Double]
        Get
            Return _mmssool_TaxRate.GetDouble
        End Get
        Set(ByVal Value As [Double])
            _mmssool_TaxRate.Value = Value
        End Set
    End Property
    ''' <summary>
    ''' A required Int16, so values stay within -32768 to 32767.
    ''' </summary>
    Public Const FIELD_MMSSOOL_CODE As String = "mmssool_Code"
    Protected _mmssool_Code As Field
    ''' <summary>
    ''' Precision 5 matches the five digits of Int16.MaxValue, 32767. Under Option Strict On a
    ''' caller holding an Integer must convert it explicitly. For example, CShort(40000) throws an
    ''' OverflowException before the setter is reached.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <MetaDataFieldAttribute(DbType := DbType.Int16, Precision := 5, Scale := 0, FormatScale := 0)> _
    Public Overridable Property mmssool_Code As Int16
        Get
            Return _mmssool_Code.GetInt16
        End Get
        Set(ByVal Value As Int16)
            _mmssool_Code.Value = Value
        End Set
    End Property
    ''' <summary>
    ''' Required ANSI text of up to 20 characters.
    ''' </summary>
    Public Const FIELD_MMSSOOL_DOCUMENTNO As String = "mmssool_DocumentNo"
    ''' <summary>
    ''' Both the 20-character limit and the non-null rule live only in the attribute. The setter
    ''' passes any string through to the Field unchanged.
    ''' </summary>
    Protected _mmssool_DocumentNo As Field
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <MetaDataFieldAttribute(DbType := DbType.AnsiString, Precision := 20)> _
    Public Overridable Property mmssool_DocumentNo As String
        Get
            Return _mmssool_DocumentNo.GetString
        End Get
        Set(ByVal Value As String)
            _mmssool_DocumentNo.Value = Value
        End Set
    End Property
    ''' <summary>
    ''' The allocated, despatch/receipt and invoice/credit quantities are separate nullable Doubles.
    ''' Nothing here ties them to mmssool_LineQuantity or to one another.
    ''' </summary>
    Public Const FIELD_MMSSOOL_ALLOCATEDQUANTITY As String = "mmssool_AllocatedQuantity"
    Protected _mmssool_AllocatedQuantity As Field
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <MetaDataFieldAttribute(IsNullable := True, DbType := DbType.[Double], Precision := 15, Scale := 0, _
        FormatScale := 0)> _
    Public Overridable Property mmssool_AllocatedQuantity As [Double]
        Get
            Return _mmssool_AllocatedQuantity.GetDouble
        End Get
        Set(ByVal Value As [Double])
            _mmssool_AllocatedQuantity.Value = Value
        End Set
    End Property
    Public Const FIELD_MMSSOOL_DESPATCHRECEIPTQUANTITY As String = "mmssool_DespatchReceiptQuantity"
    Protected _mmssool_DespatchReceiptQuantity As Field
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <MetaDataFieldAttribute(IsNullable := True, DbType := DbType.[Double], Precision := 15, Scale := 0, _
        FormatScale := 0)> _
    Public Overridable Property mmssool_DespatchReceiptQuantity As [Double]
        Get
            Return _mmssool_DespatchReceiptQuantity.GetDouble
        End Get
        Set(ByVal Value As [Double])
            _mmssool_DespatchReceiptQuantity.Value = Value
        End Set
    End Property
    Public Const FIELD_MMSSOOL_INVOICECREDITQUANTITY As String = "mmssool_InvoiceCreditQuantity"
    Protected _mmssool_InvoiceCreditQuantity As Field
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <MetaDataFieldAttribute(IsNullable := True, DbType := DbType.[Double], Precision := 15, Scale := 0, _
        FormatScale := 0)> _
    Public Overridable Property mmssool_InvoiceCreditQuantity As [Double]
        Get
            Return _mmssool_InvoiceCreditQuantity.GetDouble
        End Get
        Set(ByVal Value As [Double])
            _mmssool_InvoiceCreditQuantity.Value = Value
        End Set
    End Property
    ''' <summary>
    ''' Maps to mmssool_POPOrderReturnLineID. Nullable, unlike the return ID above.
    ''' </summary>
    Public Const FIELD_MMSSOOL_POPORDERRETURNLINE As String = "mmssool_POPOrderReturnLine"
    ''' <summary>
    ''' Precision 19 again covers the whole Int64 range. As with mmssool_PrintSequenceNumber, a null
    ''' in this nullable column cannot be told apart from a value through the plain Int64 property.
    ''' </summary>
    Protected _mmssool_POPOrderReturnLine As Field
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <MetaDataFieldAttribute(ColumnName := "mmssool_POPOrderReturnLineID", IsNullable := True, DbType := DbType.Int64, _
        Precision := 19, Scale := 0, FormatScale := 0)> _
    Public Overridable Property mmssool_POPOrderReturnLine As Int64
        Get
            Return _mmssool_POPOrderReturnLine.GetInt64
        End Get
        Set(ByVal Value As Int64)
            _mmssool_POPOrderReturnLine.Value = Value
        End Set
    End Property
    ''' <summary>
    ''' Held as required 3-character text, not as an ID column.
    ''' </summary>
    Public Const FIELD_MMSSOOL_POPORDER As String = "mmssool_POPOrder"
    ''' <summary>
    ''' The three-character width is declared only in the attribute. The setter passes a longer
    ''' string through unchanged.
    ''' </summary>
    Protected _mmssool_POPOrder As Field
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <MetaDataFieldAttribute(DbType := DbType.AnsiString, Precision := 3)> _
    Public Overridable Property mmssool_POPOrder As String
        Get
            Return _mmssool_POPOrder.GetString
        End Get
        Set(ByVal Value As String)
            _mmssool_POPOrder.Value = Value
        End Set
    End Property
    ''' <summary>
    ''' Required 3-character text.
    ''' </summary>
    Public Const FIELD_MMSSOOL_COMPLETE As String = "mmssool_Complete"
    ''' <summary>
    ''' The same rule applies here: the setter checks neither the three-character width nor the
    ''' non-null rule.
    ''' </summary>
    Protected _mmssool_Complete As Field
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <MetaDataFieldAttribute(DbType := DbType.AnsiString, Precision := 3)> _
    Public Overridable Property mmssool_Complete As String
        Get
            Return _mmssool_Complete.GetString
        End Get
        Set(ByVal Value As String)
            _mmssool_Complete.Value = Value
        End Set
    End Property
    ''' <summary>
    ''' Maps to mmssool_LineTypeID. It is required.
    ''' </summary>
    Public Const FIELD_MMSSOOL_LINETYPE As String = "mmssool_LineType"
    ''' <summary>
    ''' The constant "mmssool_LineType" drops the ID suffix that the column name mmssool_LineTypeID
    ''' keeps. Look-ups by field name and by column name therefore use different strings.
    ''' </summary>
    Protected _mmssool_LineType As Field
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <MetaDataFieldAttribute(ColumnName := "mmssool_LineTypeID", DbType := DbType.Int64, _
        Precision := 19, Scale := 0, FormatScale := 0)> _
    Public Overridable Property mmssool_LineType As Int64
        Get
            Return _mmssool_LineType.GetInt64
        End Get
        Set(ByVal Value As Int64)
            _mmssool_LineType.Value = Value
        End Set
    End Property
End Class

''' <summary>
''' Collection whose items are read back as PersistentSOPOrderLinesView.
''' </summary>
Public Class PersistentSOPOrderLinesViews
    Inherits PersistentObjectCollection

    ''' <summary>
    ''' Adds nothing to the base constructor. The element type is fixed later, when Owner is first
    ''' read.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Uses the parameterless base constructor, then adds itself to the container.
    ''' </summary>
    Public Sub New(ByVal container As IContainer)
        ' If the container is Nothing, the Add call below throws a NullReferenceException after
        ' the base constructor has run, and the caller gets no instance.
        MyBase.New()
        ' Disposing the container later disposes this collection too, as IContainer does for each
        ' component it holds.
        container.Add(Me)
    End Sub

    ''' <summary>
    ''' Casts on read, so an element of another type throws here.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overridable Shadows Property Item(ByVal index As Int32) As PersistentSOPOrderLinesView
        Get
            ' Because Item is Shadows, code holding a base-typed reference reaches the base Item
            ' and gets no cast. Only references typed as this class get the view type. A Nothing
            ' element casts to Nothing without error.
            Return CType(MyBase.Item(index), PersistentSOPOrderLinesView)
        End Get
        Set(ByVal Value As PersistentSOPOrderLinesView)
            ' No cast is needed here. The assignment compiles under Option Strict On, so the view
            ' type widens to whatever the base Item accepts.
            MyBase.Item(index) = Value
        End Set
    End Property
    ''' <summary>
    ''' The query owner is created on the first read as an empty view object, which fixes the
    ''' element type. Setting it always throws.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overrides Property Owner() As PersistentObject
        Get
            ' The owner is kept on Query rather than in a field of this class. Every later read
            ' then returns the same instance created on the first read.
            If Query.Owner Is Nothing Then
                Query.Owner = New PersistentSOPOrderLinesView
            End If
            Return Query.Owner
        End Get
        Set(ByVal Value As PersistentObject)
            ' Rejecting every new value, even one of the same type, keeps the instance made by the
            ' getter as the only owner this property returns.
            Throw New ArgumentException("You are not allowed to change the Owner property of a collection")
        End Set
    End Property
    ''' <summary>
    ''' Casts the base First result to the view type.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overridable Shadows ReadOnly Property First As PersistentSOPOrderLinesView
        Get
            ' When the base returns Nothing, for example on an empty collection, CType passes
            ' Nothing through. Callers must test for Nothing, since no exception is raised.
            Return CType(MyBase.First, PersistentSOPOrderLinesView)
        End Get
    End Property
End Class
End Namespace
