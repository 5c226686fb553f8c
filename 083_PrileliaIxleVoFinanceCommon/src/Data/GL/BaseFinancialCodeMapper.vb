' Maps one financial-code row, read through a NullMappingDataReader, onto a BaseFinancialCodeDTO.
' MapRow creates the DTO, casts the reader and hands both to the overridable MapData. Derived
' classes must name the code column through CodeColumnName. They may also rename the status and
' description columns through the overridable properties. All other column names are fixed in
' MapData.
Imports Prilelia.API.Framework.Data
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Spring.Data.Generic

Namespace Data.GL

    Public MustInherit Class BaseFinancialCodeMapper : Implements IRowMapper(Of BaseFinancialCodeDTO)

#Region " Public Methods "

        Public Function MapRow(ByVal reader As System.Data.IDataReader, ByVal rowNum As Integer) As BaseFinancialCodeDTO Implements Spring.Data.Generic.IRowMapper(Of BaseFinancialCodeDTO).MapRow
            Dim myDTO As New BaseFinancialCodeDTO

            Dim myReader As NullMappingDataReader = CType(reader, Spring.Data.Support.NullMappingDataReader)
            MapData(myDTO, myReader)

            Return myDTO
        End Function

#End Region

#Region " Overridable Methods "

        ''' <summary>
        ''' Override this to read extra columns into a subtype of the DTO. Call the base version so
        ''' the shared columns are still filled.
        ''' </summary>
        Protected Overridable Sub MapData(ByVal baseFinancialCodeDTO As BaseFinancialCodeDTO, ByVal nullReader As NullMappingDataReader)

            With baseFinancialCodeDTO
                ' The column name comes from the abstract property, so each code type reads its
                ' own key column.
                .Code = nullReader.GetString(CodeColumnName)
                .AlphaCode = nullReader.GetString("alpha_code")
                .Analysis1 = nullReader.GetString("analysis1")
                .Analysis2 = nullReader.GetString("analysis2")
                .Analysis3 = nullReader.GetString("analysis3")
                .Comments = nullReader.GetString("comments")
                .CurrencyCode = nullReader.GetString("currency_code")
                .Description = nullReader.GetString(DescriptionColumnName)

                ' Suspended is True only when the status column compares equal to "Y"; any other
                ' value, including an empty one, reads as not suspended.
                .Suspended = (nullReader.GetString(StatusColumnName) = "Y")

                'WP648 - populate the possible ledger code sub-elements
                With baseFinancialCodeDTO
                    ' element2 to element4 go into slots 0 to 2, so the DTO must already provide
                    ' at least three TrailingElements slots or these assignments fail.
                    .TrailingElements(0) = nullReader.GetString("element2")
                    .TrailingElements(1) = nullReader.GetString("element3")
                    .TrailingElements(2) = nullReader.GetString("element4")
                End With

            End With

        End Sub

#End Region

#Region " Overridable Properties "

        ''' <summary>
        ''' Defaults to "status"; override it where the table keeps the suspended flag under another
        ''' name.
        ''' </summary>
        Protected Overridable ReadOnly Property StatusColumnName() As String
            Get
                Return "status"
            End Get
        End Property

        Protected Overridable ReadOnly Property DescriptionColumnName() As String
            Get
                Return "description"
            End Get
        End Property

#End Region

#Region " Abstract Properties "

        ''' <summary>
        ''' Every concrete mapper must supply this, because MapData reads the code from it first.
        ''' </summary>
        Protected MustOverride ReadOnly Property CodeColumnName() As String

#End Region

    End Class

End Namespace
