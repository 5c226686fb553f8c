' Works out how to convert a product quantity between two stock units, then applies that
' conversion. GetConversion starts from an identity conversion and checks that the source unit
' exists. When the STPRODCONV setting allows, it prefers a conversion for the warehouse and
' product; otherwise it uses the general unit-to-unit conversion and throws when none exists. The
' returned UnitConvDTO carries a factor and an operator. Its ConvertQty and ConvertBackQty apply
' them in either direction and round to the STQTYDEC decimal places.
Imports Prilelia.API.Types
Imports Prilelia.IxleVo.Common.Core
Imports Prilelia.IxleVo.Distribution.Common.Exceptions
Imports Prilelia.IxleVo.Distribution.Types.ST

Public Class UnitConverter
    Inherits SageBusinessObject


    ''' <summary>
    ''' The three DAOs are set through properties. Each must be assigned before GetConversion
    ''' reaches the lookup that uses it.
    ''' </summary>
    Private _stUnitPDAO As ISTUnitPDAO
    Public Property STUnitPDAO() As ISTUnitPDAO
        Get
            Return _stUnitPDAO
        End Get
        Set(ByVal value As ISTUnitPDAO)
            _stUnitPDAO = value
        End Set
    End Property

    Private _stUnitDdao As ISTUnitDDAO
    Public Property STUnitDDAO() As ISTUnitDDAO
        Get
            Return _stUnitDdao
        End Get
        Set(ByVal value As ISTUnitDDAO)
            _stUnitDdao = value
        End Set
    End Property

    Private _stUnitCDAO As Types.ISTUnitCDAO
    Public Property STUnitCDAO() As Types.ISTUnitCDAO
        Get
            Return _stUnitCDAO
        End Get
        Set(ByVal value As Types.ISTUnitCDAO)
            _stUnitCDAO = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the unit conversion between two units   
    ''' </summary>
    ''' <param name="warehouse">Warehouse code </param>
    ''' <param name="product">product code </param>
    ''' <param name="fromUnit">from unit </param>
    ''' <param name="toUnit">to unit </param>
    Public Function GetConversion(warehouse As String, product As String, fromUnit As String, toUnit As String) As UnitConvDTO

        Dim convDto As New UnitConvDTO()
        convDto.FromUnit = fromUnit
        convDto.ToUnit = toUnit
        ' Both sides read the same STQTYDEC setting, so FromDp always equals ToDp in the result.
        convDto.ToDp = SageConfig.GetShort("STQTYDEC")
        convDto.FromDp = SageConfig.GetShort("STQTYDEC")
        convDto.Factor = 1
        convDto.ConversionOperator = ConvOperatorEnum.Multiply
        ' Two blank units mean no conversion. The caller gets factor 1 with Multiply, which leaves
        ' any quantity unchanged apart from rounding.
        If String.IsNullOrWhiteSpace(fromUnit) And String.IsNullOrWhiteSpace(toUnit) Then
            Return convDto
        End If
        ' A single blank unit is treated as a caller error, not as an identity conversion.
        If String.IsNullOrWhiteSpace(fromUnit) Then
            Throw New ArgumentException("Invalid fromUnit", "fromUnit")
        End If
        If String.IsNullOrWhiteSpace(toUnit) Then
            Throw New ArgumentException("Invalid toUnit", "toUnit")
        End If
        Dim stUnitD As STUnitDDTO = STUnitDDAO.GetData(fromUnit)
        If stUnitD Is Nothing Then
            Throw New UnitConversionException(String.Format("Unit {0} not found", fromUnit))
        End If
        With STUnitDDAO.GetData(fromUnit)
            If stUnitD Is Nothing Then
                Throw New UnitConversionException(String.Format("Unit {0} not found", fromUnit))
            End If
        End With
        ' get a product specific conversion factor (if any)
        If SageConfig.GetBool("STPRODCONV") And Not String.IsNullOrWhiteSpace(warehouse) And Not String.IsNullOrWhiteSpace(product) Then

            ' This lookup passes fromUnit as the base name and toUnit as the converted unit. A
            ' match returns at once and skips the general table.
            Dim stunitp As STUnitPDTO = STUnitPDAO.GetData(warehouse, product, fromUnit, toUnit)
            If stunitp IsNot Nothing Then
                ' SetConversion runs before Factor is assigned, so an "R" method here still ends
                ' with the stored ConvFactor rather than 1.
                convDto.SetConversion(stunitp.ConvMethod)
                convDto.Factor = stunitp.ConvFactor
                Return convDto
            End If
        End If

        'Check if we have a conv factor Multi X Div
        Dim stunitc As STUnitCDTO = STUnitCDAO.GetConversion(fromUnit, toUnit)
        ' With no match for the product, the general conversion is required. If it is missing,
        ' UnitConvNotFound is raised with both unit codes.
        If stunitc Is Nothing Then
            Throw New UnitConvNotFound(fromUnit, toUnit)
        End If

        Dim stunitcInverse As STUnitCDTO = STUnitCDAO.GetConversion(fromUnit, toUnit)
        If stunitcInverse Is Nothing Then
            Throw New UnitConvNotFound(fromUnit, toUnit)

        End If
        ' Here Factor is set first, so an "R" method resets it to 1 with Multiply when
        ' SetConversion runs.
        convDto.Factor = stunitc.ConvFactor
        convDto.SetConversion(stunitc.ConvMethod)
        Return convDto

    End Function


End Class

Public Class UnitConvDTO
    Private _fromUnit As String
    Public Property FromUnit() As String
        Get
            Return _fromUnit
        End Get
        Set(ByVal value As String)
            _fromUnit = value
        End Set
    End Property

    Private _toUnit As String
    Public Property ToUnit() As String
        Get
            Return _toUnit
        End Get
        Set(ByVal value As String)
            _toUnit = value
        End Set
    End Property

    Private _factor As Double
    Public Property Factor() As Double
        Get
            Return _factor
        End Get
        Set(ByVal value As Double)
            _factor = value
        End Set
    End Property


    Private _conversionOperator As ConvOperatorEnum
    Public Property ConversionOperator() As ConvOperatorEnum
        Get
            Return _conversionOperator
        End Get
        Set(ByVal value As ConvOperatorEnum)
            _conversionOperator = value
        End Set
    End Property

    ''' <summary>
    ''' Maps the stored conversion method: "*" multiplies, "/" divides and "R" forces a multiply by
    ''' 1. Any other value leaves the operator and factor as they were.
    ''' </summary>
    Public Sub SetConversion(ByVal conversionOp As String)
        Select Case conversionOp
            Case "*"
                ConversionOperator = ConvOperatorEnum.Multiply
            Case "/"
                ConversionOperator = ConvOperatorEnum.Divide
            Case "R"
                ConversionOperator = ConvOperatorEnum.Multiply
                Factor = 1
        End Select
    End Sub

    Private _fromDP As Integer

    Public Property FromDp() As Integer
        Get
            Return _fromDP
        End Get
        Set(ByVal value As Integer)
            _fromDP = value
        End Set
    End Property

    Private _toDP As Integer
    Public Property ToDp() As Integer
        Get
            Return _toDP
        End Get
        Set(ByVal value As Integer)
            _toDP = value
        End Set
    End Property

    ''' <summary>
    ''' A quantity of Nothing raises ApplicationException instead of being converted as zero.
    ''' </summary>
    Public Function ConvertQty(ByRef origQty As Nullable(Of Double)) As Double
        If origQty.HasValue Then
            Return ConvertQty(CDbl(origQty))
        Else
            Throw New ApplicationException("Attempt to convert null value in ConvertQty")
        End If

    End Function

    Public Function ConvertQty(ByRef origQty As Double) As Double
        Return ConvertQty(origQty, Me.ConversionOperator)
    End Function
    ''' <summary>
    ''' Any operator other than Divide is applied as Multiply. Example: factor 12 with Multiply
    ''' turns 2 into 24, which Utils.NewRound then rounds with ToDp.
    ''' </summary>
    Public Function ConvertQty(ByRef origQty As Double, convOperator As ConvOperatorEnum) As Double
        Select Case convOperator
            Case ConvOperatorEnum.Divide
                Return Utils.NewRound(origQty / Me.Factor, ToDp)
            Case ConvOperatorEnum.Multiply
                Return Utils.NewRound(origQty * Me.Factor, ToDp)
            Case Else
                Return Utils.NewRound(origQty * Me.Factor, ToDp)
        End Select


    End Function
    ''' <summary>
    ''' Converts back from the to unit to the from unit. 
    ''' </summary>
    ''' <param name="origQty">Qty in the to unit </param>
    ''' <returns>Qty converted back to the from unit. </returns>
    Public Function ConvertBackQty(ByRef origQty As Double) As Double
        ' Swaps the operator to undo ConvertQty. With factor 12 and Multiply, 24 in the to unit is
        ' divided back to 2.
        Return ConvertQty(origQty, If(Me.ConversionOperator <> ConvOperatorEnum.Multiply, ConvOperatorEnum.Multiply, ConvOperatorEnum.Divide))

    End Function

End Class

''' <summary>
''' The values 0 and 1 are set explicitly, so reordering the members does not change stored or
''' compared values.
''' </summary>
Public Enum ConvOperatorEnum

    Multiply = 0
    Divide = 1
End Enum
