' Holds a browse's data-contract-serialised settings: visible fields mapped to integers, column
' filter, multi-select and group-by flags, a download clear option, and a left and top position.
' The three-argument constructor sets only the visible fields, the filter flag and the
' multi-select flag.
Imports System.Runtime.Serialization

Namespace Models

    <DataContract> _
    Public Class BrowseSettings
        <DataMember> Public Property VisibleFields() As IDictionary(Of String, Integer)
        <DataMember> Public Property ShowColumnsFilters() As Boolean = False
        <DataMember> Public Property UserSelectedMultiSelectBrowse() As Boolean
        <DataMember> Public Property DownloadClearOption() As DownloadClearOptionEnum
        <DataMember> Public Property ShowGroupByArea() As Boolean = False
        <DataMember> Public Property Left() As Double
        <DataMember> Public Property Top() As Double

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The members not set here keep their defaults: ShowGroupByArea is False,
        ''' DownloadClearOption is ClearAll as the enum's zero value, and Left and Top are 0.
        ''' </summary>
        Public Sub New(ByVal visibleFields As IDictionary(Of String, Integer), showColumnFilters As Boolean _
                       , ByVal userSelectedMulti As Boolean)
            Me.ShowColumnsFilters = showColumnFilters
            Me.VisibleFields = visibleFields
            Me.UserSelectedMultiSelectBrowse = userSelectedMulti
        End Sub

    End Class

    ''' <summary>
    ''' The contract name drops the Enum suffix, so serialised data calls this type
    ''' DownloadClearOption.
    ''' </summary>
    <DataContract(Name:="DownloadClearOption")> _
    Public Enum DownloadClearOptionEnum
        <EnumMember> ClearAll
        <EnumMember> Append
        <EnumMember> AppendFromCurrent
    End Enum

End Namespace
