#Region " Imports "

Imports System.Collections.ObjectModel
Imports Prilelia.IxleVo.Distribution.Common.Interfaces
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Interfaces
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.API.Framework.BaseClasses
Imports Prilelia.API.Framework.Exceptions
Imports Spring.Data.Common
Imports Spring.Data
Imports Prilelia.IxleVo.POReceipts.Utility.modSTDataFuncs
Imports Prilelia.IxleVo.Common.Data.SqlHelper


#End Region

Namespace Stock

    ''' <summary>
    ''' Writes stock batch rows to stquem. Each row gets a six-character sequence_number that is
    ''' unique per warehouse and product, retrying when the insert hits a duplicate key.
    ''' </summary>
    Public Class STBatchDAO
        Inherits SageBaseDAO
        Implements ISTBatchDAO

        ''' <summary>
        ''' Printable ASCII '!' (33) to '~' (126). The generated sequence characters are built from
        ''' this range.
        ''' </summary>
        Private Const iMinC As Integer = 33
        Private Const iMaxC As Integer = 126

        Private _formChecked As Boolean
        Private _useNewFormatSeq As Boolean
        Private _todaysDate As ITodaysDate
        Public Property TodaysDate() As ITodaysDate
            Get
                Return _todaysDate
            End Get
            Set(ByVal Value As ITodaysDate)
                _todaysDate = Value
            End Set
        End Property

        Public Sub New()
            MyBase.New(SageModules.Stock)

        End Sub

