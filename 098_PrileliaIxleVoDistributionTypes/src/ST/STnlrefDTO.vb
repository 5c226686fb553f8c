Namespace ST
    ''' *****************************************************************
    '''  Business Data Fields (STnlref)
    ''' *****************************************************************
    Public Class STnlrefDTO
        ''' <summary>
        ''' Unlike POVHstDTO, these fields have no initialiser, so every account code is Nothing
        ''' until set. In VB, Nothing = "" is True, but calling Trim or Length on an unset code
        ''' throws.
        ''' </summary>
        Private _STGLCategory As String
        ''' <summary>
        ''' The account fields are independent, so a record may have some accounts set and others
        ''' left Nothing, and no property fills one account from another.
        ''' </summary>
        Private _STBalanceSheetAcc As String
        Private _STIssueAcc As String
        Private _STGoodsRecAcc As String
        Private _STTransferAcc As String
        Private _STProdRecAcc As String
        Private _STWriteOffAcc As String
        Private _STBadGoodsAcc As String
        Private _STSalesDespAcc As String
        Private _FinishedGoodsAcc As String
        ''' <summary>
        ''' The class declares no constructor, so the default public parameterless one creates a
        ''' record with all eleven fields Nothing, and each field must then be filled through its
        ''' property.
        ''' </summary>
        Private _WOIssueAcc As String

        ''' <summary>
        ''' Each value is stored exactly as given. Nothing here checks its format, length or that it
        ''' exists as a ledger account.
        ''' </summary>
        Public Property STGLCategory() As String
            Get
                ' Returns the stored reference, and because .NET strings are immutable a caller
                ' cannot alter the held code through it; the setter can only replace it.
                Return _STGLCategory
            End Get
            Set(ByVal Value As String)
                _STGLCategory = Value
            End Set
        End Property

        ''' <summary>
        ''' String.IsNullOrEmpty treats an unset account and "" alike, but "".Equals(Nothing) is
        ''' False and an Is Nothing test tells the two apart, so the test a caller picks decides
        ''' whether an empty code counts as set.
        ''' </summary>
        Public Property STBalanceSheetAcc() As String
            Get
                Return _STBalanceSheetAcc
            End Get
            Set(ByVal Value As String)
                _STBalanceSheetAcc = Value
            End Set
        End Property

        Public Property STIssueAcc() As String
            Get
                Return _STIssueAcc
            End Get
            Set(ByVal Value As String)
                _STIssueAcc = Value
            End Set
        End Property

        Public Property STGoodsRecAcc() As String
            Get
                Return _STGoodsRecAcc
            End Get
            Set(ByVal Value As String)
                _STGoodsRecAcc = Value
            End Set
        End Property

        Public Property STTransferAcc() As String
            Get
                Return _STTransferAcc
            End Get
            Set(ByVal Value As String)
                _STTransferAcc = Value
            End Set
        End Property

        Public Property STProdRecAcc() As String
            Get
                Return _STProdRecAcc
            End Get
            Set(ByVal Value As String)
                _STProdRecAcc = Value
            End Set
        End Property

        Public Property STWriteOffAcc() As String
            Get
                Return _STWriteOffAcc
            End Get
            Set(ByVal Value As String)
                _STWriteOffAcc = Value
            End Set
        End Property

        Public Property STBadGoodsAcc() As String
            Get
                Return _STBadGoodsAcc
            End Get
            Set(ByVal Value As String)
                _STBadGoodsAcc = Value
            End Set
        End Property

        Public Property STSalesDespAcc() As String
            Get
                Return _STSalesDespAcc
            End Get
            Set(ByVal Value As String)
                _STSalesDespAcc = Value
            End Set
        End Property

        Public Property FinishedGoodsAcc() As String
            Get
                Return _FinishedGoodsAcc
            End Get
            Set(ByVal Value As String)
                _FinishedGoodsAcc = Value
            End Set
        End Property

        ''' <summary>
        ''' Like the other accounts, this one is written and read only through its own field, so
        ''' clearing it with Nothing or "" has no effect on any other account in the record.
        ''' </summary>
        Public Property WOIssueAcc() As String
            Get
                Return _WOIssueAcc
            End Get
            Set(ByVal Value As String)
                _WOIssueAcc = Value
            End Set
        End Property

    End Class
End Namespace
