' Describes one DTO property as data: its transaction level, length, description, flags, owning
' type name and kind of property. A field is built by a constructor or cloned member by member
' through CopyFrom or the copy constructor. It is rendered for debugging by DebugString, which
' ToString also returns. Key() combines KeyRoot and Name and is what DTOFieldList files each field
' under, so that pair must be unique within one list.
Option Strict On
Option Explicit On 
Option Infer Off

Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base.Attributes

Namespace MetaData

    ''' <summary>
    ''' Represents a meta data field
    ''' </summary>
    <Serializable()>
    <DataContract([Namespace]:="http://www.contracts.example")>
    Public Class MetaDataField

        Private _TransactionLevel As Integer
        <DataMember()>
        Public Property TransactionLevel() As Integer
            Get
                Return _TransactionLevel
            End Get
            Set(value As Integer)
                _TransactionLevel = value
            End Set
        End Property

        Private _DataLength As Short
        <DataMember()>
        Public Property DataLength() As Short
            Get
                Return _DataLength
            End Get
            Set(value As Short)
                _DataLength = value
            End Set
        End Property

        Private _Description As String
        <DataMember()>
        Public Property Description() As String
            Get
                Return _Description
            End Get
            Set(value As String)
                _Description = value
            End Set
        End Property

        Private _IsMandatory As Boolean
        <DataMember()>
        Public Property IsMandatory() As Boolean
            Get
                Return _IsMandatory
            End Get
            Set(value As Boolean)
                _IsMandatory = value
            End Set
        End Property

        Private _IsReadonly As Boolean
        <DataMember()>
        Public Property IsReadonly As Boolean
            Get
                Return _IsReadonly
            End Get
            Set(value As Boolean)
                _IsReadonly = value
            End Set
        End Property

        ''' <summary>
        ''' This is the first half of Key(). The constructors fill it from their dtoType argument.
        ''' </summary>
        Private _KeyRoot As String
        <DataMember()>
        Public Property KeyRoot As String
            Get
                Return _KeyRoot
            End Get
            Set(value As String)
                _KeyRoot = value
            End Set
        End Property

        ''' <summary>
        ''' The shorter constructor passes dtoType here too, so BaseDTOType equals KeyRoot unless it
        ''' is set separately.
        ''' </summary>
        Private _BaseDTOType As String
        <DataMember()>
        Public Property BaseDTOType As String
            Get
                Return _BaseDTOType
            End Get
            Set(value As String)
                _BaseDTOType = value
            End Set
        End Property

        Private _Name As String
        <DataMember()>
        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                _Name = value
            End Set
        End Property

        Private _PropertyType As PropertyType
        <DataMember()>
        Public Property PropertyType As PropertyType
            Get
                Return _PropertyType
            End Get
            Set(value As PropertyType)
                _PropertyType = value
            End Set
        End Property

        Private _IsCompanyProperty As Boolean
        <DataMember()>
        Public Property IsCompanyProperty As Boolean
            Get
                Return _IsCompanyProperty
            End Get
            Set(value As Boolean)
                _IsCompanyProperty = value
            End Set
        End Property

        Private _ArrayLength As Integer
        <DataMember()>
        Public Property ArrayLength As Integer
            Get
                Return _ArrayLength
            End Get
            Set(value As Integer)
                _ArrayLength = value
            End Set
        End Property

        ''' <summary>
        ''' No constructor takes this value, so it starts False and changes only through the
        ''' property or CopyFrom.
        ''' </summary>
        Private _IsSublist As Boolean
        <DataMember()>
        Public Property IsSublist As Boolean
            Get
                Return _IsSublist
            End Get
            Set(value As Boolean)
                _IsSublist = value
            End Set
        End Property

        ''' <summary>
        ''' VB's &amp; treats Nothing as an empty string. So KeyRoot "OrderDTO" and Name "Total"
        ''' give "OrderDTO.Total", while a default-constructed field gives ".". Because this is a
        ''' method rather than a property, it is not written out as a data member.
        ''' </summary>
        Public Function Key() As String
            Return Me.KeyRoot & "." & Me.Name
        End Function


        ''' <summary>
        ''' Assigns through the properties, with dtoType becoming KeyRoot. IsSublist is not among
        ''' the inputs, so it stays False.
        ''' </summary>
        Public Sub New(transactionLevel As Integer, dataLength As Short, description As String, isMandatory As Boolean,
                       isReadonly As Boolean, dtoType As String, name As String,
                       propertyType As PropertyType, isCompanyProperty As Boolean,
                       isArrayProperty As Boolean, arrayLength As Integer, baseDTOType As String)

            Me.TransactionLevel = transactionLevel
            Me.DataLength = dataLength
            Me.Description = description
            Me.IsMandatory = isMandatory
            Me.IsReadonly = isReadonly
            Me.KeyRoot = dtoType
            Me.Name = name
            Me.PropertyType = propertyType
            Me.IsCompanyProperty = isCompanyProperty
            Me.ArrayLength = arrayLength
            Me.BaseDTOType = baseDTOType

        End Sub

        Public Sub New(transactionLevel As Integer, dataLength As Short, description As String, isMandatory As Boolean,
                   isReadonly As Boolean, dtoType As String, name As String,
                   propertyType As PropertyType, isCompanyProperty As Boolean,
                   isArrayProperty As Boolean, arrayLength As Integer)

            ' Chains to the full constructor, passing dtoType twice so that BaseDTOType equals
            ' KeyRoot.
            Me.New(transactionLevel, dataLength, description, isMandatory, isReadonly, dtoType, name, propertyType, isCompanyProperty, isArrayProperty, arrayLength, dtoType)

        End Sub

        ''' <summary>
        ''' Uses LINQ Any, so an empty array gives False and a Nothing array throws
        ''' ArgumentNullException. With TransactionLevel 2, the array {1, 2} gives True and {3}
        ''' gives False.
        ''' </summary>
        Public Function InTransactionLevelList(transactionLevel() As Integer) As Boolean
            Return transactionLevel.Any(Function(level) level = Me.TransactionLevel)
        End Function

        ''' <summary>
        ''' Leaves every other member at its default, including Nothing for KeyRoot and Name.
        ''' </summary>
        Public Sub New()
            Me.IsMandatory = False
        End Sub

        ''' <summary>
        ''' Copy source field over this field
        ''' </summary>
        ''' <param name="sourceField"></param>
        Public Sub CopyFrom(sourceField As MetaDataField)
            ' Copies all twelve stored members, so the copy has the same Key and DebugString as
            ' its source. A Nothing source fails with NullReferenceException on the first read.
            With sourceField

                Me.DataLength = .DataLength
                Me.KeyRoot = .KeyRoot
                Me.Description = .Description
                Me.TransactionLevel = .TransactionLevel
                _IsReadonly = .IsReadonly
                Me.IsMandatory = .IsMandatory
                Me.Name = .Name
                Me.PropertyType = .PropertyType
                Me.IsCompanyProperty = .IsCompanyProperty
                Me.ArrayLength = .ArrayLength
                Me.BaseDTOType = .BaseDTOType
                Me.IsSublist = .IsSublist

            End With
        End Sub


        Public Overridable Sub DebugMe()

        End Sub

        Public Overrides Function ToString() As String
            ' Returns the debug text, so string concatenation and debugger displays show the whole
            ' field.
            Return Me.DebugString()
        End Function

        Public Overridable Function DebugString() As String

            ' The enum is written as its numeric value, not its member name.
            Dim propInfoType As String = CStr(CInt(Me.PropertyType))
            ' Key already contains KeyRoot and Name, so both appear twice in the text. IsArray and
            ' IsComplex are worked out from PropertyType, not stored.
            Return Me.Key & ":Name=" & Me.Name & ":" & Me.Description & _
                                    ":Property Info Type=" & propInfoType & _
                        ":DataLength=" & Me.DataLength & _
                        ":TransactionLevel=" & Me.TransactionLevel & _
                         ":KeyRoot=" & Me.KeyRoot & _
                         ":BaseDTOType=" & Me.BaseDTOType & _
                         ":Array Length=" & Me.ArrayLength & _
            ":IsArray=" & (Me.PropertyType = Types.MetaData.PropertyType.Array).ToString &
            ":IsComplex=" & (Me.PropertyType = Types.MetaData.PropertyType.Complex).ToString

        End Function

        ''' <summary>
        ''' Every copied member is a value type, an enum or an immutable string, so the new field
        ''' shares no changeable state with its source.
        ''' </summary>
        Public Sub New(sourceMetaData As MetaDataField)
            Me.CopyFrom(sourceMetaData)
        End Sub

    End Class

End Namespace
