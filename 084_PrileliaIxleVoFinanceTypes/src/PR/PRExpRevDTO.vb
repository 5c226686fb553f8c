' Carries one record of expense/revenue settings as a data contract. Every member is a string
' defaulting to "", so a property that is never assigned is sent as an empty string rather than as
' null.
Imports System.Runtime.Serialization

Namespace PR

    ''' <summary>
    ''' Serialized data is bound to this contract namespace, so changing it breaks peers that still
    ''' use the current one.
    ''' </summary>
    <DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")> _
    Public Class PRExpRevDTO

        <DataMember()> _
        Public Property ActivePeriods1() As String = ""

        <DataMember()> _
        Public Property ActivePeriods2() As String = ""

        <DataMember()> _
        Public Property Chargeable() As String = ""

        <DataMember()> _
        Public Property Code() As String = ""

        <DataMember()> _
        Public Property Description() As String = ""

        <DataMember()> _
        Public Property ExpRevInd() As String = ""

        <DataMember()> _
        Public Property ExpenseGroup() As String = ""

        <DataMember()> _
        Public Property IntAnalysis1() As String = ""

        <DataMember()> _
        Public Property IntAnalysis2() As String = ""

    End Class
End Namespace
