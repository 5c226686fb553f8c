Namespace CE
    Partial Public Class CERateDTO
        ''' <summary>
        ''' The row's version stamp as read (V6 and later), so a later update can tell whether the
        ''' rate changed in between.
        ''' </summary>
        Public Property RowStamp As Byte()
    End Class
End Namespace
