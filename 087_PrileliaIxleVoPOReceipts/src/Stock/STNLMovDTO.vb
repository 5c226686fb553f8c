' Holds the values for one stock-to-nominal ledger movement that STNLMovDAO writes, with a copy
' constructor and CopyFrom for duplicating an existing movement. String fields start as empty
' strings, so unset text values read back as "" rather than Nothing, while MovementDate, Posted
' and Amount start at their type defaults.
Namespace Stock

    Public Class STNLMovDTO

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Runs the empty constructor first, then copies every field from the source.
        ''' </summary>
        Public Sub New(ByVal sourceDTO As STNLMovDTO)
            Me.New()
            CopyFrom(sourceDTO)
        End Sub

        ''' <summary>
        ''' Copies all ten backing fields directly, so both objects then refer to the same string
        ''' values; a Nothing source throws a NullReferenceException from the With block.
        ''' </summary>
        Public Sub CopyFrom(ByVal sourceDTO As STNLMovDTO)
            With sourceDTO
                _postingCode = .PostingCode
                _transactionType = .TransactionType
                _transactionReference = .TransactionReference
                _orderNumber = .OrderNumber
                _comments = .Comments
                _movementDate = .MovementDate
                _posted = .Posted
                _amount = .Amount
                _warehouse = .Warehouse
                _product = .Product
            End With
        End Sub


        ''' <summary>
        ''' Written to the account column in both the old and new movement layouts, and also used as
        ''' the first key when looking up the next sequence number.
        ''' </summary>
        Dim _postingCode As String = ""
        ''' <summary>
        ''' Only required to enforce foreign key against nominal ledger.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property PostingCode() As String
            Get
                Return _postingCode
            End Get
            Set(ByVal Value As String)
                _postingCode = Value
            End Set
        End Property

        ''' <summary>
        ''' Only required to enforce foreign key
        ''' </summary>
        ''' <remarks></remarks>
        Dim _transactionType As String = ""
        ''' <summary>
        ''' Only the new stgltrm layout stores this, and it is also part of the key used to find the
        ''' next sequence number.
        ''' </summary>
        Public Property TransactionType() As String
            Get
                Return _transactionType
            End Get
            Set(ByVal Value As String)
                _transactionType = Value
            End Set
        End Property

        ''' <summary>
        ''' Only required to enforce foreign key
        ''' </summary>
        ''' <remarks></remarks>
        Dim _transactionReference As String = ""
        ''' <summary>
        ''' Stored as the transaction reference in both layouts and used with PostingCode and
        ''' TransactionType to look up the highest existing sequence number.
        ''' </summary>
        Public Property TransactionReference() As String
            Get
                Return _transactionReference
            End Get
            Set(ByVal Value As String)
                _transactionReference = Value
            End Set
        End Property

        ''' <summary>
        ''' Only required to enforce foreign key
        ''' </summary>
        ''' <remarks></remarks>
        Dim _orderNumber As String = ""
        ''' <summary>
        ''' Stored only in the new layout; the old six-column insert does not use it.
        ''' </summary>
        Public Property OrderNumber() As String
            Get
                Return _orderNumber
            End Get
            Set(ByVal Value As String)
                _orderNumber = Value
            End Set
        End Property

        ''' <summary>
        ''' Free-text comments
        ''' </summary>
        ''' <remarks></remarks>
        Dim _comments As String = ""
        Public Property Comments() As String
            Get
                Return _comments
            End Get
            Set(ByVal Value As String)
                _comments = Value
            End Set
        End Property

        ''' <summary>
        ''' MovementDate
        ''' </summary>
        ''' <remarks></remarks>
        Dim _movementDate As Date
        ''' <summary>
        ''' Left unset, this holds the default Date value of 1 January 0001, which is what gets
        ''' saved to movement_date.
        ''' </summary>
        Public Property MovementDate() As Date
            Get
                Return _movementDate
            End Get
            Set(ByVal Value As Date)
                _movementDate = Value
            End Set
        End Property


        Dim _posted As Boolean
        ''' <summary>
        ''' Saved as "Y" when True and "N" when False; left unset it is False.
        ''' </summary>
        Public Property Posted() As Boolean
            Get
                Return _posted
            End Get
            Set(ByVal Value As Boolean)
                _posted = Value
            End Set
        End Property

        Dim _amount As Double
        ''' <summary>
        ''' Saved to amount_posted as a Double with no rounding applied here.
        ''' </summary>
        Public Property Amount() As Double
            Get
                Return _amount
            End Get
            Set(ByVal Value As Double)
                _amount = Value
            End Set
        End Property

        ''' <summary>
        ''' Like OrderNumber and Product, only stored when the new movement layout is used.
        ''' </summary>
        Dim _warehouse As String = ""
        Public Property Warehouse() As String
            Get
                Return _warehouse
            End Get
            Set(ByVal Value As String)
                _warehouse = Value
            End Set
        End Property


        Dim _product As String = ""
        Public Property Product() As String
            Get
                Return _product
            End Get
            Set(ByVal Value As String)
                _product = Value
            End Set
        End Property

    End Class

End Namespace
