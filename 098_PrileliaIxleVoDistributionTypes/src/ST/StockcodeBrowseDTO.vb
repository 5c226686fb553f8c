' Carries eight text fields describing a stock code for browsing, among them alpha code,
' description, bin number, three group codes and unit. Each is a plain get/set property marked
' DataMember, with no validation, trimming or defaults.
Imports System.Runtime.Serialization

Namespace ST
    ''' <summary>
    ''' No property here depends on another, so fields can be set in any order.
    ''' </summary>
    Public Class StockCodeBrowseDTO
        ''' <summary>
        ''' Every field starts as Nothing and stays so until its setter runs; no length limits are
        ''' enforced here, unlike the sized DTOField attributes used on the receipt types.
        ''' </summary>
        Private _StockCode As String
        Private _AlphaCode As String
        Private _Description As String
        Private _BinNumber As String
        Private _GroupA As String
        Private _GroupB As String
        Private _GroupC As String
        Private _Unit As String


        <DataMember()> _
        Public Property StockCode() As String
            Get
                Return _StockCode
            End Get
            Set(ByVal value As String)
                _StockCode = value
            End Set
        End Property
        <DataMember()> _
        Public Property AlphaCode() As String
            Get
                Return _AlphaCode
            End Get
            Set(ByVal value As String)
                _AlphaCode = value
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
        Public Property GroupA() As String
            Get
                Return _GroupA
            End Get
            Set(ByVal value As String)
                _GroupA = value
            End Set
        End Property
        <DataMember()> _
        Public Property GroupB() As String
            Get
                Return _GroupB
            End Get
            Set(ByVal value As String)
                _GroupB = value
            End Set
        End Property
        <DataMember()> _
        Public Property GroupC() As String
            Get
                Return _GroupC
            End Get
            Set(ByVal value As String)
                _GroupC = value
            End Set
        End Property
        <DataMember()> _
        Public Property Unit() As String
            Get
                Return _Unit
            End Get
            Set(ByVal value As String)
                _Unit = value
            End Set
        End Property

    End Class
End Namespace
