' Holds the values for a calendar check. The start and end appear both as strings and as Date
' values, alongside year, period and From/STo strings. Each property is a bare getter and setter
' over its own field. The string and Date forms of a date are therefore never converted or kept in
' step, so a caller that needs both must set both.
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.API.Types

Public Class CalenderCheckDTO

#Region " Private Variables "

    Private _sStartDate As String
    Private _sEndDate As String
    Private _startDate As Date
    Private _endDate As Date
    Private _currentYear As String
    Private _currentPeriod As String
    Private _startPeriod As String
    Private _endPeriod As String
    Private _from As String
    Private _to As String

#End Region

    Sub New()
    End Sub

#Region " Public Members "

Public Property SStartDate() As String
Get
Return _sStartDate
End Get
Set(ByVal value As String)
_sStartDate = value
End Set
End Property

Public Property SEndDate() As String
Get
Return _sEndDate
End Get
Set(ByVal value As String)
_sEndDate = value
End Set
End Property

''' <summary>
''' Date is a value type, so an unset StartDate or EndDate reads as Date.MinValue rather than
''' Nothing.
''' </summary>
Public Property StartDate() As Date
Get
Return _startDate
End Get
Set(ByVal value As Date)
_startDate = value
End Set
End Property

Public Property EndDate() As Date
Get
Return _endDate
End Get
Set(ByVal value As Date)
_endDate = value
End Set
End Property

Public Property CurrentYear() As String
Get
Return _currentYear
End Get
Set(ByVal value As String)
_currentYear = value
End Set
End Property

Public Property CurrentPeriod() As String
Get
Return _currentPeriod
End Get
Set(ByVal value As String)
_currentPeriod = value
End Set
End Property

Public Property StartPeriod() As String
Get
Return _startPeriod
End Get
Set(ByVal value As String)
_startPeriod = value
End Set
End Property

Public Property EndPeriod() As String
Get
Return _endPeriod
End Get
Set(ByVal value As String)
_endPeriod = value
End Set
End Property

Public Property From() As String
Get
Return _from
End Get
Set(ByVal value As String)
_from = value
End Set
End Property

''' <summary>
''' Reads and writes _to. The property is named STo because To is a reserved word in Visual Basic.
''' </summary>
Public Property STo() As String
Get
Return _to
End Get
Set(ByVal value As String)
_to = value
End Set
End Property

#End Region

End Class
