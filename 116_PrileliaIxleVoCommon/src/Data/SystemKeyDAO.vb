' Reads and writes rows of the sysdirm table, one string value per system key, through Spring's
' AdoTemplate. Reads carry a cache-results attribute and every write, plus the empty ClearCache,
' carries an invalidate attribute, all using the same cache name. The typed getters go through
' GetItem and GetKey, which turn a missing row into SystemKeyMissingException and wrap other
' failures in SystemKeyException. Overloads that take a default catch only the missing case and
' then parse the text as a Short, a YES/NO Boolean or a Double.
Imports Prilelia.API.Framework.Cache
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Spring.Caching
Imports Spring.Dao
Imports Spring.Data.Common
Imports Spring.Data.Generic

Namespace Data
	Public Class SystemKeyDAO
		Inherits SageBaseDAO
		Implements ISystemKeyDAO
		Implements IProjectProvider

		''' <summary>
		''' This single name links every caching and invalidating attribute in the class, so reads
		''' and writes target the same cache.
		''' </summary>
		Private Const _cacheName As String = "SystemKeyCache"
		Private Const _useTypeNameInCacheKey As Boolean = True

		Public Sub New()
			MyBase.New(SageModules.NA)
		End Sub

		<InvalidateCache(_cacheName)>
		Public Sub UpdateKey(ByVal systemKey As String, ByVal value As String) Implements ISystemKeyDAO.UpdateKey


			' The affected row count is ignored, so updating a key that has no row changes nothing
			' and raises no error.
			Dim sql As String = "Update " + FullTableName("sysdirm") + " SET key_value=@key_value Where system_key=@system_key"

			Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()

			' Both values are right-trimmed and sent as 10-character strings; a Nothing argument
			' fails at TrimEnd before any SQL runs.
			builder.Create.Name("system_key").Type(DbType.String).Size(10).Value(systemKey.TrimEnd())
			builder.Create.Name("key_value").Type(DbType.String).Size(10).Value(value.TrimEnd())

			AdoTemplate.ExecuteNonQuery(CommandType.Text, sql, builder.GetParameters())
		End Sub

		<InvalidateCache(_cacheName)>
		Public Sub CreateKey(systemKey As String, value As String, description As String) Implements ISystemKeyDAO.CreateKey

			' The positional insert depends on the table's column order: key, value, description,
			' then a fourth column left to its database default.
			Dim sql As String = "insert into " + FullTableName("sysdirm") + " values (@system_key, @key_value, @description, DEFAULT)"

			Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()

			builder.Create.Name("system_key").Type(DbType.String).Size(10).Value(systemKey.TrimEnd())
			builder.Create.Name("key_value").Type(DbType.String).Size(10).Value(value.TrimEnd())
			builder.Create.Name("description").Type(DbType.String).Size(50).Value(description.TrimEnd())

			AdoTemplate.ExecuteNonQuery(CommandType.Text, sql, builder.GetParameters())
		End Sub

		''' <summary>
		''' Simpler function to just see if it exists
		''' </summary>
		''' <param name="systemKey"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		<CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)>
		Public Function Exists(systemKey As String) As Boolean Implements ISystemKeyDAO.Exists
			Dim sql = String.Format("select count(*) from {0} where system_key=@system_key", FullTableName("sysdirm"))
			Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()
			' A Nothing key is sent as an empty string rather than failing, and unlike the other
			' queries no size is set.
			builder.Create.Name("system_key").Type(DbType.String).Value(If(systemKey, String.Empty))
			Dim result As Integer = CInt(AdoTemplate.ExecuteScalar(CommandType.Text, sql, builder.GetParameters()))
			DataAccessed += 1
			' The query uses count(*), so the method returns True for one or more matching rows
			' and False for none.
			Return result > 0
		End Function

		<InvalidateCache(_cacheName)>
		Public Sub UpdateOrCreateKey(systemKey As String, value As String) Implements ISystemKeyDAO.UpdateOrCreateKey
			Try
				' GetString is only a probe here: if it succeeds the row is updated, if the key is
				' missing the row is inserted with an empty description, and any other error is
				' rethrown.
				GetString(systemKey)
				'Just check for exceptions
				UpdateKey(systemKey, value)
			Catch ex As SystemKeyMissingException
				CreateKey(systemKey, value, "")
			Catch ex As Exception
				Throw
			End Try
		End Sub

		<CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)>
		Public Overridable Function GetKey(ByVal systemKey As String) As SystemKeyDTO Implements ISystemKeyDAO.GetKey

			Dim sql As String = "select system_key, key_value from " + FullTableName("sysdirm") + " where system_key=@system_key"

			Dim key As SystemKeyDTO

			Try
				' The counter is incremented before the query, so failed reads are counted too.
				DataAccessed += 1
				key = AdoTemplate.QueryForObject(Of SystemKeyDTO)(CommandType.Text, sql, New SystemKeyRowMapper(Of SystemKeyDTO)(), "system_key", DbType.String, 10, systemKey)
			Catch ex As EmptyResultDataAccessException
				' An empty result becomes SystemKeyMissingException, which the default-taking
				' callers catch. Every other failure, such as more than one row, is wrapped in
				' SystemKeyException and is never replaced by a default.
				Throw New SystemKeyMissingException(systemKey, ex)
			Catch ex As Exception
				Throw New SystemKeyException("Error reading value for " & systemKey & ".", ex)

			End Try

			Return key

		End Function

		Private Function GetItem(ByVal systemKey As String) As String
			' With no default, a missing key propagates SystemKeyMissingException to the caller.
			Return GetKey(systemKey).Value.TrimEnd()
		End Function

		Private Function GetItem(ByVal systemKey As String, ByVal defaultvalue As String) As String
			Dim result As String
			Try
				' The default replaces only a missing key; read errors still propagate.
				result = GetKey(systemKey).Value.TrimEnd()
			Catch ex As SystemKeyMissingException
				result = defaultvalue
			Catch ex As Exception
				Throw
			End Try
			Return result
		End Function

		<CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)>
		Public Function GetShort(ByVal key As String) As Short Implements ISystemKeyDAO.GetShort
			' CType parses the trimmed text, so "12" gives 12, while non-numeric text or a value
			' outside the Short range, such as "40000", throws.
			Return CType(GetItem(key), Short)
		End Function

		<CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)>
		Public Function GetShort(ByVal key As String, ByVal defaultvalue As Short) As Short Implements ISystemKeyDAO.GetShort
			Dim result As Short

			Try
				' The default covers only a missing key; a present but unparsable value still
				' throws.
				result = CType(GetItem(key), Short)
			Catch ex As SystemKeyMissingException
				result = defaultvalue
			Catch ex As Exception
				Throw
			End Try

			Return result
		End Function

		<CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)>
		Public Function GetString(ByVal key As String, ByVal defaultvalue As String) As String Implements ISystemKeyDAO.GetString
			Return GetItem(key, defaultvalue)
		End Function

		<CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)>
		Public Function GetStringDefaultToKey(ByVal key As String, ByVal defaultKey As String) As String Implements ISystemKeyDAO.GetStringDefaultToKey
			Dim result As String
			Try
				result = GetKey(key).Value.TrimEnd
			Catch ex As SystemKeyMissingException
				' If the fallback key is also missing, its SystemKeyMissingException escapes,
				' because an exception thrown inside a Catch block is not handled by the sibling
				' Catch.
				result = GetKey(defaultKey).Value.TrimEnd
			Catch ex As Exception
				Throw
			End Try
			Return result
		End Function

		<CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)>
		Public Function GetString(ByVal key As String) As String Implements ISystemKeyDAO.GetString
			Return GetItem(key)
		End Function


		<CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)>
		Private Function GetBool(ByVal key As String, ByVal useDefault As Boolean, ByVal defaultvalue As Boolean) As Boolean
			Dim result As Boolean = False
			Try
				' ToUpper makes the check case-insensitive, so "yes" or "Yes" give True. Any other
				' text, including blank, throws SystemKeyException, which is not the missing-key
				' type, so the default is not applied.
				Select Case GetItem(key).ToUpper()
					Case "YES"
						result = True
					Case "NO"
						result = False
					Case Else
						Throw New SystemKeyException("Error reading value for " & key & ".")
				End Select

			Catch ex As SystemKeyMissingException
				' The one-argument public overload passes False here, so a missing key propagates
				' instead of becoming a default.
				If useDefault Then
					Return defaultvalue
				Else
					Throw ex
				End If
			Catch ex As Exception
				Throw
			End Try
			Return result
		End Function

		<CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)>
		Public Function GetBool(ByVal key As String) As Boolean Implements ISystemKeyDAO.GetBool
			Return GetBool(key, False, False)
		End Function

		<CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)>
		Public Function GetBool(ByVal key As String, ByVal defaultvalue As Boolean) As Boolean Implements ISystemKeyDAO.GetBool
			Return GetBool(key, True, defaultvalue)
		End Function

		<CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)>
		Friend Function GetProject(ByVal project As String) As Boolean Implements IProjectProvider.GetProject
			' A project flag is a YES/NO key that reads as False when the key is missing.
			Return GetBool(project, False)
		End Function

		<CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)>
		Public Function GetDouble(ByVal key As String) As Double Implements ISystemKeyDAO.GetDouble
			Return GetDouble(key, False, 0)
		End Function

		<CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)>
		Public Function GetDouble(ByVal key As String, ByVal defaultvalue As Double) As Double Implements ISystemKeyDAO.GetDouble
			Return GetDouble(key, True, defaultvalue)
		End Function

		Private Function GetDouble(ByVal key As String, ByVal useDefault As Boolean, ByVal defaultvalue As Double) As Double
			Dim result As Double
			Dim value As Double

			Try
				' TryParse uses the current culture, so "2.5" gives 2.5 where the decimal point is
				' a dot. Unparsable text raises SystemKeyException and is not replaced by the
				' default.
				If Not Double.TryParse(GetItem(key), value) Then
					'Failed to convert?
					Throw New SystemKeyException(String.Format("Cannot convert value in system key {0} to double", key))
				End If
			Catch ex As SystemKeyMissingException
				If useDefault Then
					Return defaultvalue
				Else
					Throw ex
				End If

			Catch ex As Exception
				Throw
			End Try

			' Execution reaches this line only after a successful parse, because the default path
			' returns early and every other path throws.
			result = value

			Return result
		End Function

		''' <summary>
		''' The body is empty, so any effect of this method comes from its invalidate-cache
		''' attribute.
		''' </summary>
		<InvalidateCache(_cacheName)>
		Public Sub ClearCache() Implements ISystemKeyDAO.ClearCache
		End Sub

	End Class

	Public Class SystemKeyRowMapper(Of T As SystemKeyDTO)
		Implements IRowMapper(Of SystemKeyDTO)

		Public Function MapRow(ByVal reader As IDataReader, ByVal rowNum As Integer) As SystemKeyDTO Implements IRowMapper(Of SystemKeyDTO).MapRow

			' The ordinals 0 and 1 follow the column order of GetKey's select, and both strings
			' are trimmed; a NULL column would fail in GetString.
			Return CType(New SystemKeyDTO(
			  reader.GetString(0).Trim(),
			  False,
			  reader.GetString(1).Trim()), T)

		End Function
	End Class

	Public Class SystemKeyException
		Inherits DataException

		Public Sub New(ByVal message As String, ByVal ex As Exception)
			MyBase.New(message, ex)
		End Sub

		Public Sub New(ByVal message As String)
			MyBase.New(message)
		End Sub
	End Class

	''' <summary>
	''' This type derives from SystemKeyException, so handlers in this class catch it in its own
	''' clause before any general one.
	''' </summary>
	Public Class SystemKeyMissingException
		Inherits SystemKeyException

		Public Sub New(ByVal key As String, ByVal ex As Exception)
			MyBase.New("System key:" & key & " not found", ex)
		End Sub

		Public Sub New(ByVal key As String)
			MyBase.New("System key:" & key & " not found")
		End Sub
	End Class

	Public Class ProjectNotAllowedException
		Inherits SystemKeyException

		Public Sub New(ByVal systemKey As String)
			MyBase.New(String.Format("Cannot have system key {0} set to YES as this project is not support before Sage V6", systemKey))
		End Sub
	End Class

End Namespace
