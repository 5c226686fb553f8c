' Defines serializable data carriers for stock reference data: a product-group code with its
' description, a warehouse code with its description, a bin record, and a record keyed by
' warehouse and product that holds commodity, origin and weight values. None of them holds logic.
' Each property reads and writes a private backing field with no checks, so null, empty or
' out-of-range values pass through unchanged. Under the DataContract attribute, only properties
' marked DataMember take part in data-contract serialization, so a new property that must travel
' needs that attribute as well. The last two classes inherit BusinessDTO, and most of their
' properties also carry a DTOField tag with a text label and sometimes a number.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Namespace DTO

	''' <summary>
	''' StkpgDTO has no base class and no DTOField tags, so it carries only its two serialized
	''' string values.
	''' </summary>
	<DataContract()> _
	Public Class StkpgDTO

#Region "Class Attributes"
		Private _ProductGroup As String
		Private _Description As String

#End Region

#Region "Class Properties"
		<DataMember()> _
		Public Property ProductGroup() As String
			Get
				Return _ProductGroup
			End Get
			Set(ByVal value As String)
				_ProductGroup = value
			End Set
		End Property
		<DataMember()> _
		Public Property Description() As String
			Get
				Return _Description
			End Get
			Set(ByVal value As String)
				_Description = value
			End Set
		End Property

#End Region

	End Class


    ''' <summary>
    ''' Warehouse code and description. Both properties are DataMembers.
    ''' </summary>
    <DataContract()> _
    Public Class StkwhDTO

#Region "Class Attributes"

        Private _Warehouse As String

        Private _Description As String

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
        Public Property Description() As String
            Get
                Return _Description
            End Get
            Set(ByVal value As String)
                _Description = value
            End Set
        End Property

#End Region

    End Class

	''' <summary>
	''' Volume is nullable, so a bin with no recorded volume can be told apart from one whose volume
	''' is zero. Every other value, including Priority and Status, is kept as text.
	''' </summary>
	<DataContract()> _
	Public Class StockBinDTO
		Inherits BusinessDTO

#Region "Class Attributes"
		Private _Warehouse As String

		Private _BinNumber As String

		Private _AlphaCode As String

		Private _Priority As String

		Private _Status As String

		Private _Description As String

		Private _BinAnalysisA As String

		Private _BinAnalysisB As String

		Private _BinAnalysisC As String

		Private _BinVolumeUnit As String

		Private _Volume As Double?

		Private _Spare As String

#End Region

#Region "Class Properties"
        ''' <summary>
        ''' Warehouse has a DTOField label but no numeric argument, unlike most of the other tagged
        ''' properties in this class.
        ''' </summary>
        <DataMember()> _
        <DTOField("Warehouse")> _
        Public Property Warehouse() As String
            Get
                Return _Warehouse
            End Get
            Set(ByVal value As String)
                _Warehouse = value
            End Set
        End Property
		''' <summary>
		''' BinNumber is serialized but has no DTOField tag, so it has no label or number of that
		''' kind attached.
		''' </summary>
		<DataMember()> _
		Public Property BinNumber() As String
			Get
				Return _BinNumber
			End Get
			Set(ByVal value As String)
				_BinNumber = value
			End Set
		End Property
		<DataMember()> _
		<DTOField("Bin Alpha Code", 10)> _
		Public Property AlphaCode() As String
			Get
				Return _AlphaCode
			End Get
			Set(ByVal value As String)
				_AlphaCode = value
			End Set
		End Property
		<DataMember()> _
		<DTOField("Bin Priority", 4)> _
		Public Property Priority() As String
			Get
				Return _Priority
			End Get
			Set(ByVal value As String)
				_Priority = value
			End Set
		End Property
		<DataMember()> _
		<DTOField("Bin Status", 1)> _
		Public Property Status() As String
			Get
				Return _Status
			End Get
			Set(ByVal value As String)
				_Status = value
			End Set
		End Property
		''' <summary>
		''' The DTOField label here is "Comments" while the property is Description, so search for
		''' both names when tracing this value.
		''' </summary>
		<DataMember()> _
		<DTOField("Comments", 20)> _
		Public Property Description() As String
			Get
				Return _Description
			End Get
			Set(ByVal value As String)
				_Description = value
			End Set
		End Property
		<DataMember()> _
		<DTOField("Bin Analysis Code 1", 10)> _
		Public Property BinAnalysisA() As String
			Get
				Return _BinAnalysisA
			End Get
			Set(ByVal value As String)
				_BinAnalysisA = value
			End Set
		End Property
		<DataMember()> _
		<DTOField("Bin Analysis Code 2", 10)> _
		Public Property BinAnalysisB() As String
			Get
				Return _BinAnalysisB
			End Get
			Set(ByVal value As String)
				_BinAnalysisB = value
			End Set
		End Property
		<DataMember()> _
		<DTOField("Bin Analysis Code 3", 10)> _
		Public Property BinAnalysisC() As String
			Get
				Return _BinAnalysisC
			End Get
			Set(ByVal value As String)
				_BinAnalysisC = value
			End Set
		End Property
		<DataMember()> _
		<DTOField("Bin Volume Unit", 4)> _
		Public Property BinVolumeUnit() As String
			Get
				Return _BinVolumeUnit
			End Get
			Set(ByVal value As String)
				_BinVolumeUnit = value
			End Set
		End Property
		<DataMember()> _
		<DTOField("Volume")> _
		Public Property Volume() As Double?
			Get
				Return _Volume
			End Get
			Set(ByVal value As Double?)
				_Volume = value
			End Set
		End Property
		<DataMember()> _
		<DTOField("Spare", 50)> _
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
	''' StockEMDTO holds one row keyed by warehouse and product. Six of its eight properties are
	''' marked DataMember and tagged with DTOField.
	''' </summary>
	<DataContract()> _
	Public Class StockEMDTO
		Inherits BusinessDTO