#Region "Formatted-Sequence support"


        Private Class SequenceUsedList
            Inherits Dictionary(Of String, Integer)

        End Class

        Private Class ProductList
            Inherits Dictionary(Of String, SequenceUsedList)
            Public Shared Function BuildKey(warehouse As String, product As String) As String
                Return warehouse.PadRight(2) & product.PadRight(20)
            End Function
        End Class

        ''' <summary>
        ''' Cached record of one base sequence handed out for a warehouse and product, with how many
        ''' suffixes have been used on top of it.
        ''' </summary>
        Private Class UsedSequenceNumber
            Public Property Warehouse As String
            Public Property Product As String
            Public Property BaseSequenceNo As String
            Public Property UsedSuff As Integer
            Public ReadOnly Property Key As String
                Get
                    ' Warehouse is padded to 2 and product to 20, so keys stay unambiguous as long
                    ' as the values fit those widths. PadRight does not truncate.
                    Return Warehouse.PadRight(2) & Product.PadRight(20) & BaseSequenceNo
                End Get
            End Property
            Public Sub New(warehouse As String, product As String, baseSequenceNo As String)
                Me.Warehouse = warehouse
                Me.Product = product
                Me.BaseSequenceNo = baseSequenceNo
            End Sub
        End Class

        ''' <summary>
        ''' Lookup of UsedSequenceNumber by its Key, so Contains and Item work on the composite
        ''' string.
        ''' </summary>
        Private Class UsedSequenceList
            Inherits KeyedCollection(Of String, UsedSequenceNumber)
            Protected Overrides Function GetKeyForItem(ByVal item As UsedSequenceNumber) As String
                Return item.Key
            End Function

        End Class
        ''' <summary>
        ''' This cache lives as long as the DAO instance and carries suffix counts across Save
        ''' calls.
        ''' </summary>
        Private _usedSequenceList As New UsedSequenceList
        ' Modified for IxleVo so that number returned can be counted as successful (or not) entry on database
        ' eg running within a loop.
        Protected Function GenerateUniqueSeqNum(warehouse As String, product As String, datUseDate As Date) As String

            ' Base number with suffix 0, which is what the first caller for a given key receives.
            Dim sequenceNumber As String = GenerateSeqNum(datUseDate, False, 0)
            Dim testSequence As New UsedSequenceNumber(warehouse, product, sequenceNumber)

            If Not _usedSequenceList.Contains(testSequence.Key) Then
                Dim foundSib As Boolean = False
                ' Looks for entries with the same base under any warehouse and product. Only the
                ' flag matters; the entries are not changed.
                For Each existSeq1 As UsedSequenceNumber In _usedSequenceList.Where(Function(existSeq) existSeq.BaseSequenceNo = sequenceNumber)
                    ' sibling sequences with same base exist.
                    ' so need to increment their use suffix before adding new one
                    ' or starting again from 0 with the new sequence
                    foundSib = True
                Next

                ' if an existing then the new one will be 1st.
                If Not foundSib Then
                    ' A new base means earlier entries are stale. Clearing keeps the cache down to
                    ' entries that share the current base.
                    _usedSequenceList.Clear()
                End If
                _usedSequenceList.Add(testSequence)

                GenerateUniqueSeqNum = sequenceNumber
                Exit Function
            End If

            ' A repeat request for the same key returns the same base with the next suffix. The
            ' database can still hold that value, so the caller must retry on a duplicate key.
            Dim testSeq As UsedSequenceNumber = _usedSequenceList.Item(testSequence.Key)
            testSeq.UsedSuff += 1
            ' increment the suffix and see what that becomes.

            GenerateUniqueSeqNum = GenerateSeqNum(datUseDate, False, testSeq.UsedSuff)

        End Function

        ''' <summary>
        ''' Encodes seconds since 31/12/1899 as base-93 characters, most significant first, with the
        ''' suffix character last, padded to 6. Example ascending, count 100, suffix 0: digits 7 and
        ''' 1 plus suffix give "!(" &amp; Chr(34) before the reverse, and the padded, reversed
        ''' result is "!!!" &amp; Chr(34) &amp; "(!".
        ''' </summary>
        Protected Function GenerateSeqNum(ByVal datUseDate As Date, ByVal bSortUp As Boolean, ByVal iSuff As Integer) As String
            ' Take a date and add on a suffix number to make a unique key for a batch or GL deferment.
            ' Ascending sort presumed unless bSortUp is specified.
            ' POReceipt project has some devils to fight in this area to preserve Pervasive legacy stuff that won't
            ' be used ever in IxleVo. This original Pervasive code was not known for being fast and
            ' looking at it is a challenge in itself - but it works, so I've left it alone. Think about the maths before hitting it !
            Dim dStart As Date
            Dim dCount As Double
            Dim strReturn As String
            Dim Cdl As Integer

            ' First get the basic date part.
            dStart = #12/31/1899#
            ' Whole seconds. Five base-93 digits cover up to 93^5 - 1 = 6,956,883,692 seconds, so
            ' with the suffix the result stays at 6 characters.
            dCount = DateDiff("s", dStart, datUseDate)

            ' Set the convertion of it to ASCII values.
            If bSortUp = True Then
                ' The suffix repeats every 93 values (0 to 92). Descending maps it to 126 down to
                ' 34.
                Cdl = iMaxC - ((iSuff) Mod Difc)
            Else
                ' Ascending maps the suffix to 33 through 125.
                Cdl = iMinC + ((iSuff) Mod Difc)
            End If

            strReturn = Chr(Cdl)

            ' Emits the least significant digit first. StrReverse at the end restores the order.
            Do While dCount > 0
                If bSortUp = True Then
                    Cdl = iMaxC - Remainder(dCount, Difc)
                Else
                    Cdl = iMinC + Remainder(dCount, Difc)
                End If
                strReturn = strReturn & Chr(Cdl)
                dCount = Int(dCount / Difc)
            Loop

            ' Fill out the added data with a large value so that the dates sort properly.
            Do While Len(strReturn) < 6
                ' The pad lands on the most significant side after the reverse, so shorter counts
                ' still sort correctly against longer ones.
                strReturn = strReturn & If(bSortUp = True, "~", "!")
            Loop
            ' Return it in the correct format.
            GenerateSeqNum = StrReverse(strReturn)

        End Function
        ''' <summary>
        ''' Returns numerator mod denominator, computed in Double so it works for counts beyond the
        ''' Integer range.
        ''' </summary>
        Function Remainder(numerator As Double, denominator As Double) As Integer
            Dim tempDouble As Double
            tempDouble = numerator / denominator
            Remainder = denominator * (tempDouble - Int(tempDouble))
        End Function

        ''' <summary>
        ''' 126 - 33 = 93, the number base used by GenerateSeqNum.
        ''' </summary>
        Private Function Difc() As Integer
            Difc = iMaxC - iMinC
        End Function
#End Region


        ''' <summary>
        ''' The 32 columns here correspond one to one and in the same order with the 32 parameters
        ''' in CreateParameters. Change both together.
        ''' </summary>
        Private Function InsertSql() As String
            Dim insertStr As String = "INSERT INTO " & FullTableName("stquem") & _
                     "  ( batch_number,best_before_date,best_date_key,bin_number,concentration,conformity_ref,date_received,expiry_date,expiry_date_key,inspection_date,inspector_code,labour_cost,lot_number,overhead_cost,passed_inspection,prod_code,product,quantity,quantity_free,sell_by_date,sellby_date_key,sequence_number,serial_number,source_code,spare,sub_contract_cost,unit_cost,users_field_1,users_field_2,users_field_3,users_text_field,warehouse)"
            Dim valuesStr As String = " VALUES ( ?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"


            Return insertStr & valuesStr


        End Function

        Private Function CreateParameters() As Spring.Data.Common.IDbParameters

            Dim parameterBuilder As IDbParametersBuilder = CreateDbParametersBuilder()
            With parameterBuilder
                .Create().Name("batch_number").Type(DbType.String).Size(10)
                .Create().Name("best_before_date").Type(DbType.Date)
                .Create().Name("best_date_key").Type(DbType.String).Size(28)
                .Create().Name("bin_number").Type(DbType.String).Size(10)
                .Create().Name("concentration").Type(DbType.Double)
                .Create().Name("conformity_ref").Type(DbType.String).Size(20)
                .Create().Name("date_received").Type(DbType.Date)
                .Create().Name("expiry_date").Type(DbType.Date)
                .Create().Name("expiry_date_key").Type(DbType.String).Size(28)
                .Create().Name("inspection_date").Type(DbType.Date)
                .Create().Name("inspector_code").Type(DbType.String).Size(4)
                .Create().Name("labour_cost").Type(DbType.Double)
                .Create().Name("lot_number").Type(DbType.String).Size(10)
                .Create().Name("overhead_cost").Type(DbType.Double)
                .Create().Name("passed_inspection").Type(DbType.String).Size(1)
                .Create().Name("prod_code").Type(DbType.String).Size(20)
                .Create().Name("product").Type(DbType.String).Size(20)
                .Create().Name("quantity").Type(DbType.Double)
                .Create().Name("quantity_free").Type(DbType.Double)
                .Create().Name("sell_by_date").Type(DbType.Date)
                .Create().Name("sellby_date_key").Type(DbType.String).Size(28)
                ' Six characters, which fits both the date-based output and Format(n, "000000").
                .Create().Name("sequence_number").Type(DbType.String).Size(6)
                .Create().Name("serial_number").Type(DbType.String).Size(20)
                .Create().Name("source_code").Type(DbType.String).Size(10)
                .Create().Name("spare").Type(DbType.String).Size(6)
                .Create().Name("sub_contract_cost").Type(DbType.Double)
                .Create().Name("unit_cost").Type(DbType.Double)
                .Create().Name("users_field_1").Type(DbType.Double)
                .Create().Name("users_field_2").Type(DbType.Double)
                .Create().Name("users_field_3").Type(DbType.Double)
                .Create().Name("users_text_field").Type(DbType.String).Size(10)
                .Create().Name("warehouse").Type(DbType.String).Size(2)
            End With
            Return parameterBuilder.GetParameters()

        End Function

        ' Retrieve the highest sequence number for the warehouse and product from the stock batch file.
        ' The algorithm creates and returns the NEXT highest value to be saved.
        ' If a suffix is required to that value then that is just added on until a unique record is created.

        Public Sub Save(ByVal stBatchDTO As STBatchDTO) Implements ISTBatchDAO.Save

            ' Holds the last numeric sequence used. It is only read when the numeric format
            ' applies.
            Dim iOldSuff As Integer

            Dim strNewSeq As String
            Dim params As Spring.Data.Common.IDbParameters
            Dim insert As String


            params = CreateParameters()
            insert = ConvertParameterString(InsertSql(), params)

            Call SetParameters(params, stBatchDTO)

            ' For Sage, just get max and add 1 to it.

            ' For the purposes of this program, SQL should throw up whether a record with that
            ' key exists - right? So that an error will be thrown which can be used to try again.

            Dim warehousePrm = "  warehouse=@warehouse and product = @product "
            Dim parameterBuilder As DbParametersBuilder = New DbParametersBuilder(DbProvider)
            parameterBuilder.Create().Name("warehouse").Type(DbType.String).Value(stBatchDTO.Warehouse)
            parameterBuilder.Create().Name("product").Type(DbType.String).Value(stBatchDTO.Product)

            ' The string range picks out rows in the numeric format for this warehouse and
            ' product. With none, including a product that has no rows at all, the date-based
            ' format is used.
            Dim sCommand = "select count(*) from " & FullTableName("stquem") & " where sequence_number >= '000000' and sequence_number <= '999999' and" & warehousePrm
            Dim cnt = CType(AdoTemplate.ExecuteScalar(CommandType.Text, sCommand, parameterBuilder.GetParameters()), Integer)
            Dim useNewFormat = (cnt = 0)

            If (Not useNewFormat) Then
                sCommand = "select MAX(sequence_number) as NEXT_SEQ from " & FullTableName("stquem") & " where sequence_number >= '000000' and sequence_number <= '999999' and" & warehousePrm
                Dim oMaxObj = AdoTemplate.ExecuteScalar(CommandType.Text, sCommand, parameterBuilder.GetParameters())
                ' No rows gives 0, so numbering starts at 000001. Example: a max of "000041"
                ' yields 42 and then "000042".
                iOldSuff = If(IsDBNull(oMaxObj), 0, CInt(oMaxObj))
            End If

            ' With the save method in the business object, we can use Today's date.
            ' Just want a date here so need to shave off the time.
            Dim dtNow As Date
            dtNow = TodaysDate.FullDateTime(True)

            Dim attempts = 0
            Dim tryAgain As Boolean

            Do
                If (useNewFormat) Then
                    ' The suffix has only 93 distinct values. After 93 attempts the date is read
                    ' again and the count restarts.
                    If attempts > 92 Then
                        dtNow = TodaysDate.FullDateTime(True)
                        attempts = 0
                    End If
                    strNewSeq = GenerateUniqueSeqNum(stBatchDTO.Warehouse, stBatchDTO.Product, dtNow)
                Else
                    ' The numeric format steps up from the last tried value on each retry, so a
                    ' duplicate moves on to the next number.
                    iOldSuff += 1
                    strNewSeq = Format(iOldSuff, "000000")
                End If
                ' always set then in case the Save fails and the code loops to try again...
                params("@sequence_number").Value = strNewSeq
                tryAgain = False
                Try
                    ' The insert returns no useful value. Only a DuplicateKeyException causes a
                    ' retry; any other exception is rethrown.
                    AdoTemplate.ExecuteScalar(CommandType.Text, insert, params)

                Catch dError As Spring.Data.DuplicateKeyException
                    tryAgain = True

                Catch ex As Exception
                    ' Anything else.
                    Throw

                End Try
                attempts += 1
            Loop While tryAgain

        End Sub

        Private Sub SetParameters(params As Spring.Data.Common.IDbParameters, stBatchDTO As STBatchDTO)
            ' The Set*Param helpers take no parameter collection, so CurrentParams must be
            ' assigned before they are called.
            CurrentParams = params

            SetStringParam("batch_number", stBatchDTO.BatchNumber)
            SetDateParam("best_before_date", stBatchDTO.BestBeforeDate)
            SetStringParam("best_date_key", Datekey(stBatchDTO.Warehouse, stBatchDTO.Product, stBatchDTO.BestBeforeDate))
            SetStringParam("bin_number", stBatchDTO.BinNumber)
            SetDoubleParam("concentration", stBatchDTO.Concentration)
            SetStringParam("conformity_ref", stBatchDTO.ConformityReference)
            SetDateParam("date_received", stBatchDTO.DateReceived)
            SetDateParam("expiry_date", stBatchDTO.ExpiryDate)
            SetStringParam("expiry_date_key", Datekey(stBatchDTO.Warehouse, stBatchDTO.Product, stBatchDTO.ExpiryDate))
            SetDateParam("inspection_date", stBatchDTO.InspectionDate)
            SetStringParam("inspector_code", stBatchDTO.InspectorCode)
            SetDoubleParam("labour_cost", stBatchDTO.LabourCost)
            SetStringParam("lot_number", stBatchDTO.LotNumber)
            SetDoubleParam("overhead_cost", stBatchDTO.OverheadCost)
            ' Stored as a single character, Y or N.
            SetStringParam("passed_inspection", (IIf(stBatchDTO.PassedInspection, "Y", "N")))
            ' prod_code and product both receive the same Product value.
            SetStringParam("prod_code", stBatchDTO.Product)
            SetStringParam("product", stBatchDTO.Product)
            SetDoubleParam("quantity", stBatchDTO.Quantity)
            SetDoubleParam("quantity_free", stBatchDTO.QuantityFree)
            SetDateParam("sell_by_date", stBatchDTO.SellByDate)
            SetStringParam("sellby_date_key", Datekey(stBatchDTO.Warehouse, stBatchDTO.Product, stBatchDTO.SellByDate))
            ' Placeholder only. Save overwrites sequence_number on every attempt.
            SetStringParam("sequence_number", stBatchDTO.SequenceNumber)
            SetStringParam("serial_number", stBatchDTO.SerialNumber)
            SetStringParam("source_code", stBatchDTO.SourceCode)
            SetStringParam("spare", stBatchDTO.Spare)
            SetDoubleParam("sub_contract_cost", stBatchDTO.SubContractCost)
            SetDoubleParam("unit_cost", stBatchDTO.UnitCost)
            SetDoubleParam("users_field_1", stBatchDTO.UsersField1)
            SetDoubleParam("users_field_2", stBatchDTO.UsersField2)
            SetDoubleParam("users_field_3", stBatchDTO.UsersField3)
            SetStringParam("users_text_field", stBatchDTO.UsersTextField)
            SetStringParam("warehouse", stBatchDTO.Warehouse)

        End Sub

        ''' <summary>
        ''' Builds a 28-character key: warehouse padded to 2, product padded to 20, then the Julian
        ''' date in 6 digits. This matches the Size(28) of the *_date_key parameters.
        ''' </summary>
        Private Function Datekey(Warehouse As String, _
                    Product As String, _
                    dDate As Nullable(Of Date)) As String

            Dim lJulian As Long

            ' A missing date, or a negative Julian value, becomes 000000.
            If Not dDate.HasValue Then
                lJulian = 0
            Else
                lJulian = JulianDate(dDate.Value)
            End If
            If lJulian < 0 Then
                lJulian = 0
            End If

            ' Space throws when given a negative count, so a warehouse longer than 2 characters or
            ' a product longer than 20 fails here.
            Return Warehouse & Space(2 - Len(Warehouse)) _
                    & Product & Space(20 - Len(Product)) _
                    & Format(lJulian, "000000")

        End Function
    End Class

End Namespace
