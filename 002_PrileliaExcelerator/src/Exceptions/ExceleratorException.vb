' Defines ExceleratorException, derived from ApplicationException, and the specific exceptions
' built on it. Its constructors combine a message with a range name and, optionally, a line index,
' and record the range under the "range" key of the exception's Data dictionary. Each subclass
' only formats its own text and passes it to a base constructor. The subclasses cover a missing
' mandatory value or range, text too long for a property, invalid characters, a sublist larger
' than its range, a failed configuration save, and sheet validation failures.
Imports Prilelia.Excelerator.MetaData
Namespace Prilelia.Excelerator.Exceptions
    Public Class ExceleratorException
        Inherits ApplicationException
        Public Sub New(ByVal message As String)
            MyBase.new(message)
        End Sub
        ''' <summary>
        ''' The range goes both into the message text and into Data("range"), so a handler can read
        ''' it without parsing the message; ("Bad", "Totals") gives the message "Bad - Totals".
        ''' </summary>
        Public Sub New(ByVal message As String, ByVal range As String)
            MyBase.new(String.Format("{0} - {1}", message, range))
            MyBase.Data.Add("range", range)
        End Sub
        Public Sub New(ByVal message As String, ByVal ex As Exception)
            MyBase.New(message, ex)
        End Sub
        ''' <summary>
        ''' Chains to the (message, ex) constructor so the inner exception is kept, then stores the
        ''' range; unlike the (message, range) form, the range is not added to the message text.
        ''' </summary>
        Public Sub New(ByVal message As String, ByVal ex As Exception, ByVal Range As String)
            Me.New(message, ex)
            MyBase.Data.Add("range", Range)
        End Sub
        ''' <summary>
        ''' Example: ("Missing", "Qty", 3) gives "Missing - range 'Qty' at line:3", with "Qty" also
        ''' stored in Data.
        ''' </summary>
        Public Sub New(ByVal message As String, ByVal range As String, ByVal index As Integer)
            MyBase.New(String.Format("{0} - range '{1}' at line:{2}", message, range, index))
            MyBase.Data.Add("range", range)
        End Sub
    End Class
    Public Class AllKeyRangesAreHeadersException
        Inherits ExceleratorException
        Public Sub New(ByVal message As String, ByVal range As String)
            MyBase.New(message, range)
        End Sub
    End Class
    Public Class ExceleratorMandatoryDataMissing
        Inherits ExceleratorException
        ''' <summary>
        ''' Shared by all three constructors, so every variant starts with the same text and differs
        ''' only in the range and line suffix the base adds.
        ''' </summary>
        Private Const _messageText As String = "Mandatory value is missing"
        Public Sub New()
            MyBase.new(_messageText)
        End Sub
        Public Sub New(ByVal range As String)
            MyBase.new(_messageText, range)
        End Sub
        Public Sub New(ByVal range As String, ByVal index As Integer)
            MyBase.new(_messageText, range, index)
        End Sub
    End Class
    Public Class ExceleratorMandatoryRangeMissing
        Inherits ExceleratorException
        Private Const _messageText As String = "Range {0} ({1}) does not exist on the spreadsheet"
        ''' <summary>
        ''' The text comes from the field's RangeName and Description; passing Nothing raises
        ''' NullReferenceException while the message is being built.
        ''' </summary>
        Public Sub New(ByVal excelMeta As ExcelMetaDataField)
            MyBase.new(String.Format(_messageText, excelMeta.RangeName, excelMeta.Description))
        End Sub
    End Class
    Public Class ExceleratorStringOverrunException
        Inherits ExceleratorException
        Public Sub New(ByVal range As String, ByVal index As Integer)
            ' The range and index appear only in the message text; no "range" entry is added to
            ' Data.
            MyBase.new(String.Format("Text data found that is too big for the property for range {0} at index {1}", range, index))
        End Sub
    End Class
    Public Class ExceleratorInvalidCharsException
        Inherits ExceleratorException
        Public Sub New(ByVal rangeDesc As String, ByVal index As Integer)
            MyBase.new(String.Format("Invalid characters found in range {0} at row {1}", rangeDesc, index))
        End Sub
    End Class
    Public Class ExceleratorSublistRangeTooSmallException
        Inherits ExceleratorException
        Public Sub New(ByVal rangeName As String, ByVal numberOnData As Integer, ByVal rangeSize As Integer)
            MyBase.new(String.Format("{0} has {1} items stored but the range on the spreadsheet is only {2} rows", rangeName, numberOnData, rangeSize))
        End Sub
    End Class
    Public Class ExceleratorConfigSaveException
        Inherits ExceleratorException
        Public Sub New(ByVal saveEx As Exception)
            ' Embeds the save error's message in the new text and keeps saveEx as the
            ' InnerException.
            MyBase.new(String.Format("Error saving the configuration file:{0}", saveEx.Message), saveEx)
        End Sub
    End Class
    ''' <summary>
    ''' Base type for sheet-level checks, so one catch on it covers the missing mandatory-range and
    ''' key-range exceptions below.
    ''' </summary>
    Public Class SheetValidationException
        Inherits ExceleratorException
        Public Sub New(ByVal message As String)
            MyBase.new(message)
        End Sub
    End Class
    Public Class MandatoryRangeMissingExException
        Inherits SheetValidationException
        Public Sub New(ByVal rangeName As String)
            MyBase.New(rangeName & " is a mandatory range and is not present on the sheet")
        End Sub
    End Class
    Public Class KeyRangeMissingExException
        Inherits SheetValidationException
        Public Sub New(ByVal rangeName As String)
            MyBase.New("Key Range " & rangeName & " is not present on the sheet")
        End Sub
    End Class
End Namespace
