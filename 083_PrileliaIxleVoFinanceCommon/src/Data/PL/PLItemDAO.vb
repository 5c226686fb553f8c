' Answers existence questions against the PL module's plitemm table. It checks for an
' our_reference value, for a supplier and item pair, or for any row of a supplier. Each method
' runs a parameterised count(*) query and returns True when the count is above zero. The first two
' return False for blank input without querying and rethrow database errors.
Imports Prilelia.API.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Data
Imports System.Data.SqlClient
Imports Spring.Data.Common

Namespace Data.PL
	Public Class PLItemDAO
		Inherits SageBaseDAO
		Implements IPLItemDAO


#Region " Constructors "
		''' <summary>
		''' base protected constructor, we need to go through the factory method
		''' </summary>
		''' <remarks></remarks>
		Protected Sub New()
			MyBase.New(SageModules.PL)
        End Sub ' New

#End Region

#Region " Methods "
		Public Function OurReferenceExist(ourreference As String) As Boolean Implements IPLItemDAO.OurReferenceExist
			Try
                ' Null, empty or all-space references return False at once, so no query is sent
                ' for them.
                If String.IsNullOrWhiteSpace(ourreference) Then
                    Return False
                End If

                Dim builder As IDbParametersBuilder = Me.CreateDbParametersBuilder()
                With builder
                    ' The reference is trimmed at both ends, so "  PO12 " is searched as "PO12".
                    .Create().Name("ourreference").Type(System.Data.DbType.String).Value(ourreference.Trim())
                End With

                Dim ltc As String = String.Format("select count(*) from " & Me.FullTableName("plitemm") & " where our_reference = @ourreference")

				Return CInt(Me.AdoTemplate.ExecuteScalar(System.Data.CommandType.Text, ltc, builder.GetParameters())) > 0

			Catch ex As Exception
				Throw
			End Try

		End Function ' OurReferenceExist

		Public Function SupplierExist(supplier As String, item As String) As Boolean Implements IPLItemDAO.SupplierExist
			Try
                If String.IsNullOrWhiteSpace(supplier) Then
                    Return False
                End If

                Dim builder As IDbParametersBuilder = Me.CreateDbParametersBuilder()
                With builder
                    .Create().Name("supplier").Type(System.Data.DbType.String).Value(supplier.Trim())
                    ' The supplier is trimmed at both ends but the item only at the end. An item
                    ' with leading spaces is matched as-is.
                    .Create().Name("item").Type(System.Data.DbType.String).Value(item.TrimEnd())
                End With

                Dim ltc As String = String.Format("select count(*) from " & Me.FullTableName("plitemm") & " where supplier = @supplier and item = @item")

				Return CInt(Me.AdoTemplate.ExecuteScalar(System.Data.CommandType.Text, ltc, builder.GetParameters())) > 0

			Catch ex As Exception
				Throw
			End Try
		End Function

        Public Function Exists(supplier As String) As Boolean Implements Common.Data.PL.IPLItemDAO.Exists
            Dim ltc As String = "select count(*) from " & Me.FullTableName("plitemm") & " where supplier = @supplier"
            ' Uses the single-parameter ExecuteScalar overload with a declared size of 8. Unlike
            ' the other checks, it passes the supplier untrimmed and without a blank check.
            Return Me.AdoTemplate.ExecuteScalar(System.Data.CommandType.Text, ltc, "supplier", System.Data.DbType.String, 8, supplier) > 0
        End Function

#End Region

    End Class ' PLItemDAO

End Namespace ' Prilelia.IxleVo.Finance.Common.Data.PL
