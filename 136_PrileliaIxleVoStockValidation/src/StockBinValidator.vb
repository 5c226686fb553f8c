' Validates the bin number on a stock record: a blank bin passes, a non-blank bin must fit the
' length limit and the configured pattern, and a bin not yet known for the warehouse raises a
' warning whose chosen option decides the result. InternalValidate calls CheckBinFormat first,
' then asks the injected StockBinDAO whether the bin exists. OnWarningIgnored stores the picked
' option in _selectedOption, which InternalValidate reads once IgnoreWarning reports a match.
' Choosing Create appends the record's Stockbin to the bin list of its base DTO unless an equal
' bin is already listed there.
Imports Prilelia.API.Common.MetaData
Imports Prilelia.API.SystemException
Imports Prilelia.API.Types.MetaData
Imports Prilelia.API.Types.SystemException
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Common.Validation.Master
Imports Prilelia.IxleVo.Distribution.Common.Data.ST
Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Distribution.Types.DTO
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Finance.Common.Data.ST
Imports Prilelia.IxleVo.Stock

Public Class StockBinValidator
    Inherits MasterDTOWarningValidatorBase(Of StockDTO)

#Region "Properties"

#Region "Injected Properties"

    Public Property StockBinDAO() As IStockBinDAO
        Get
            Return _StockBinDAO
        End Get
        Set(ByVal value As IStockBinDAO)
            _StockBinDAO = value
        End Set
    End Property

#End Region

#Region "Variables"

    Private _StockBinDAO As IStockBinDAO
    ''' <summary>
    ''' Set only through OnWarningIgnored and read in InternalValidate after IgnoreWarning returns
    ''' True.
    ''' </summary>
    Private _selectedOption As WarningOption
    Private _PropertiesValidated As List(Of String)

#End Region

#End Region


    Public Sub New()
        MyBase.New()
        _PropertiesValidated = New List(Of String) From {"BinNumber"}
    End Sub

#Region "Protected Methods and Properties"

    Protected Overrides Function InternalValidate(ByVal stockDTO As StockDTO) As Boolean
        Dim result As Boolean = True
        With stockDTO

            ' Reset on every run so that only the Create branch below can leave the bin flagged as
            ' new.
            stockDTO.Stockbin.IsNew = False

            ' A new record with no bin is given an empty string so it takes the blank path below
            ' instead of failing later checks.
            If stockDTO.BinNumber Is Nothing AndAlso stockDTO.IsNew Then
                stockDTO.BinNumber = "" ' Same default as in Kero
            End If
            ' Set before any AddMessage call so every message raised here carries the warehouse
            ' and bin number.
            MessageParameters = New List(Of String) From {.Warehouse, .BinNumber}

            ' It is valid to leave Warehouse or BinNumber empty.
            If String.IsNullOrWhiteSpace(stockDTO.BinNumber) Then
                Return result
            ElseIf Not CheckBinFormat(stockDTO.BinNumber) Then
                Return False
            Else
                ' A bin that already exists for this warehouse is accepted without a warning.
                If StockBinDAO.Exist(stockDTO.Warehouse, stockDTO.BinNumber) And result Then
                    Return True
                ElseIf Not result Then
                    ' Default action is to not create
                    AddMessage("StockBinValidatorException.InvalidBin")
                    Return False
                Else
                    ' The Id values here must match the strings tested against _selectedOption
                    ' below.
                    Dim options As New List(Of WarningOption)
                    options.Add(New WarningOption() With {.Id = "Ignore", .OverrideText = "Ignore"})
                    options.Add(New WarningOption() With {.Id = "IgnoreAll", .OverrideText = "Ignore All"})
                    options.Add(New WarningOption() With {.Id = "Create", .OverrideText = "Create"})
                    Dim messageFound As Boolean = IgnoreWarning(stockDTO, RecordNotExistsID, options)
                    If messageFound = False Then
                        Return False
                    Else
                        If _selectedOption.Id = "Ignore" OrElse _selectedOption.Id = "IgnoreAll" Then
                            stockDTO.Stockbin.IsNew = False
                            result = True
                        ElseIf _selectedOption.Id = "Create" Then
                            ' Searches the shared bin list of the base DTO for the same warehouse
                            ' and bin, so several stock records that name one new bin add it only
                            ' once.
                            Dim binDTOList As List(Of StockBinDTO) = CType(stockDTO.BaseDTO, StockBaseDTO).StockBinList.Where(Function(x) x.Warehouse = .Warehouse And x.BinNumber = stockDTO.BinNumber).ToList
                            If binDTOList.Count = 0 Then

                                ' IsNew is ignored in kero
                                .Stockbin.IsNew = True
                                CType(.BaseDTO, StockBaseDTO).StockBinList.Add(.Stockbin)
                            Else
                                .Stockbin.IsNew = False
                            End If
                        Else
                            ' Any option Id other than the three offered is treated as a refusal
                            ' and reported as an invalid bin.
                            AddMessage(RecordNotExistsID)
                            result = False
                        End If
                        Return result
                    End If
                End If
            End If
        End With
    End Function

    Protected Overridable ReadOnly Property RecordNotExistsID() As String
        Get
            Return "StockBinValidatorException.InvalidBin"
        End Get
    End Property

    Public Function CheckBinFormat(ByVal binNo As String) As Boolean
        Dim validNo As String
        Dim i As Integer
        Dim shouldBeNumeric As Boolean
        Dim validLen As Integer

        validLen = Len(binNo)
        ' Bins longer than 10 characters are refused before the configured format is even read.
        If validLen > 10 Then
            AddMessage("StockBinValidatorException.BinLengthInvalid")
            Return False
        End If

        ' The format string read from the STBINFMT setting has one character per bin position: '#'
        ' needs a numeric character, '@' refuses one, and any other character accepts anything;
        ' for example, with format "@@###" the bin "AB123" passes but "A1123" fails at position 2.
        validNo = SageConfig.GetString("STBINFMT")
        validLen = Len(validNo)
        ' If valid format is empty then just return true.
        If validLen = 0 Then
            Return True
        ElseIf Len(binNo) > validLen Or Len(binNo) < validLen Then
            AddMessage("StockBinValidatorException.BinFormatInvalid", validNo)
            Return False
        End If

        ' Mid is 1-based, so positions run from 1 to the bin length.
        For i = 1 To Len(binNo)
            Dim binChar As String
            Dim formatChar As String
            binChar = Mid(binNo, i, 1)
            formatChar = Mid(validNo, i, 1)
            shouldBeNumeric = False
            If formatChar = "#" Then
                shouldBeNumeric = True
            ElseIf formatChar = "@" Then
                If IsNumeric(binChar) Then
                    AddMessage("StockBinValidatorException.BinFormatInvalid", validNo)
                    Return False
                End If
            End If

            If shouldBeNumeric Then
                If IsNumeric(binChar) = False Then
                    AddMessage("StockBinValidatorException.BinFormatInvalid", validNo)
                    Return False
                End If
            End If
        Next i

        Return True

    End Function

    Protected Overrides Sub OnWarningIgnored(ByVal optionChosen As WarningOption, ByVal warningDTO As WarningMessageDTO, ByVal objectToValidate As StockDTO)
        _selectedOption = optionChosen
    End Sub

    Protected Overrides ReadOnly Property PropertiesValidated() As List(Of String)
        Get
            Return _PropertiesValidated
        End Get
    End Property
#End Region

End Class
