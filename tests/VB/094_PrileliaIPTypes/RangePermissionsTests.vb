Imports Prilelia.IP.Types
Imports Xunit

Namespace IPTypes

    Public Class RangePermissionsTests

        ' The Enterprise metadata merge finds a field's range rules by the field's full property name.
        <Fact>
        Public Sub RangeRulesAreFoundByRangeName()
            Dim list As New RangePermissionsList()
            list.Add(New BusinessRanges("Customer.Name") With {.IsMandatory = True})
            list.Add(New BusinessRanges("Customer.Account"))
            Assert.True(list.Contains("Customer.Name"))
            Assert.True(list("Customer.Name").IsMandatory)
            Assert.False(list.Contains("Customer.Balance"))
        End Sub

    End Class
End Namespace
