' Master-record container for posting codes, holding its children in a PostingCodeList.
Imports System.Collections.Generic
Imports System.Runtime.Serialization
Imports Prilelia.IxleVo.Common.Types.Data.Master

Namespace GL

    <DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
    Public Class PostingCodeBaseDTO
        Inherits MasterRecordBaseDTO(Of PostingCodeDTO, PostingCodeList)

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Replaces the child list wholesale with a PostingCodeList built from value, using the
        ''' constructor that sets no parent.
        ''' </summary>
        Public Overrides Sub SetItems(value As IList(Of PostingCodeDTO))
            Me.InternalChildList = New PostingCodeList(value)
        End Sub

    End Class
End Namespace
