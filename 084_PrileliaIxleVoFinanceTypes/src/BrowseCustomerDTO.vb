' Carries one customer record: a customer code, name, alpha value, five address lines and a Btx
' value. Each is a string held in its own private field and passed through unchanged by a matching
' property, with no validation or trimming. Every property carries a DTOField label with a number
' and an XmlElement attribute, so the type is set up for XmlSerializer rather than for the
' DataContract attributes used by the BOM types.
Imports System.Xml.Serialization
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Common.Types

Public Class BrowseCustomerDTO
#Region " Private Members "
    Private _customer As String

    Private _name As String

    Private _alpha As String

    Private _address1 As String

    Private _address2 As String

    Private _address3 As String

    Private _address4 As String

    Private _address5 As String

    Private _btx As String

#End Region

    ''' <summary>
    ''' Public and parameterless, so XmlSerializer can create the object before it sets properties.
    ''' Every field stays Nothing until it is assigned.
    ''' </summary>
    Sub New()

    End Sub

#Region " Public Members "

    ''' <summary>
    ''' With IsNullable False, XmlSerializer leaves the element out when the value is Nothing
    ''' instead of writing it with xsi:nil, so an unset value cannot be told apart from a missing
    ''' element. The DTOField number is 8 here and for Alpha, and 32 for Name and the address lines.
    ''' </summary>
    <DTOField("Customer", 8)> _
    <XmlElement(IsNullable:=False)> _
    Public Property Customer() As String
        Get
            Return _customer
        End Get
        Set(ByVal value As String)
            _customer = value
        End Set
    End Property

    <DTOField("Name", 32)> _
    <XmlElement(IsNullable:=False)> _
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    <DTOField("Alpha", 8)> _
    <XmlElement(IsNullable:=False)> _
    Public Property Alpha() As String
        Get
            Return _alpha
        End Get
        Set(ByVal value As String)
            _alpha = value
        End Set
    End Property

    <DTOField("Address1", 32)> _
    <XmlElement(IsNullable:=False)> _
    Public Property Address1() As String
        Get
            Return _address1
        End Get
        Set(ByVal value As String)
            _address1 = value
        End Set
    End Property

    <DTOField("Address2", 32)> _
    <XmlElement(IsNullable:=False)> _
    Public Property Address2() As String
        Get
            Return _address2
        End Get
        Set(ByVal value As String)
            _address2 = value
        End Set
    End Property

    <DTOField("Address3", 32)> _
    <XmlElement(IsNullable:=False)> _
    Public Property Address3() As String
        Get
            Return _address3
        End Get
        Set(ByVal value As String)
            _address3 = value
        End Set
    End Property

    <DTOField("Address4", 32)> _
    <XmlElement(IsNullable:=False)> _
    Public Property Address4() As String
        Get
            Return _address4
        End Get
        Set(ByVal value As String)
            _address4 = value
        End Set
    End Property

    <DTOField("Address5", 32)> _
    <XmlElement(IsNullable:=False)> _
    Public Property Address5() As String
        Get
            Return _address5
        End Get
        Set(ByVal value As String)
            _address5 = value
        End Set
    End Property

    ''' <summary>
    ''' Btx is the only field given 30 in DTOField. Like the others, it is stored exactly as set.
    ''' </summary>
    <DTOField("Btx", 30)> _
    <XmlElement(IsNullable:=False)> _
    Public Property Btx() As String
        Get
            Return _btx
        End Get
        Set(ByVal value As String)
            _btx = value
        End Set
    End Property

#End Region

End Class
