Imports Spring.Data.Common
Imports Prilelia.IxleVo.Finance.Common.Data.SL
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.API.Common.Data
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types

Namespace Data.PL

	''' <summary>
	''' DAO for the plbataud table
	''' </summary>
	Public Class PLBataudDAO
		Inherits SageBaseDAO
		Implements IPLBataudDAO

#Region " Constructors "

		''' <summary>
		''' default constructor, builds the database connection based on the data source key
        ''' for this module
		''' </summary>
		''' <remarks></remarks>
		Public Sub New()
            ' Unlike the other PL DAOs here, this constructor is public, so the class can be
            ' created directly with New.
            MyBase.New(SageModules.PL)
		End Sub ' New

#End Region

#Region " Methods "


		''' <summary>
		''' Insert a plbataud record into the database
		''' </summary>
		''' <returns>Boolean indicating success</returns>
		''' <remarks></remarks>
		Public Function Insert(plBataud As PLBataudDTO) As Boolean Implements IPLBataudDAO.Insert
			Try
				Dim builder As IDbParametersBuilder = Me.CreateDbParametersBuilder()
				With builder
					' BatchNo, Batchstat, Batchtype and Spare must all be non-null, because
					' TrimEnd throws on Nothing and the exception reaches the caller. Trailing
					' spaces are removed before storing.
					.Create().Name("batchno").Type(System.Data.DbType.String).Value(plBataud.BatchNo.TrimEnd())
					.Create().Name("batchstat").Type(System.Data.DbType.String).Value(plBataud.Batchstat.TrimEnd())
                    .Create().Name("batchtype").Type(System.Data.DbType.String).Value(plBataud.Batchtype.TrimEnd())
                    .Create().Name("spare").Type(System.Data.DbType.String).Value(plBataud.Spare.TrimEnd())
                End With

                ' A plain insert. An existing row with the same batchno is not deleted first,
                ' unlike PLAnalDAO.Insert.
                Dim ltc As String = "INSERT INTO " & Me.FullTableName("plbataudm") & " (batchno,batchstat,batchtype,spare) VALUES (@batchno,@batchstat,@batchtype,@spare)"
                Me.AdoTemplate.ExecuteNonQuery(System.Data.CommandType.Text, ltc, builder.GetParameters())
                Return True
			Catch ex As Exception
				Throw
			End Try
		End Function ' Insert

        ''' <summary>
        ''' Updates a plbataud record into the database
        ''' </summary>
        ''' <returns>Boolean indicating success</returns>
        ''' <remarks>The batchno does not change in this function as this is the key to the table</remarks>
        Public Function Update(plBataud As PLBataudDTO) As Boolean Implements IPLBataudDAO.Update
            Try
                Dim builder As IDbParametersBuilder = Me.CreateDbParametersBuilder()
                With builder
                    ' Batchstat, Batchtype and Spare must be non-null. Only BatchNo falls back to
                    ' an empty string.
                    .Create().Name("batchstat").Type(System.Data.DbType.String).Value(plBataud.Batchstat.TrimEnd())
                    .Create().Name("batchtype").Type(System.Data.DbType.String).Value(plBataud.Batchtype.TrimEnd())
                    .Create().Name("spare").Type(System.Data.DbType.String).Value(plBataud.Spare.TrimEnd())
                    .Create().Name("batchno").Type(System.Data.DbType.String).Value(If(plBataud.BatchNo, ""))
                End With

                Dim ltc As String = " update " & Me.FullTableName("plbataudm") & " set batchstat = @batchstat, batchtype = @batchtype, spare = @spare where batchno = @batchno"
                ' The affected-row count is ignored, so True is returned even when no row has this
                ' batchno.
                Me.AdoTemplate.ExecuteNonQuery(System.Data.CommandType.Text, ltc, builder.GetParameters())
                Return True
            Catch ex As Exception
                Throw
            End Try
        End Function ' Update

        ''' <summary>
        ''' Delete a plbataudm record
        ''' </summary>
        ''' <param name="plBataud">the plBataud DTO</param>
        ''' <returns>boolean value indicating whether the record was deleted or not</returns>
        ''' <remarks></remarks>
        Public Function Delete(plBataud As PLBataudDTO) As Boolean Implements IPLBataudDAO.Delete
            Try
                Dim builder As IDbParametersBuilder = Me.CreateDbParametersBuilder()
                With builder
                    .Create().Name("batchno").Type(System.Data.DbType.String).Value(If(plBataud.BatchNo, ""))
                End With

                Dim ltc As String = " delete from " & Me.FullTableName("plbataudm") & " where batchno=@batchno"
                ' True is returned even when no row was deleted.
                Me.AdoTemplate.ExecuteNonQuery(System.Data.CommandType.Text, ltc, builder.GetParameters())
                Return True

            Catch ex As Exception
                Throw
            End Try
        End Function ' Delete

        ''' <summary>
        ''' Checks if BataudDTO already exists
        ''' </summary>
        ''' <returns>Boolean indicating whether the Bataud deto exists in the database</returns>
        ''' <remarks></remarks>
        Public Function Exist(batchno As String) As Boolean Implements IPLBataudDAO.Exist
            Try
                Dim builder As IDbParametersBuilder = Me.CreateDbParametersBuilder()
                With builder
                    .Create().Name("batchno").Type(System.Data.DbType.String).Value(If(batchno, ""))
                End With

                Dim ltc As String = String.Format("select count(*) from {0} where batchno=@batchno", Me.FullTableName("plbataudm"))
                ' Any count above zero means the batch exists, so duplicate batch numbers also
                ' give True.
                Return CInt(Me.AdoTemplate.ExecuteScalar(System.Data.CommandType.Text, ltc, builder.GetParameters())) > 0
            Catch ex As Exception
                Throw
            End Try
        End Function ' Exist

        ''' <summary>
        ''' Get the data from the plbataudm table
        ''' </summary>
        ''' <param name="batchoNo">Specify the batchono</param>
        ''' <remarks></remarks>
        Public Function GetData(batchoNo As String) As PLBataudDTO Implements IPLBataudDAO.GetData
            Dim builder As IDbParametersBuilder = Me.CreateDbParametersBuilder()
            With builder
                .Create().Name("batchno").Type(System.Data.DbType.String).Value(If(batchoNo, ""))
            End With
            Dim ltc As String = "select * from " & Me.FullTableName("plbataudm") & " where batchno = @batchno"
            Dim ds As DataSet = Me.AdoTemplate.DataSetCreateWithParams(System.Data.CommandType.Text, ltc, builder.GetParameters())
            ' When nothing matches, an empty DTO is returned, never Nothing. Callers that must
            ' tell the cases apart should use Exist.
            Dim lRet As New PLBataudDTO

            If (ds.Tables(0).Rows.Count > 0) Then
                ' Only the first row is used if several rows share the batchno.
                Dim row As DataRow = ds.Tables(0).Rows(0)
                lRet = BuildDTO(row)
            End If

            Return lRet

        End Function ' GetData

#End Region

#Region " Private Methods "

        ''' <summary>
        ''' Build the DTO from the database record
        ''' </summary>
        ''' <returns>the populated plbataud DTO object</returns>
        ''' <remarks></remarks>
        Private Function BuildDTO(row As DataRow) As PLBataudDTO
            ' A DBNull in any of these four columns makes CType throw. Other columns returned by
            ' select * are ignored.
            Return New PLBataudDTO With {.BatchNo = CType(row.Item("batchno"), String), .Batchstat = CType(row.Item("batchstat"), String), .Batchtype = CType(row.Item("batchtype"), String), .Spare = CType(row.Item("spare"), String)}

        End Function ' BuildDTO

#End Region

	End Class
End Namespace
