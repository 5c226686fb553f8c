' Carries a small set of header-level values, such as a batch number, an item and a customer, as a
' data-contract object. Each of its eight properties has DataMember and simply stores and returns
' its private field, with no checks or conversions.
Imports System.Runtime.Serialization
Namespace SL
<DataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")>
Public Class SLInvheDTO

#Region "Private members"

    ''' <summary>
    ''' All fields are strings and start as Nothing until assigned or deserialized.
    ''' </summary>
    Dim _BatchNo As String
    Dim _CVatState As String
    Dim _ECVatReg As String
    Dim _OVatState As String
    Dim _Spare As String
    Dim _SSDState As String
    Dim _Item As String
    Dim _customer As String

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Without a Name argument, the serialized element uses the property name as declared.
    ''' </summary>
    <DataMember()>
    Public Property BatchNo As String
        Get
            Return _BatchNo
        End Get
        Set(value As String)
            _BatchNo = value
        End Set
    End Property

    <DataMember()>
    Public Property CVatState As String
        Get
            Return _CVatState
        End Get
        Set(value As String)
            _CVatState = value
        End Set
    End Property

    <DataMember()>
    Public Property ECVatReg As String
        Get
            Return _ECVatReg
        End Get
        Set(value As String)
            _ECVatReg = value
        End Set
    End Property

    <DataMember()>
    Public Property OVatState As String
        Get
            Return _OVatState
        End Get
        Set(value As String)
            _OVatState = value
        End Set
    End Property

    <DataMember()>
    Public Property Spare As String
        Get
            Return _Spare
        End Get
        Set(value As String)
            _Spare = value
        End Set
    End Property

    <DataMember()>
    Public Property SSDState As String
        Get
            Return _SSDState
        End Get
        Set(value As String)
            _SSDState = value
        End Set
    End Property

    <DataMember()>
    Public Property Item As String
        Get
            Return _Item
        End Get
        Set(value As String)
            _Item = value
        End Set
    End Property

    ''' <summary>
    ''' The lowercase name becomes the element name exactly as written. XML names are
    ''' case-sensitive, so incoming data must use "customer", not "Customer".
    ''' </summary>
    <DataMember()>
    Public Property customer As String
        Get
            Return _customer
        End Get
        Set(value As String)
            _customer = value
        End Set
    End Property

#End Region

End Class
End Namespace
