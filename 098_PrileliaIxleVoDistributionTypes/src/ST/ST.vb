' Declares data carriers for stock settings keyed by warehouse and product: analysis codes and
' tolerances, an expense code, twelve lines of descriptive text, two unit-conversion records that
' share most fields, and a unit definition. Each property stores and returns its backing field
' with no validation, defaults or cross-field checks. Only StockxpgDTO and SttechDTO carry
' DataContract, so only they follow opt-in DataMember serialization; the other classes are plain
' objects. STUnitPDTO repeats the conversion fields of STUnitCDTO and adds warehouse, product and
' AltUnit. Because one pair of property names differs between the two, any copying between them
' has to be mapped explicitly rather than by matching names.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes

Namespace ST

    ''' <summary>
    ''' StockxpgDTO inherits MainBusinessDTO. Warehouse, Product and ConsumerUnit are serialized but
    ''' untagged, while the five analysis and tolerance values each carry a DTOField label.
    ''' </summary>
    <DataContract()> _
    Public Class StockxpgDTO
        Inherits MainBusinessDTO

#Region "Class Attributes"
        Private _Warehouse As String

        Private _Product As String

        Private _AnalysisD As String

        Private _AnalysisE As String

        Private _AnalysisF As String

        Private _CallOffQtyTol As String

        Private _DeliveryQtyTol As String

        Private _ConsumerUnit As String

#End Region

#Region "Class Properties"
        <DataMember()> _
        Public Property Warehouse() As String
            Get
                Return _Warehouse
            End Get
            Set(ByVal value As String)
                _Warehouse = value
            End Set
        End Property
        <DataMember()> _
        Public Property Product() As String
            Get
                Return _Product
            End Get
            Set(ByVal value As String)
                _Product = value
            End Set
        End Property
        <DataMember()> _
        <DTOField("Product Group D (DA0512)")> _
        Public Property AnalysisD() As String
            Get
                Return _AnalysisD
            End Get
            Set(ByVal value As String)
                _AnalysisD = value
            End Set
        End Property
        <DataMember()> _
        <DTOField("Product Group E (DA0512)")> _
        Public Property AnalysisE() As String
            Get
                Return _AnalysisE
            End Get
            Set(ByVal value As String)
                _AnalysisE = value
            End Set
        End Property
        <DataMember()> _
        <DTOField("Product Group F (DA0512)")> _
        Public Property AnalysisF() As String
            Get
                Return _AnalysisF
            End Get
            Set(ByVal value As String)
                _AnalysisF = value
            End Set
        End Property
        ''' <summary>
        ''' The tolerance is kept as text, so any numeric comparison needs a parse by the caller,
        ''' which must handle empty or non-numeric values. The same applies to DeliveryQtyTol.
        ''' </summary>
        <DataMember()> _
        <DTOField("Call Off Quantity Tolerance (DA0534)")> _
        Public Property CallOffQtyTol() As String
            Get
                Return _CallOffQtyTol
            End Get
            Set(ByVal value As String)
                _CallOffQtyTol = value
            End Set
        End Property
        <DataMember()> _
        <DTOField("Delivery Quantity Tolerance (DA0533)")> _
        Public Property DeliveryQtyTol() As String
            Get
                Return _DeliveryQtyTol
            End Get
            Set(ByVal value As String)
                _DeliveryQtyTol = value
            End Set
        End Property
        <DataMember()> _
        Public Property ConsumerUnit() As String
            Get
                Return _ConsumerUnit
            End Get
            Set(ByVal value As String)
                _ConsumerUnit = value
            End Set
        End Property

#End Region
    End Class

    ''' <summary>
    ''' STPRExDTO has no DataContract attribute, no base class and no tags on its three properties,
    ''' so it carries only the raw warehouse, product and expense code strings.
    ''' </summary>
    Public Class STPRExDTO

