Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Common.Types.Data.Master
Imports Xunit

Namespace IxleVoCommonTypes

    ''' <summary>
    ''' The smallest master record: its Key is its Code.
    ''' </summary>
    Public Class CodeDTO
        Inherits MasterRecordDTO
        Public Property Code As String
        Public Overrides ReadOnly Property Key As String
            Get
                Return Code
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The list constructor is the one SetItems uses to wrap a plain list.
    ''' </summary>
    Public Class CodeList
        Inherits BusinessListBase(Of CodeDTO)
        Public Sub New()
        End Sub
        Public Sub New(list As IList(Of CodeDTO))
            MyBase.New(list)
        End Sub
    End Class

    Public Class CodeBaseDTO
        Inherits MasterRecordBaseDTO(Of CodeDTO, CodeList)
        ''' <summary>
        ''' Wraps the given list and then points each item's parent at this block. Without
        ''' SetItemsParent, BaseDTO would stay Nothing, as it does for a record never added.
        ''' </summary>
        Public Overrides Sub SetItems(value As IList(Of CodeDTO))
            InternalChildList = New CodeList(value)
            SetItemsParent(value)
        End Sub
    End Class

    Public Class MasterRecordTests

        ' The sheet loader adds each row through Children; the save then reports what it added
        ' and what it changed, and a low contention block saves each record on its own.
        <Fact>
        Public Sub SavedRecordsCountAsAddedOrChanged()
            ' LowContention is set on the block, and each child reads it back as DoLowContention.
            ' A block left at the default gives False.
            Dim block As New CodeBaseDTO With {.LowContention = True}
            ' Change follows IsNew and IsSaved: new and saved gives Added, saved but not new gives
            ' Changed, and unsaved gives None. So RecordsAdded is 1, RecordsUpdated is 1, and
            ' RecordsSaved is 1 + 1 = 2.
            Dim added As New CodeDTO With {.Code = "A1", .IsNew = True, .IsSaved = True}
            Dim changed As New CodeDTO With {.Code = "A2", .IsNew = False, .IsSaved = True}
            Dim unchanged As New CodeDTO With {.Code = "A3", .IsNew = False}
            For Each record In {added, changed, unchanged}
                block.Children.AddChild(record)
            Next

            Assert.Equal(3, block.Items.Count)
            Assert.Equal(DTOChange.Added, added.Change)
            Assert.Equal(DTOChange.Changed, changed.Change)
            Assert.Equal(DTOChange.None, unchanged.Change)
            Assert.Equal(1, block.RecordsAdded)
            Assert.Equal(1, block.RecordsUpdated)
            Assert.Equal(2, block.RecordsSaved)
            ' AddChild sets the parent even for a record that was not saved.
            Assert.Same(block, unchanged.BaseDTO)
            Assert.True(unchanged.DoLowContention)
        End Sub

        <Fact>
        Public Sub ItemsSetFromAListBelongToTheBlock()
            Dim block As New CodeBaseDTO()
            Dim record As New CodeDTO With {.Code = "B1"}
            block.SetItems(New List(Of CodeDTO) From {record})
            Assert.Same(record, block.Items.Single())
            Assert.Same(block, record.BaseDTO)
            Assert.False(record.DoLowContention)
            ' A record created on its own has no block.
            Assert.Null(New CodeDTO().BaseDTO)
        End Sub

    End Class
End Namespace
