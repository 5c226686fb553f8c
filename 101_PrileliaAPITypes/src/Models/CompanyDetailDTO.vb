' Carries a name, a description, four address lines, a telephone number, a fax number and an email
' value as plain strings. Each one is a data member, and none is checked or formatted.
Imports System.Runtime.Serialization

Namespace Models

    ''' <summary>
    ''' No Namespace is given, so the contract namespace comes from the CLR namespace, whereas the
    ''' MetaData types set one explicitly.
    ''' </summary>
    <DataContract()>
    Public Class CompanyDetailDTO

        ''' <summary>
        ''' DataContractSerializer does not run constructors when it deserialises, so this empty
        ''' constructor only matters to code that calls New directly.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Sets only Name and Description; the address and contact members stay Nothing until they
        ''' are assigned.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal desc As String)
            Me.Name = name
            Me.Description = desc
        End Sub

        Private _Name As String
        <DataMember()>
        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                _Name = value
            End Set
        End Property

        ''' <summary>
        ''' The four address lines are stored exactly as given, with no rule about their order or
        ''' about empty lines.
        ''' </summary>
        Private _Address1 As String
        <DataMember()>
        Public Property Address1() As String
            Get
                Return _Address1
            End Get
            Set(ByVal value As String)
                _Address1 = value
            End Set
        End Property

        Private _Address2 As String
        <DataMember()>
        Public Property Address2() As String
            Get
                Return _Address2
            End Get
            Set(ByVal value As String)
                _Address2 = value
            End Set
        End Property

        Private _Address3 As String
        <DataMember()>
        Public Property Address3() As String
            Get
                Return _Address3
            End Get
            Set(ByVal value As String)
                _Address3 = value
            End Set
        End Property


        Private _Address4 As String
        <DataMember()>
        Public Property Address4() As String
            Get
                Return _Address4
            End Get
            Set(ByVal value As String)
                _Address4 = value
            End Set
        End Property


        Private _TelephoneNo As String
        <DataMember()>
        Public Property TelephoneNo() As String
            Get
                Return _TelephoneNo
            End Get
            Set(ByVal value As String)
                _TelephoneNo = value
            End Set
        End Property

        Private _Fax As String
        <DataMember()>
        Public Property Fax() As String
            Get
                Return _Fax
            End Get
            Set(ByVal value As String)
                _Fax = value
            End Set
        End Property

        Private _Email As String
        <DataMember()>
        Public Property Email() As String
            Get
                Return _Email
            End Get
            Set(ByVal value As String)
                _Email = value
            End Set
        End Property

        Private _Description As String
        <DataMember()>
        Public Property Description() As String
            Get
                Return _Description
            End Get
            Set(ByVal value As String)
                _Description = value
            End Set
        End Property
    End Class

End Namespace
