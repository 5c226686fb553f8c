' Holds a cost as two plain Double values and two Quantity objects, one set in supplier currency
' and one in base currency. The Quantity objects are created on first read, and CopyFrom pulls all
' four values from another instance into this one.
Imports Prilelia.IxleVo.Distribution.Types


Public Class CostsDTO
    Private _baseValue As Double
    Private _supplierCurrencyValue As Double
    Private _supplierCurrencyCosts As Quantity = Nothing
    Private _BaseCosts As Quantity = Nothing

    Public Property SupplierCurrencyValue() As Double
        Get
            Return _supplierCurrencyValue
        End Get
        Set(ByVal value As Double)
            _supplierCurrencyValue = value
        End Set
    End Property

    Public Property BaseValue() As Double
        Get
            Return _baseValue
        End Get
        Set(ByVal value As Double)
            _baseValue = value
        End Set
    End Property

    ''' <summary>
    ''' Never returns Nothing, because the Quantity is created on first access and that same
    ''' instance is returned on every later read.
    ''' </summary>
    Public ReadOnly Property SupplierCurrencyCosts() As Quantity
        Get

            If (_supplierCurrencyCosts Is Nothing) Then
                _supplierCurrencyCosts = New Quantity
            End If
            Return _supplierCurrencyCosts
        End Get
    End Property

    Public ReadOnly Property BaseCosts() As Quantity
        Get

            If (_BaseCosts Is Nothing) Then
                _BaseCosts = New Quantity
            End If
            Return _BaseCosts
        End Get
    End Property

    ''' <summary>
    ''' Fills this object's existing Quantity instances instead of replacing them, so references
    ''' already handed out stay current. Reading the source's properties also creates its Quantities
    ''' if they were unset, and a Nothing source throws.
    ''' </summary>
    Public Sub CopyFrom(ByRef oSource As CostsDTO)
        With oSource
            Me.SupplierCurrencyCosts.CopyFrom(.SupplierCurrencyCosts)
            Me.BaseCosts.CopyFrom(.BaseCosts)
            Me._supplierCurrencyValue = .SupplierCurrencyValue
            Me._baseValue = .BaseValue
        End With
    End Sub

End Class