#Region "Class Attributes"
        Private _Warehouse As String
        Private _Product As String
        Private _ExpenseCode As String
#End Region

#Region "Class Properties"
        Public Property Warehouse() As String
            Get
                Return _Warehouse
            End Get
            Set(ByVal value As String)
                _Warehouse = value
            End Set
        End Property
        Public Property Product() As String
            Get
                Return _Product
            End Get
            Set(ByVal value As String)
                _Product = value
            End Set
        End Property
        Public Property ExpenseCode() As String
            Get
                Return _ExpenseCode
            End Get
            Set(ByVal value As String)
                _ExpenseCode = value
            End Set
        End Property
#End Region

    End Class


    ''' <summary>
    ''' The twelve text lines are fixed properties, Text01 through Text12, rather than a collection.
    ''' The number of lines is therefore set by the class shape, and adding another line means
    ''' adding a field, a property, a DataMember and a DTOField.
    ''' </summary>
    <DataContract()> _
    Public Class SttechDTO
        ''' <summary>
        ''' PageNumber is stored as a string, so values with leading zeros or separators survive
        ''' unchanged, but sorting by it orders text rather than numbers.
        ''' </summary>
        Private _PageNumber As String

        Private _Product As String

        Private _Spare As String

        Private _WareHouse As String

        Private _Text01 As String

        Private _Text02 As String

        Private _Text03 As String

        Private _Text04 As String

        Private _Text05 As String

        Private _Text06 As String

        Private _Text07 As String

        Private _Text08 As String

        Private _Text09 As String

        Private _Text10 As String

        Private _Text11 As String

        Private _Text12 As String
        <DataMember()> _
        <DTOField("Page Numbers")> _
        Public Property PageNumber() As String
            Get
                Return _PageNumber
            End Get
            Set(ByVal value As String)
                _PageNumber = value
            End Set
        End Property
        <DataMember()> _
        Public Property Product() As String
            Get
                Return _Product
            End Get
            Set(ByVal value As String)
                _Product = value
            End Set
        End Property
        <DataMember()> _
        Public Property Spare() As String
            Get
                Return _Spare
            End Get
            Set(ByVal value As String)
                _Spare = value
            End Set
        End Property
        ''' <summary>
        ''' WareHouse is spelled with a capital H here. Visual Basic ignores case, but the
        ''' data-contract member name defaults to the property name. The serialized name is
        ''' therefore WareHouse, which differs from Warehouse in the other contracts when names are
        ''' matched exactly.
        ''' </summary>
        <DataMember()> _
        Public Property WareHouse() As String
            Get
                Return _WareHouse
            End Get
            Set(ByVal value As String)
                _WareHouse = value
            End Set
        End Property
        ''' <summary>
        ''' All twelve text lines use the same DTOField number and labels numbered 01 to 12,
        ''' matching the property names. Keep the two in step when adding or renaming a line.
        ''' </summary>
        <DataMember()> _
        <DTOField("Tech Desc Line 01", 60)> _
        Public Property Text01() As String
            Get
                Return _Text01
            End Get
            Set(ByVal value As String)
                _Text01 = value
            End Set
        End Property
        <DataMember()> _
        <DTOField("Tech Desc Line 02", 60)> _
        Public Property Text02() As String
            Get
                Return _Text02
            End Get
            Set(ByVal value As String)
                _Text02 = value
            End Set
        End Property
        <DataMember()> _
        <DTOField("Tech Desc Line 03", 60)> _
        Public Property Text03() As String
            Get
                Return _Text03
            End Get
            Set(ByVal value As String)
                _Text03 = value
            End Set
        End Property
        <DataMember()> _
        <DTOField("Tech Desc Line 04", 60)> _
        Public Property Text04() As String
            Get
                Return _Text04
            End Get
            Set(ByVal value As String)
                _Text04 = value
            End Set
        End Property
        <DataMember()> _
        <DTOField("Tech Desc Line 05", 60)> _
        Public Property Text05() As String
            Get
                Return _Text05
            End Get
            Set(ByVal value As String)
                _Text05 = value
            End Set
        End Property
        <DataMember()> _
        <DTOField("Tech Desc Line 06", 60)> _
        Public Property Text06() As String
            Get
                Return _Text06
            End Get
            Set(ByVal value As String)
                _Text06 = value
            End Set
        End Property
        <DataMember()> _
        <DTOField("Tech Desc Line 07", 60)> _
        Public Property Text07() As String
            Get
                Return _Text07
            End Get
            Set(ByVal value As String)
                _Text07 = value
            End Set
        End Property
        <DataMember()> _
        <DTOField("Tech Desc Line 08", 60)> _
        Public Property Text08() As String
            Get
                Return _Text08
            End Get
            Set(ByVal value As String)
                _Text08 = value
            End Set
        End Property
        <DataMember()> _
        <DTOField("Tech Desc Line 09", 60)> _
        Public Property Text09() As String
            Get
                Return _Text09
            End Get
            Set(ByVal value As String)
                _Text09 = value
            End Set
        End Property
        <DataMember()> _
        <DTOField("Tech Desc Line 10", 60)> _
        Public Property Text10() As String
            Get
                Return _Text10
            End Get
            Set(ByVal value As String)
                _Text10 = value
            End Set
        End Property
        <DataMember()> _
        <DTOField("Tech Desc Line 11", 60)> _
        Public Property Text11() As String
            Get
                Return _Text11
            End Get
            Set(ByVal value As String)
                _Text11 = value
            End Set
        End Property
        <DataMember()> _
        <DTOField("Tech Desc Line 12", 60)> _
        Public Property Text12() As String
            Get
                Return _Text12
            End Get
            Set(ByVal value As String)
                _Text12 = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' STUnitCDTO has no base class and no DataContract, and its numeric fields are plain Doubles.
    ''' An unset factor or break therefore reads as 0 and cannot be told apart from a real zero.
    ''' </summary>
    Public Class STUnitCDTO

#Region "Class Attributes"
		Private _convMethod As String
		Private _convFactor As Double
		Private _baseName As String
		Private _convertedUnit As String
		''' <summary>
		''' FromMinBreak and ToMinBreak are independent values. Nothing checks that the first is not
		''' above the second, and both start at 0.
		''' </summary>
		Private _fromMinBreak As Double
		Private _toMinBreak As Double

#End Region

#Region "Class Properties"
		Public Property ConvMethod() As String
			Get
				Return _convMethod
			End Get
			Set(ByVal value As String)
				_convMethod = value
			End Set
		End Property
		Public Property ConvFactor() As Double
			Get
				Return _convFactor
			End Get
			Set(ByVal value As Double)
				_convFactor = value
			End Set
		End Property
		Public Property BaseName() As String
			Get
				Return _baseName
			End Get
			Set(ByVal value As String)
				_baseName = value
			End Set
		End Property
		Public Property ConvertedUnit() As String
			Get
				Return _convertedUnit
			End Get
			Set(ByVal value As String)
				_convertedUnit = value
			End Set
		End Property
		Public Property FromMinBreak() As Double
			Get
				Return _fromMinBreak
			End Get
			Set(ByVal value As Double)
				_fromMinBreak = value
			End Set
		End Property
		Public Property ToMinBreak() As Double
			Get
				Return _toMinBreak
			End Get
			Set(ByVal value As Double)
				_toMinBreak = value
			End Set
		End Property
#End Region

	End Class

	''' <summary>
	''' STUnitDDTO holds a unit code with short and long descriptions. decPlaces is an Integer that
	''' starts at 0 and has no range check, so negative values are accepted as they are.
	''' </summary>
	Public Class STUnitDDTO

#Region "Class Attributes"
		Private _LongDescription As String
		Private _UnitCode As String
        Private _Description As String
        Private _decPlaces As Integer
        Private _Usge As String
        Private _Spare As String

#End Region

#Region "Class Properties"
		Public Property LongDescription() As String
            Get
                Return _LongDescription
            End Get
            Set(ByVal value As String)
                _LongDescription = value
            End Set
        End Property
        Public Property UnitCode() As String
            Get
                Return _UnitCode
            End Get
            Set(ByVal value As String)
                _UnitCode = value
            End Set
        End Property
        Public Property Description() As String
            Get
                Return _Description
            End Get
            Set(ByVal value As String)
                _Description = value
            End Set
        End Property
        ''' <summary>
        ''' decPlaces begins with a lower-case letter, unlike the other properties. Reflection and
        ''' other name-based matching see it with that exact case.
        ''' </summary>
        Public Property decPlaces() As Integer
            Get
                Return _decPlaces
            End Get
            Set(ByVal value As Integer)
                _decPlaces = value
            End Set
        End Property
        Public Property Usge() As String
            Get
                Return _Usge
            End Get
            Set(ByVal value As String)
                _Usge = value
            End Set
        End Property
        Public Property Spare() As String
            Get
                Return _Spare
            End Get
            Set(ByVal value As String)
                _Spare = value
            End Set
        End Property
#End Region

	End Class

	''' <summary>
	''' STUnitPDTO repeats the conversion fields of STUnitCDTO, with the same plain Double defaults
	''' of 0, and adds AltUnit, Product and warehouse.
	''' </summary>
	Public Class STUnitPDTO

#Region "Class Attributes"
        Private _altUnit As String
        Private _baseName As String
        Private _convFactor As Double
        Private _convMethod As String
        Private _convertedUnit As String
        Private _fromMinBreak As Double
        Private _product As String
        Private _toMinBreak As Double
        Private _warehouse As String

#End Region

#Region "Class Properties"
        Public Property AltUnit() As String
            Get
                Return _altUnit
            End Get
            Set(ByVal value As String)
                _altUnit = value
            End Set
        End Property
        Public Property BaseName() As String
            Get
                Return _baseName
            End Get
            Set(ByVal value As String)
                _baseName = value
            End Set
        End Property
        Public Property ConvFactor() As Double
            Get
                Return _convFactor
            End Get
            Set(ByVal value As Double)
                _convFactor = value
            End Set
        End Property
        Public Property ConvMethod() As String
            Get
                Return _convMethod
            End Get
            Set(ByVal value As String)
                _convMethod = value
            End Set
        End Property
        Public Property ConvertedUnit() As String
            Get
                Return _convertedUnit
            End Get
            Set(ByVal value As String)
                _convertedUnit = value
            End Set
        End Property
        ''' <summary>
        ''' The property is named FromMinBbreak, unlike FromMinBreak in STUnitCDTO, while its
        ''' backing field is _fromMinBreak. Anything that copies properties between the two classes
        ''' by name will not pair these values.
        ''' </summary>
        Public Property FromMinBbreak() As Double
            Get
                Return _fromMinBreak
            End Get
            Set(ByVal value As Double)
                _fromMinBreak = value
            End Set
        End Property
        Public Property Product() As String
            Get
                Return _product
            End Get
            Set(ByVal value As String)
                _product = value
            End Set
        End Property
        Public Property ToMinBreak() As Double
            Get
                Return _toMinBreak
            End Get
            Set(ByVal value As Double)
                _toMinBreak = value
            End Set
        End Property
        ''' <summary>
        ''' warehouse is lower-case here, while the other classes use Warehouse. Visual Basic
        ''' callers see no difference, but case-sensitive name matching does.
        ''' </summary>
        Public Property warehouse() As String
            Get
                Return _warehouse
            End Get
            Set(ByVal value As String)
                _warehouse = value
            End Set
        End Property
#End Region

    End Class

End Namespace
