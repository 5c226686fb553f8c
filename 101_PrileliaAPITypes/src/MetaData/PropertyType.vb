' Lists the data kinds used in metadata property definitions, from scalars through Complex, Array
' and ChildList to Long and Enum. Each member is an EnumMember, so it serializes by name through
' the data contract.
Imports System.Runtime.Serialization

Namespace MetaData
<Serializable>
<DataContract([Namespace]:="http://www.prilelia.example")>
Public Enum PropertyType
    <EnumMember()>
    [String]
    <EnumMember()>
    [Decimal]
    <EnumMember()>
    [Integer]
    <EnumMember()>
    [Date]
    <EnumMember()>
    [Double]
    <EnumMember()>
    [Char]
    <EnumMember()>
    [Boolean]

    <EnumMember()>
    Complex
    <EnumMember()>
    [Array]
    <EnumMember()>
    ChildList

    <EnumMember()>
    [Long]

    <EnumMember()>
    [Enum]
End Enum
End Namespace
