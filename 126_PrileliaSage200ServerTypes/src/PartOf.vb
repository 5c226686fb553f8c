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
    ' Parts the client layouts map on their own: a field in neither header nor detail, and a
    ' master record's account ranges.
    <EnumMember()> None
    <EnumMember()> Account

    ' The same parts under the names that the metadata sources use.
    HeaderOnly = Header
    ePartHeaderOnly = Header
    ePartDetailOnly = Detail
    ePartOfBoth = Both
End Enum
