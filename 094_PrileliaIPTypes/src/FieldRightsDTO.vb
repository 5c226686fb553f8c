' Carries one field's read and write permissions as a WCF data contract. The three values can be
' set together through the parameterised constructor or one by one through the properties, and
' only the members marked DataMember are serialised.
Imports System.Runtime.Serialization

''' <summary>
''' The contract namespace is part of the serialised element names, so both ends of the wire must
''' use the same value; changing it breaks callers built against the old one.
''' </summary>
<DataContract(Namespace:="http://www.prilelia.co.uk")> _
Public Class FieldRightsDTO

#Region " Declarations "
    Private _fieldName As String
    Private _readPermissions As Boolean
    Private _writePermissions As Boolean
    Public Sub New(ByVal fieldName As String, ByVal readPermissions As Boolean, ByVal writePermissions As Boolean)
        _readPermissions = readPermissions
        _writePermissions = writePermissions
        _fieldName = fieldName

    End Sub
#End Region

#Region " Properties "
    <DataMember()> _
    Public Property FieldName() As String
        Get
            Return _fieldName
        End Get
        Set(ByVal Value As String)
            _fieldName = Value
        End Set
    End Property

    <DataMember()> _
    Public Property ReadPermissions() As Boolean
        Get
            Return _readPermissions
        End Get
        Set(ByVal Value As Boolean)
            _readPermissions = Value
        End Set
    End Property

    <DataMember()> _
    Public Property WritePermissions() As Boolean
        Get
            Return _writePermissions
        End Get
        Set(ByVal Value As Boolean)
            _writePermissions = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Leaves the field name as Nothing and both flags False, for code that creates an empty
    ''' instance and fills it through the properties.
    ''' </summary>
    Public Sub New()
    End Sub
End Class
