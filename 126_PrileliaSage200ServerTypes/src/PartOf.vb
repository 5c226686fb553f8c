Imports System.Runtime.Serialization

''' <summary>
''' Members carry EnumMember, so the serialized value is the member name and renaming one
''' changes the contract.
''' </summary>
<DataContractAttribute()> _
Public Enum PartOf
    <EnumMember()> Header
    <EnumMember()> Detail
    <EnumMember()> Both

    ' The same parts under the names that the metadata sources use.
    HeaderOnly = Header
    ePartHeaderOnly = Header
    ePartDetailOnly = Detail
    ePartOfBoth = Both
End Enum
