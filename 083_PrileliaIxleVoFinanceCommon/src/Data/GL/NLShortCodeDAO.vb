Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Common.Data
Imports System.Data
Imports Prilelia.API.Framework.Cache

Namespace Data.GL

            ''' <summary>
            ''' DAO For managing records in the NLShortCode file (nlcodem)
            ''' </summary>
            ''' <remarks></remarks>
            Public Class NLShortCodeDAO
                Inherits SageBaseDAO
                Implements INLShortCodeDAO

#Region " Class Variables "
                ''' <summary>
                ''' The cached Exist and GetCode share this cache name. The second attribute
                ''' argument asks for the type name in the cache key.
                ''' </summary>
                Private Const _cacheName As String = "SageCompanyCache"
                Private Const _useTypeNameInCacheKey As Boolean = True
#End Region

#Region " Constructor "

                Public Sub New()
                    MyBase.New(Prilelia.IxleVo.Common.Types.SageModules.NominalLedger)
                End Sub

#End Region

#Region " Casher "
                Private _codeStructureProvider As CodeStructureProvider
                Public Property CodeStructureProvider() As CodeStructureProvider Implements INLShortCodeDAO.CodeStructureProvider
                    Get
                        Return Me._codeStructureProvider
                    End Get
                    Set(ByVal value As CodeStructureProvider)
                        Me._codeStructureProvider = value
                    End Set
                End Property

#End Region

#Region " Interface methods "


                ''' <summary>
                ''' Checks if the passed code exists 
                ''' </summary>
                ''' <param name="code"></param>
                ''' <returns></returns>
                ''' <remarks></remarks>
                <CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)> _
                Public Function Exist(ByVal code As String) As Boolean Implements INLShortCodeDAO.Exist
                    ' True when at least one nlcodem row has this posting code, so duplicate rows
                    ' still give True.
                    Dim theSQL As String = String.Empty

                    ' Counted on every call that reaches this body.
                    MyBase.DataAccessed += 1

                    ' Use the query builder to work out the SQL
                    Dim nlQuery As NLSCQueryBuilder = Me.CreateQueryBuilder(Of NLSCQueryBuilder)
                    nlQuery.SelectCount()
                    nlQuery.AddWhere("posting_code", "@code")

                    ' Get the 'Star Btn' restriction if required
                    Dim restriction As Prilelia.API.Framework.QueryBuilder.WhereClause = Me.AddRestriction
                    ' AddRestriction returns Nothing, so no extra condition is added. The check
                    ' still applies once it returns a clause.
                    If restriction IsNot Nothing Then
                        nlQuery.AddWhere(restriction)
                    End If

                    theSQL = nlQuery.BuildQuery

                    nlQuery = Nothing

                    ' The value binds to "@code" in the where clause and is declared here as a
                    ' 16-character string.
                    Dim dbVal As Integer = MyBase.AdoTemplate.ExecuteScalar(CommandType.Text, theSQL, "code", DbType.String, 16, code)

                    Return (dbVal > 0)
                End Function

                ''' <summary>
                ''' Get the Short Code that was passed
                ''' </summary>
                ''' <param name="code"></param>
                ''' <returns></returns>
                ''' <remarks></remarks>
                <CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)> _
                Public Function GetCode(ByVal code As String) As NLShortCodeDTO Implements INLShortCodeDAO.GetCode
                    ' Returns Nothing when no row matches the posting code.
                    Dim theSQL As String = String.Empty

                    MyBase.DataAccessed += 1

                    ' Use the query builder to work out the SQL
                    Dim nlQuery As NLSCQueryBuilder = Me.CreateQueryBuilder(Of NLSCQueryBuilder)
                    nlQuery.AddWhere("posting_code", "@code")

                    ' Get the 'Star Btn' restriction if required
                    Dim restriction As Prilelia.API.Framework.QueryBuilder.WhereClause = Me.AddRestriction
                    If restriction IsNot Nothing Then
                        nlQuery.AddWhere(restriction)
                    End If

                    theSQL = nlQuery.BuildQuery

                    nlQuery = Nothing

                    ' Here the code parameter is declared as 16 characters, as in Exist.
                    Dim dbObjects As IList(Of NLShortCodeDTO) = MyBase.AdoTemplate.QueryWithRowMapper(Of NLShortCodeDTO)(CommandType.Text, theSQL, New NLShortCodeMapper, "code", DbType.String, 16, code)

                    Dim dto As NLShortCodeDTO = Nothing
                    If dbObjects IsNot Nothing Then
                        ' Rows for the same posting code merge into the first row's DTO, with
                        ' later nominal lines appended in row order. Rows with 3 and 2 split lines
                        ' give one DTO with 5.
                        For Each dbDTO As NLShortCodeDTO In dbObjects
                            If dto Is Nothing Then
                                'the first time we want to return this record to the caller
                                dto = dbDTO
                            Else
                                'otherwise we will add the detail rows onto the returning dto
                                'so we return one dto for the single posting code
                                For Each detailDTO As NLShortCodeDetailDTO In dbDTO.NominalCodeList
                                    dto.NominalCodeList.Add(detailDTO)
                                Next
                            End If
                        Next
                    End If

                    Return dto

                End Function

                ' Get all shortcodes (used for download process)
                Public Function GetCodes() As List(Of NLShortCodeDTO) Implements INLShortCodeDAO.GetCodes
                    ' Returns an empty list, never Nothing, when nlcodem has no rows.
                    Try
                        ' Declare variables
                        Dim myCodeList As New List(Of NLShortCodeDTO)

                        ' Get the short codes
                        Dim theSQL As String = "select " _
                                               & " posting_code, description from " _
                                               & MyBase.FullTableName("nlcodem")

                        ' set data range restriction appended
                        Dim whereClause As String = AddRestrictions()
                        ' A blank restriction adds nothing. Any other text is appended after a
                        ' single space as given, so an override must return a complete clause
                        ' including its keyword.
                        theSQL &= If(String.IsNullOrWhiteSpace(whereClause), String.Empty, " " & whereClause)

                        Dim dbResults As DataSet = MyBase.GetData(theSQL)

                        If dbResults.Tables(0).Rows.Count > 0 Then
                            For Each row As DataRow In dbResults.Tables(0).Rows
                                myCodeList.Add(BuildDTO(row))
                            Next
                        End If
                        Return myCodeList
                    Catch ex As Exception
                        Throw
                    End Try
                End Function

                ''' <summary>
                ''' Only the posting code and description are set, and nominal split lines are not
                ''' loaded. Trailing padding is trimmed from both values.
                ''' </summary>
                Private Function BuildDTO(ByVal row As DataRow) As NLShortCodeDTO
                    Dim nlShortCode As New NLShortCodeDTO()
                    nlShortCode.ShortCode = row.Item("posting_code").ToString().TrimEnd()
                    nlShortCode.Description = row.Item("description").ToString().TrimEnd()
                    Return nlShortCode
                End Function

#End Region

                ''' <summary>
                ''' Used by Exist and GetCode. Nothing means no extra condition, and it is not
                ''' Overridable.
                ''' </summary>
                Protected Function AddRestriction() As Prilelia.API.Framework.QueryBuilder.WhereClause
                    ' No restriction yet to be applied (but may have to limit browse to the appropriate bank type buttons)
                    Return Nothing
                End Function

                ''' <summary>
                ''' Used by GetCodes. Empty or whitespace means no restriction.
                ''' </summary>
                Protected Overridable Function AddRestrictions() As String
                    Return String.Empty
                End Function

            End Class

End Namespace
