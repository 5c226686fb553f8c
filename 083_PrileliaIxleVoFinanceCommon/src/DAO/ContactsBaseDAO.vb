' Reads and writes the five contact slots kept on one row per account in a contacts table.
' Subclasses supply the table and key column through TableName and FieldName. GetData maps that
' row into one ContactDTO per filled slot and records the slot number in ArrayOffset. InsertRow
' and UpdateRow work the other way: they blank all fifteen slot parameters from CreateParameters,
' then write each DTO back into the slot its ArrayOffset names. Delete removes the account's whole
' row. Every statement is built from TableName and FieldName, so a subclass must override both
' before any method here runs.
Imports Prilelia.API.Framework
Imports Prilelia.API.Framework.Data
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Common.Data
Imports Spring.Data.Common
Imports Prilelia.IxleVo.Common.Types

Namespace DAO
    Public MustInherit Class ContactsBaseDAO
        Inherits SageBaseDAO
        Implements IContactsBaseDAO

        Public Sub New()
            MyBase.New(SageModules.Finance) ' all child classes are in finance
        End Sub

        ''' <summary>
        ''' table name in database - for instance cncontm, cnsuppm, scontr
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable ReadOnly Property TableName() As String Implements IContactsBaseDAO.TableName
            Get
                ' Empty in the base class; a subclass returns the real table, because every
                ' statement in this class puts it straight into the SQL text.
                Return ""
            End Get
        End Property

        ''' <summary>
        ''' primary key field in table -- account_code, accnt_pay, supp_code
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable ReadOnly Property FieldName() As String Implements IContactsBaseDAO.FieldName
            Get
                ' Empty in the base class; wherever it is used, trailing spaces are trimmed, both
                ' as the key column name and as the key parameter name.
                Return ""
            End Get
        End Property

        ''' <summary>
        ''' Maps a single table row to a list rather than to one DTO: the five slot column groups
        ''' become up to five ContactDTOs.
        ''' </summary>
        Private Class ContactDTORowMapper(Of T As List(Of ContactDTO))
            Implements Spring.Data.Generic.IRowMapper(Of List(Of ContactDTO))

            Public Function MapRow(ByVal reader As System.Data.IDataReader, ByVal rowNum As Integer) As System.Collections.Generic.List(Of ContactDTO) Implements Spring.Data.Generic.IRowMapper(Of Global.System.Collections.Generic.List(Of ContactDTO)).MapRow

                Dim dtos As New List(Of ContactDTO)

                Dim r As NullMappingDataReader = reader
                ' Slots are numbered 1 to 5 to match the column suffixes; for example, slot 3
                ' reads contact_name3, position3 and telephone3.
                For i As Integer = 1 To 5
                    Dim contactname As String = r.GetString("contact_name" & i)

                    Dim dto As New ContactDTO
                    ' A slot whose name is empty or whitespace counts as unused and is skipped,
                    ' even if its position or telephone hold text. So a row with names only in
                    ' slots 2 and 4 gives two DTOs, with ArrayOffset 2 and 4.
                    If Not String.IsNullOrWhiteSpace(contactname) Then
                        dto.Name = contactname

                        dto.Position = r.GetString("position" & i)
                        dto.Telephone = r.GetString("telephone" & i)

                        dto.ArrayOffset = i
                        dtos.Add(dto)

                    End If

                Next

                Return dtos

            End Function

        End Class

        Public Overridable Function GetData(ByVal account As String) As List(Of ContactDTO) Implements IContactsBaseDAO.GetData

            'explicitly define parameters
            Dim sql As String = String.Format("select * from {0} where {1} = @{1}", TableName, FieldName.TrimEnd())
            Try
                ' QueryForObject expects one row; when the account has none, Spring raises
                ' EmptyResultDataAccessException, which is turned into an empty list. The account
                ' is passed as given, without the trimming that InsertRow and Delete apply.
                Return Me.AdoTemplate.QueryForObject(Of List(Of ContactDTO))(CommandType.Text, sql, New ContactDTORowMapper(Of List(Of ContactDTO)),
                                                                         FieldName.TrimEnd(), DbType.String, 8, account)
            Catch ex As Spring.Dao.EmptyResultDataAccessException
                Return New List(Of ContactDTO)
            End Try

        End Function

        'create the parameters for insert and update
        Public Overridable Sub InsertRow(ByVal account As String, ByVal contacts As List(Of ContactDTO)) Implements IContactsBaseDAO.InsertRow
            Dim dbparams As IDbParameters = CreateParameters()
            Dim sql As String = String.Format("insert into {0}([{1}],[contact_name1],[contact_name2],[contact_name3],[contact_name4],[contact_name5],[position1],[position2],[position3],[position4],[position5],[telephone1],[telephone2],[telephone3],[telephone4],[telephone5]) VALUES(@{1},@contact_name1,@contact_name2,@contact_name3,@contact_name4,@contact_name5 ,@position1,@position2,@position3,@position4,@position5,@telephone1,@telephone2,@telephone3,@telephone4,@telephone5)", TableName, FieldName.TrimEnd())

            dbparams("@" & FieldName.TrimEnd()).Value = (account.TrimEnd)
            ' Every slot starts blank, so a slot with no DTO in contacts is written as an empty
            ' string rather than left unset.
            For i = 1 To 5
                dbparams("@" & "contact_name" & i).Value = ""
                dbparams("@" & "position" & i).Value = ""
                dbparams("@" & "telephone" & i).Value = ""
            Next

            For Each contact As ContactDTO In contacts

                ' ArrayOffset picks the slot, so it must be 1 to 5 to match a created parameter.
                ' If two DTOs share an offset, the later one's values stay in that slot. An empty
                ' contacts list writes five blank slots.
                Dim offSet As Integer = contact.ArrayOffset

                dbparams("@" & "contact_name" & offSet).Value = contact.Name.GetValueOrDefault()
                dbparams("@" & "position" & offSet).Value = contact.Position.GetValueOrDefault()
                dbparams("@" & "telephone" & offSet).Value = contact.Telephone.GetValueOrDefault()

            Next

            Me.AdoTemplate.ExecuteScalar(CommandType.Text, sql, dbparams)

        End Sub

        ''' <summary>
        ''' Declares the key parameter at size 8 and the fifteen slot parameters: names and
        ''' telephones at size 20, positions at size 30. InsertRow and UpdateRow then look these
        ''' parameters up by name to set their values.
        ''' </summary>
        Protected Overridable Function CreateParameters() As IDbParameters

            'explicitly define parameters 
            Dim dbparameters As IDbParametersBuilder = CreateDbParametersBuilder()

            With dbparameters

                .Create().Name(FieldName.TrimEnd()).Type(DbType.String).Size(8)
                For i = 1 To 5
                    .Create().Name("contact_name" & i).Type(DbType.String).Size(20)
                    .Create().Name("position" & i).Type(DbType.String).Size(30)
                    .Create().Name("telephone" & i).Type(DbType.String).Size(20)

                Next

            End With

            Return dbparameters.GetParameters()

        End Function

        Public Overridable Sub Delete(ByVal account As String) Implements IContactsBaseDAO.Delete

            Dim strsql As String
            strsql = "delete from " & TableName & " where " & FieldName.TrimEnd & " = @" & FieldName.TrimEnd

            ' Removes the account's whole row, so all five slots go at once; the account is
            ' trimmed at the end before binding.
            Me.AdoTemplate.ExecuteScalar(CommandType.Text, strsql, FieldName.TrimEnd(), DbType.String, 8, account.TrimEnd)

        End Sub

        ''' <summary>
        ''' update the contacts for the account
        ''' </summary>
        ''' <param name="accountCode"></param>
        ''' <param name="contacts"></param>
        ''' <remarks></remarks>
        Public Sub UpdateRow(ByVal accountCode As String, ByVal contacts As List(Of ContactDTO)) Implements IContactsBaseDAO.UpdateRow
            ' Fills parameters exactly as InsertRow does, but the key is used only in the where
            ' clause. An account with no row is therefore left unchanged, and nothing is inserted.
            Dim dbparams As IDbParameters = CreateParameters()
            Dim sql As String = String.Format("update {0} set [contact_name1]=@contact_name1,[contact_name2]=@contact_name2,[contact_name3]=@contact_name3,[contact_name4]=@contact_name4,[contact_name5]=@contact_name5,[position1]=@position1,[position2]=@position2,[position3]=@position3,[position4]=@position4,[position5]=@position5,[telephone1]=@telephone1,[telephone2]=@telephone2,[telephone3]=@telephone3,[telephone4]=@telephone4,[telephone5]=@telephone5 where [{1}]=@{1}", TableName, FieldName.TrimEnd())

            dbparams("@" & FieldName.TrimEnd()).Value = (accountCode.TrimEnd)
            For i = 1 To 5
                dbparams("@" & "contact_name" & i).Value = ""
                dbparams("@" & "position" & i).Value = ""
                dbparams("@" & "telephone" & i).Value = ""
            Next

            For Each contact As ContactDTO In contacts

                Dim offSet As Integer = contact.ArrayOffset

                dbparams("@" & "contact_name" & offSet).Value = contact.Name.GetValueOrDefault()
                dbparams("@" & "position" & offSet).Value = contact.Position.GetValueOrDefault()
                dbparams("@" & "telephone" & offSet).Value = contact.Telephone.GetValueOrDefault()

            Next

            Me.AdoTemplate.ExecuteScalar(CommandType.Text, sql, dbparams)

        End Sub

    End Class

End Namespace
