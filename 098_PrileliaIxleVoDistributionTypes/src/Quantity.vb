' Holds one quantity in three nullable measures (pricing, stock and transaction) and combines them
' field by field. The DataContract and XmlElement(IsNullable:=True) attributes let each measure be
' serialised even when it is Nothing. CopyFrom, AddTo, the + operator and Reset each act on all
' three fields together.
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

<DataContract()> _
Public Class Quantity

    Private _stock As Double?
    Private _transaction As Double?
    Private _pricing As Double?

    <XmlElement(IsNullable:=True),
     DataMember()>
    Public Property Pricing() As Double?
        Get
            Return _pricing
        End Get
        Set(ByVal Value As Double?)
            _pricing = Value
        End Set
    End Property

    <XmlElement(IsNullable:=True),
     DataMember()>
    Public Property Stock() As Double?
        Get
            Return _stock
        End Get
        Set(ByVal Value As Double?)
            _stock = Value
        End Set
    End Property

    <XmlElement(IsNullable:=True),
     DataMember()>
    Public Property Transaction() As Double?
        Get
            Return _transaction
        End Get
        Set(ByVal Value As Double?)
            _transaction = Value
        End Set
    End Property

    Public Sub CopyFrom(ByRef oSource As Quantity)

        With oSource
            _pricing = .Pricing
            _stock = .Stock
            _transaction = .Transaction
        End With

    End Sub

    Public Sub AddTo(ByVal AddFrom As Quantity)

        With AddFrom
            ' These sums use VB's lifted nullable arithmetic: if either side is Nothing, the
            ' result is Nothing, so 5 plus Nothing leaves Stock as Nothing. Calling Reset first
            ' makes a running total start from 0 instead.
            Pricing = Pricing + .Pricing
            Stock = Stock + .Stock
            Transaction = Transaction + .Transaction
        End With

    End Sub

    ''' <summary>
    ''' Builds a new Quantity and leaves both operands unchanged, with the same Nothing-in,
    ''' Nothing-out rule as AddTo.
    ''' </summary>
    Public Shared Operator +(ByVal Operand1 As Quantity, ByVal Operand2 As Quantity) As Quantity

        Dim voRet As New Quantity

        With Operand2
            voRet.Pricing = .Pricing + Operand1.Pricing
            voRet.Stock = .Stock + Operand1.Stock
            voRet.Transaction = .Transaction + Operand1.Transaction
        End With

        Return voRet

    End Operator

    Public Sub Reset()

        _pricing = 0.0
        _stock = 0.0
        _transaction = 0.0

    End Sub

End Class
