Namespace Receipts

    ''' <summary>
    ''' Flat record for one purchase-order history entry. It has no serialization attributes and no
    ''' checks, and every setter stores its value unchanged.
    ''' </summary>
    Public Class POVHstDTO
        ''' <summary>
        ''' String fields start as "" and numeric fields as zero, so a new record returns no Nothing
        ''' strings until Nothing is assigned.
        ''' </summary>
        Private _poNumber As String = ""
        ''' <summary>
        ''' Starts at 0 like every Integer here, so POLineNumberData on a new record reads "   0"
        ''' rather than blank, and any Integer value, including a negative one, is accepted.
        ''' </summary>
        Private _poLineNumber As Integer
        Private _historyType As String = ""
        ''' <summary>
        ''' Until set, HistoryDate holds the Date default, midnight on 1 January of year 1, not
        ''' Nothing.
        ''' </summary>
        Private _historyDate As Date
        Private _supplier As String = ""
        Private _warehouse As String = ""
        Private _product As String = ""
        Private _unitCode As String = ""
        ''' <summary>
        ''' UnitDecimalPlaces and CurrencyDecimalPlaces are only stored. Nothing in this class
        ''' rounds quantities, prices or amounts to them.
        ''' </summary>
        Private _unitDecimalPlaces As Integer
        ''' <summary>
        ''' Prices, quantities, rates and amounts are Double, so a decimal value such as 0.1 is held
        ''' only approximately, and a sum of many entries can differ from the exact decimal total in
        ''' the last digits.
        ''' </summary>
        Private _orderPrice As Double
        Private _standardCostLocal As Double
        Private _deliveryQty As Double
        ''' <summary>
        ''' The tolerance is only stored. No comparison with DeliveryQty or ReceiptQty happens here.
        ''' </summary>
        Private _deliveryQtyTol As Double
        Private _receiptNo As String = ""
        ''' <summary>
        ''' ReceiptSeqNo and InvoiceSeqNo are strings, separate from the integer SequenceNumber.
        ''' Only SequenceNumber and POLineNumber have padded forms.
        ''' </summary>
        Private _receiptSeqNo As String = ""
        Private _receiptQty As Double
        ''' <summary>
        ''' Accrued and realised amounts are held as given. This class does not total, net or
        ''' reverse them.
        ''' </summary>
        Private _grniAccrued As Double
        Private _ppvAccrued As Double
        Private _pevAccrued As Double
        ''' <summary>
        ''' Held as free text, not as a Boolean, and this class gives no meaning to any particular
        ''' value, so callers must agree on the codes they compare against.
        ''' </summary>
        Private _accrualsReversed As String = ""
        Private _invoice As String = ""
        Private _invoiceSeqNo As String = ""
        Private _invoiceQty As Double
        Private _invoicePrice As Double
        Private _poCurrency As String = ""
        ''' <summary>
        ''' Stored as text beside the four rates, but nothing in this class uses it to multiply or
        ''' divide by a rate, so how a rate converts an amount is decided by whoever reads these
        ''' fields.
        ''' </summary>
        Private _currencyOperator As String = ""
        Private _currencyDecimalPlaces As Integer
        ''' <summary>
        ''' All four rates start at 0. Because they are Double, dividing by an unset rate does not
        ''' throw: 100 / 0 gives Infinity and 0 / 0 gives NaN, and either then spreads quietly into
        ''' later results.
        ''' </summary>
        Private _planRate As Double
        Private _receiptRate As Double
        Private _orderRate As Double
        Private _invoiceRate As Double
        ''' <summary>
        ''' The three realised values are independent of each other and of the accrued ones, so
        ''' setting one leaves every other field as it was.
        ''' </summary>
        Private _ppvRealised As Double
        Private _pevRealised As Double
        Private _pqvRealised As Double
        Private _authMethod As String = ""
        ''' <summary>
        ''' The six analysis fields A to F each start as "" and are stored unchanged, and no rule in
        ''' this class ties one to another or to any other field.
        ''' </summary>
        Private _analysisA As String = ""
        Private _analysisB As String = ""
        Private _analysisC As String = ""
        Private _analysisD As String = ""
        Private _analysisE As String = ""
        Private _analysisF As String = ""
        Private _deliveryNumber As String = ""
        Private _grnPriceSource As String = ""
        ''' <summary>
        ''' Backs both SequenceNumber and the formatted SequenceNumberData, so a value assigned
        ''' through SequenceNumber is seen by SequenceNumberData on its next read.
        ''' </summary>
        Private _sequenceNumber As Integer

        Public Property SequenceNumber() As Integer
            Get
                Return _sequenceNumber
            End Get
            Set(ByVal Value As Integer)
                _sequenceNumber = Value
            End Set
        End Property
        ''' <summary>
        ''' Right-aligned to a minimum width of 4 with leading spaces: 7 gives "   7" and -5 gives "
        ''' -5". Wider values such as 12345 are not truncated, so fixed-width output can grow.
        ''' </summary>
        Public ReadOnly Property SequenceNumberData() As String
            Get
                ' Recomputed on every read rather than cached, so it always matches the current
                ' SequenceNumber, and assigning SequenceNumber is the only way to change it.
                Return String.Format("{0, 4}", SequenceNumber)
            End Get
        End Property

        ''' <summary>
        ''' Double accepts NaN and positive or negative infinity without complaint, and any
        ''' comparison with NaN is False, so a NaN stored here fails both a greater-than test and a
        ''' less-than test.
        ''' </summary>
        Public Property PPVRealised() As Double
            Get
                Return _ppvRealised
            End Get
            Set(ByVal Value As Double)
                _ppvRealised = Value
            End Set
        End Property


        Public Property PlanRate() As Double
            Get
                Return _planRate
            End Get
            Set(ByVal Value As Double)
                _planRate = Value
            End Set
        End Property

        ''' <summary>
        ''' VB names are case-insensitive, so callers may write POCurrency. Reflection and binding
        ''' by name see the declared casing. The same applies to product, warehouse, supplier and
        ''' invoice.
        ''' </summary>
        Public Property pOcurrency() As String
            Get
                Return _poCurrency
            End Get
            Set(ByVal Value As String)
                _poCurrency = Value
            End Set
        End Property

        ''' <summary>
        ''' InvoiceQty, ReceiptQty and DeliveryQty are independent, so an invoiced or received
        ''' quantity may exceed the delivery quantity, and any of them may be negative.
        ''' </summary>
        Public Property InvoiceQty() As Double
            Get
                Return _invoiceQty
            End Get
            Set(ByVal Value As Double)
                _invoiceQty = Value
            End Set
        End Property

        Public Property UnitDecimalPlaces() As Integer
            Get
                Return _unitDecimalPlaces
            End Get
            Set(ByVal Value As Integer)
                _unitDecimalPlaces = Value
            End Set
        End Property

        Public Property product() As String
            Get
                Return _product
            End Get
            Set(ByVal Value As String)
                _product = Value
            End Set
        End Property

        Public Property warehouse() As String
            Get
                Return _warehouse
            End Get
            Set(ByVal Value As String)
                _warehouse = Value
            End Set
        End Property

        ''' <summary>
        ''' Free text whose value does not change which other fields are required or meaningful
        ''' within this class, so a record of any history type carries every field.
        ''' </summary>
        Public Property HistoryType() As String
            Get
                Return _historyType
            End Get
            Set(ByVal Value As String)
                _historyType = Value
            End Set
        End Property

        Public Property POLineNumber() As Integer
            Get
                Return _poLineNumber
            End Get
            Set(ByVal Value As Integer)
                _poLineNumber = Value
            End Set
        End Property
        ''' <summary>
        ''' Uses the same "{0, 4}" layout as SequenceNumberData: POLineNumber 3 gives "   3" and
        ''' 10000 gives "10000", five characters wide. It is also recomputed on each read.
        ''' </summary>
        Public ReadOnly Property POLineNumberData() As String
            Get
                Return String.Format("{0, 4}", POLineNumber)
            End Get
        End Property

        ''' <summary>
        ''' Neither this key field nor any other defines identity, because the class does not
        ''' override Equals, so two records holding the same PONumber, POLineNumber and
        ''' SequenceNumber still compare as unequal objects.
        ''' </summary>
        Public Property PONumber() As String
            Get
                Return _poNumber
            End Get
            Set(ByVal Value As String)
                _poNumber = Value
            End Set
        End Property

        ''' <summary>
        ''' Date keeps the time of day exactly as assigned, so two entries on the same calendar day
        ''' compare unequal if their times differ, and a day-only comparison needs the Date part of
        ''' each value.
        ''' </summary>
        Public Property HistoryDate() As Date
            Get
                Return _historyDate
            End Get
            Set(ByVal Value As Date)
                _historyDate = Value
            End Set
        End Property

        Public Property supplier() As String
            Get
                Return _supplier
            End Get
            Set(ByVal Value As String)
                _supplier = Value
            End Set
        End Property

        Public Property UnitCode() As String
            Get
                Return _unitCode
            End Get
            Set(ByVal Value As String)
                _unitCode = Value
            End Set
        End Property


        ''' <summary>
        ''' OrderPrice and InvoicePrice are kept apart, and no difference between them is worked out
        ''' here; the variance properties are set separately and are never checked against these
        ''' prices.
        ''' </summary>
        Public Property OrderPrice() As Double
            Get
                Return _orderPrice
            End Get
            Set(ByVal Value As Double)
                _orderPrice = Value
            End Set
        End Property

        Public Property StandardCostLocal() As Double
            Get
                Return _standardCostLocal
            End Get
            Set(ByVal Value As Double)
                _standardCostLocal = Value
            End Set
        End Property

        Public Property DeliveryQty() As Double
            Get
                Return _deliveryQty
            End Get
            Set(ByVal Value As Double)
                _deliveryQty = Value
            End Set
        End Property


        Public Property DeliveryQtyTol() As Double
            Get
                Return _deliveryQtyTol
            End Get
            Set(ByVal Value As Double)
                _deliveryQtyTol = Value
            End Set
        End Property

        ''' <summary>
        ''' ReceiptNo and DeliveryNumber are separate strings, and neither is derived from the other
        ''' or from PONumber.
        ''' </summary>
        Public Property ReceiptNo() As String
            Get
                Return _receiptNo
            End Get
            Set(ByVal Value As String)
                _receiptNo = Value
            End Set
        End Property

        Public Property ReceiptSeqNo() As String
            Get
                Return _receiptSeqNo
            End Get
            Set(ByVal Value As String)
                _receiptSeqNo = Value
            End Set
        End Property

        Public Property ReceiptQty() As Double
            Get
                Return _receiptQty
            End Get
            Set(ByVal Value As Double)
                _receiptQty = Value
            End Set
        End Property


        Public Property PPVAccrued() As Double
            Get
                Return _ppvAccrued
            End Get
            Set(ByVal Value As Double)
                _ppvAccrued = Value
            End Set
        End Property
        Public Property PEVAccrued() As Double
            Get
                Return _pevAccrued
            End Get
            Set(ByVal Value As Double)
                _pevAccrued = Value
            End Set
        End Property

        Public Property AccrualsReversed() As String
            Get
                Return _accrualsReversed
            End Get
            Set(ByVal Value As String)
                _accrualsReversed = Value
            End Set
        End Property

        Public Property invoice() As String
            Get
                Return _invoice
            End Get
            Set(ByVal Value As String)
                _invoice = Value
            End Set
        End Property

        Public Property InvoiceSeqNo() As String
            Get
                Return _invoiceSeqNo
            End Get
            Set(ByVal Value As String)
                _invoiceSeqNo = Value
            End Set
        End Property

        Public Property GRNIAccrued() As Double
            Get
                Return _grniAccrued
            End Get
            Set(ByVal Value As Double)
                _grniAccrued = Value
            End Set
        End Property


        Public Property InvoicePrice() As Double
            Get
                Return _invoicePrice
            End Get
            Set(ByVal Value As Double)
                _invoicePrice = Value
            End Set
        End Property

        Public Property CurrencyOperator() As String
            Get
                Return _currencyOperator
            End Get
            Set(ByVal Value As String)
                _currencyOperator = Value
            End Set
        End Property


        Public Property CurrencyDecimalPlaces() As Integer
            Get
                Return _currencyDecimalPlaces
            End Get
            Set(ByVal Value As Integer)
                _currencyDecimalPlaces = Value
            End Set
        End Property

        Public Property ReceiptRate() As Double
            Get
                Return _receiptRate
            End Get
            Set(ByVal Value As Double)
                _receiptRate = Value
            End Set
        End Property

        Public Property OrderRate() As Double
            Get
                Return _orderRate
            End Get
            Set(ByVal Value As Double)
                _orderRate = Value
            End Set
        End Property

        Public Property InvoiceRate() As Double
            Get
                Return _invoiceRate
            End Get
            Set(ByVal Value As Double)
                _invoiceRate = Value
            End Set
        End Property


        Public Property PEVRealised() As Double
            Get
                Return _pevRealised
            End Get
            Set(ByVal Value As Double)
                _pevRealised = Value
            End Set
        End Property

        Public Property PQVRealised() As Double
            Get
                Return _pqvRealised
            End Get
            Set(ByVal Value As Double)
                _pqvRealised = Value
            End Set
        End Property

        ''' <summary>
        ''' Holds text as given, with no list of allowed methods enforced, and its value is "" until
        ''' one is set.
        ''' </summary>
        Public Property AuthMethod() As String
            Get
                Return _authMethod
            End Get
            Set(ByVal Value As String)
                _authMethod = Value
            End Set
        End Property

        Public Property AnalysisA() As String
            Get
                Return _analysisA
            End Get
            Set(ByVal Value As String)
                _analysisA = Value
            End Set
        End Property

        Public Property AnalysisB() As String
            Get
                Return _analysisB
            End Get
            Set(ByVal Value As String)
                _analysisB = Value
            End Set
        End Property

        Public Property AnalysisC() As String
            Get
                Return _analysisC
            End Get
            Set(ByVal Value As String)
                _analysisC = Value
            End Set
        End Property

        Public Property AnalysisD() As String
            Get
                Return _analysisD
            End Get
            Set(ByVal Value As String)
                _analysisD = Value
            End Set
        End Property

        Public Property AnalysisE() As String
            Get
                Return _analysisE
            End Get
            Set(ByVal Value As String)
                _analysisE = Value
            End Set
        End Property

        Public Property AnalysisF() As String
            Get
                Return _analysisF
            End Get
            Set(ByVal Value As String)
                _analysisF = Value
            End Set
        End Property

        Public Property DeliveryNumber() As String
            Get
                Return _deliveryNumber
            End Get
            Set(ByVal Value As String)
                _deliveryNumber = Value
            End Set
        End Property

        ''' <summary>
        ''' Holds text only and does not pick which of OrderPrice, InvoicePrice or StandardCostLocal
        ''' applies, since no property in this class reads another.
        ''' </summary>
        Public Property GrnPriceSource() As String
            Get
                Return _grnPriceSource
            End Get
            Set(ByVal Value As String)
                _grnPriceSource = Value
            End Set
        End Property


    End Class
End Namespace
