' RangeStatus records one property's range size, whether the range is used as a header, and what
' it refers to. RangeStatusList keys these records by the property's full name, so each name can
' appear only once.
Imports Prilelia.Excelerator.Exceptions
Imports Prilelia.Excelerator.MetaData

Namespace Prilelia.Excelerator.SpreadsheetInterface
    Public Class RangeStatus
        Public Property PropertyName() As PropertyName
        Public Property RangeSize() As Integer
        Public Property UsedAsHeader() As Boolean
        Public Property RefersTo() As String

        ''' <summary>
        ''' Chains to the two-argument constructor; the one-argument form leaves RangeSize at 0 and
        ''' UsedAsHeader at False.
        ''' </summary>
        Public Sub New(propertyName As PropertyName, rangeSize As Integer, usedAsHeader As Boolean)
            Me.New(propertyName, rangeSize)
            _UsedAsHeader = usedAsHeader
        End Sub

        Public Sub New(propertyName As PropertyName, rangeSize As Integer)
            _PropertyName = propertyName
            _RangeSize = rangeSize
        End Sub

        Public Sub New(propertyName As PropertyName)
            _PropertyName = propertyName
        End Sub

    End Class
    Public Class RangeStatusList
        Inherits ObjectModel.KeyedCollection(Of String, RangeStatus)

        ''' <summary>
        ''' The key is read when an item is added: a duplicate FullName makes Add throw, and
        ''' changing PropertyName afterwards leaves the stored key stale.
        ''' </summary>
        Protected Overrides Function GetKeyForItem(item As RangeStatus) As String
            Return item.PropertyName.FullName
        End Function

        ''' <summary>
        ''' Turns the lambda into a full property name, then replaces KeyNotFoundException with an
        ''' ExceleratorException naming that property; any other exception is rethrown unchanged.
        ''' </summary>
        Public Shadows Function Item(Of T)(ByVal expression As System.Linq.Expressions.Expression(Of Func(Of T, Object))) As RangeStatus
            Dim propertyName As String = Utils.GetFullPropertyName(expression)
            Try
                Return MyBase.Item(propertyName)
            Catch KeyNotFoundEx As KeyNotFoundException
                Throw New ExceleratorException("Attempt to access excel range: " & propertyName & " that does not exist on the list")
            Catch ex As Exception
                Throw
            End Try
        End Function

        Public Shadows Function Item(key As String) As RangeStatus
            Return MyBase.Item(key)
        End Function
    End Class

End Namespace
