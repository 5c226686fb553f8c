' Stores six analysis codes of up to ten characters each, implementing IAnalysisCodes. CopyFrom
' overwrites all six codes from another instance. HasValues reports whether any analysis is filled
' in, but it looks only at the first three codes.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes

Namespace Financial

    <DataContract(Namespace:="http://www.prilelia.example/IxleVo")>
    Public Class AnalysisCodesDTO
        Inherits BusinessDTO
        Implements IAnalysisCodes


        <DataMember()>
        <DTOField("Analysis 1", 10)> _
        Public Property Code1() As String Implements IAnalysisCodes.Code1
        <DataMember()>
        <DTOField("Analysis 2", 10)> _
         Public Property Code2() As String Implements IAnalysisCodes.Code2
        <DataMember()>
        <DTOField("Analysis 3", 10)> _
         Public Property Code3() As String Implements IAnalysisCodes.Code3
        <DataMember()>
        <DTOField("Analysis 4", 10)> _
         Public Property Code4() As String Implements IAnalysisCodes.Code4
        <DataMember()>
        <DTOField("Analysis 5", 10)> _
         Public Property Code5() As String Implements IAnalysisCodes.Code5
        <DataMember()>
        <DTOField("Analysis 6", 10)> _
        Public Property Code6() As String Implements IAnalysisCodes.Code6

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub CopyFrom(ByVal source As AnalysisCodesDTO)
            With source
                Me.Code1 = .Code1
                Me.Code2 = .Code2
                Me.Code3 = .Code3
                Me.Code4 = .Code4
                Me.Code5 = .Code5
                Me.Code6 = .Code6
            End With
        End Sub

        ''' <summary>
        ''' False only when Code1, Code2 and Code3 are all Nothing, empty or whitespace. Code4 to
        ''' Code6 are ignored, so Code1 " ", Code2 Nothing, Code3 "" and Code4 "X" still give False.
        ''' </summary>
        Public ReadOnly Property HasValues As Boolean
            Get
                If String.IsNullOrWhiteSpace(Me.Code1) And
                   String.IsNullOrWhiteSpace(Me.Code2) And
                   String.IsNullOrWhiteSpace(Me.Code3) Then
                    Return False
                End If
                Return True
            End Get
        End Property

    End Class
End Namespace
