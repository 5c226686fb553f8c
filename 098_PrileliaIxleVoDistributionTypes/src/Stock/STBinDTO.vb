' Describes one storage bin as a plain mutable object. It holds the code, status, comments and
' warehouse, plus an alpha code, three analysis codes, a volume with its unit, and a priority.
' Callers either use the empty constructor and set properties one by one, or pass the four core
' values to the second constructor, which leaves everything else at its default. The class has no
' serialization attributes and no base class, unlike StockBinDTO, which holds similar values but
' keeps its volume nullable.
Imports System
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes

Namespace Stock
  Public Class STBinDTO

    ''' <summary>
    ''' Leaves every string as Nothing, Volume at 0 and Status at the default value of BinStatus.
    ''' </summary>
    Sub New()
    End Sub

    ''' <summary>
    ''' Each assignment needs Me. because Visual Basic names are case-insensitive. A bare Code would
    ''' resolve to the parameter code and assign it to itself.
    ''' </summary>
    Sub New(ByVal code As String, ByVal status As BinStatus, ByVal comments As String, ByVal warehouse As String)
      Me.Code = code
      Me.Status = status
      Me.Comments = comments
      Me.Warehouse = warehouse
    End Sub

#Region "Class Attributes"
    Private _code As String
    Private _status As BinStatus
    Private _comments As String
    Private _warehouse As String
    Private _alphaCode As String
    Private _analysisCode1 As String
    Private _analysisCode2 As String
    Private _analysisCode3 As String
    ''' <summary>
    ''' Volume is a plain Double, so a bin with no volume set reads as 0. Copying from the nullable
    ''' Volume of StockBinDTO needs an explicit choice for the Nothing case.
    ''' </summary>
    Private _volume As Double
    Private _volumeUnit As String
    Private _priority As String

#End Region

#Region "Class Properties"
    Public Property Code() As String
      Get
        Return _code
      End Get
      Set(ByVal value As String)
        _code = value
      End Set
    End Property
    Public Property Status() As BinStatus
        Get
            Return _status
        End Get
        Set(ByVal value As BinStatus)
            _status = value
        End Set
    End Property
    Public Property Comments() As String
      Get
        Return _comments
      End Get
      Set(ByVal value As String)
        _comments = value
      End Set
    End Property
    Public Property Warehouse() As String
      Get
        Return _warehouse
      End Get
      Set(ByVal value As String)
        _warehouse = value
      End Set
    End Property
    Public Property AlphaCode() As String
      Get
        Return _alphaCode
      End Get
      Set(ByVal value As String)
        _alphaCode = value
      End Set
    End Property
    Public Property AnalysisCode1() As String
        Get
            Return _analysisCode1
        End Get
        Set(ByVal value As String)
            _analysisCode1 = value
        End Set
    End Property
    Public Property AnalysisCode2() As String
        Get
            Return _analysisCode2
        End Get
        Set(ByVal value As String)
            _analysisCode2 = value
        End Set
    End Property
    Public Property AnalysisCode3() As String
        Get
            Return _analysisCode3
        End Get
        Set(ByVal value As String)
            _analysisCode3 = value
        End Set
    End Property
    Public Property Volume() As Double
        Get
            Return _volume
        End Get
        Set(ByVal value As Double)
            _volume = value
        End Set
    End Property
    Public Property VolumeUnit() As String
        Get
            Return _volumeUnit
        End Get
        Set(ByVal value As String)
            _volumeUnit = value
        End Set
    End Property
    Public Property Priority() As String
        Get
            Return _priority
        End Get
        Set(ByVal value As String)
            _priority = value
        End Set
    End Property

#End Region

  End Class
End Namespace