#Region "Class Attributes"
		Private _Warehouse As String

		Private _Product As String

		Private _StatisticsIndicator As String

		Private _ProcessIndicator As String

		Private _CommodityCode As String

		Private _SizeSupplementaryUnts As Double?

		Private _CountryOrigin As String

		Private _WeightKg As String

#End Region

#Region "Class Properties"
		''' <summary>
		''' Warehouse has no DataMember, so the data-contract serializer does not write it, and a
		''' receiver gets Nothing here unless the value is set again locally. The same holds for
		''' Product.
		''' </summary>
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
		<DataMember()> _
		<DTOField("Statistics Indicator")> _
		Public Property StatisticsIndicator() As String
			Get
				Return _StatisticsIndicator
			End Get
			Set(ByVal value As String)
				_StatisticsIndicator = value
			End Set
		End Property
		<DataMember()> _
		<DTOField("Process Indicator")> _
		Public Property ProcessIndicator() As String
			Get
				Return _ProcessIndicator
			End Get
			Set(ByVal value As String)
				_ProcessIndicator = value
			End Set
		End Property
		<DataMember()> _
		<DTOField("Commodity Code")> _
		Public Property CommodityCode() As String
			Get
				Return _CommodityCode
			End Get
			Set(ByVal value As String)
				_CommodityCode = value
			End Set
		End Property
		''' <summary>
		''' Nullable, so a missing size stays Nothing instead of turning into 0.
		''' </summary>
		<DataMember()> _
		<DTOField("Size in Supplementary Unts")> _
		Public Property SizeSupplementaryUnts() As Double?
			Get
				Return _SizeSupplementaryUnts
			End Get
			Set(ByVal value As Double?)
				_SizeSupplementaryUnts = value
			End Set
		End Property
		<DataMember()> _
		<DTOField("Country of Origin")> _
		Public Property CountryOrigin() As String
			Get
				Return _CountryOrigin
			End Get
			Set(ByVal value As String)
				_CountryOrigin = value
			End Set
		End Property
		''' <summary>
		''' The weight is kept as a string, so any arithmetic needs a parse by the caller, and that
		''' parse must cope with empty or non-numeric text.
		''' </summary>
		<DataMember()> _
		<DTOField("Weight (kilos)")> _
		Public Property WeightKg() As String
			Get
				Return _WeightKg
			End Get
			Set(ByVal value As String)
				_WeightKg = value
			End Set
		End Property

#End Region

	End Class

End Namespace
