Imports Prilelia.API.Framework.QueryBuilder
Imports Prilelia.API.Framework.QueryBuilder.Enums
Imports Prilelia.IxleVo.Common.Data

Namespace Data.PL
    ''' <summary>
    ''' Class that acts as the Query Builder of the CreditorAddressBook Enquiry View
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Class SupplierBrowseQueryBuilder
        Inherits MasterDataQueryBuilderBase

#Region " Variables and Constructors "

        ''' <summary>
        ''' Name of the main file that the CreditorAddressBook starts from
        ''' </summary>
        Private _MainTableName As String = "plsuppm"
        ''' <summary>
        ''' Name of the column that matches a particular expansion row with the main table
        ''' </summary>
        ''' <remarks>Not used for this Query Builder, keep default
        ''' Should not be necessary as there's only one Main Table and the query should return only one row</remarks>
        Private _KeyColumn As String = "supplier"

#End Region

#Region " Properties "
        ''' <summary>
        ''' Gets the Name of the Main Table of the Query
        ''' </summary>
        ''' <value>String containg the name of the Main Table from which the Query starts</value>
        ''' <remarks>The Query is built around this Main Table, so no parameter that isn't initially in this table is available
        ''' Modifying Join conditions before adding the parameters could change the behaviour of the leftjoin
        ''' Use SetJoinCondition carefully 
        ''' </remarks>
        Protected Overrides ReadOnly Property MainTableName() As String
            Get
                ' The alpha sort column in AddOrderBy is qualified with this name, so changing it
                ' moves the ordering to the new table. AddColumns lists its columns without a
                ' prefix, so only columns of this table can be selected.
                Return _MainTableName
            End Get
        End Property

        ''' <summary>
        ''' Gets the keycolumn that the query is using to obtain the expansion data
        ''' </summary>
        ''' <value>String containg the name of the column used as keycolumn for expansion queries</value>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property KeyColumn() As String
            Get
                ' Kept as "supplier", which AddColumns also selects. Each browse row therefore
                ' carries the value that expansion rows are matched on.
                Return _KeyColumn
            End Get
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' Creates the OrderBy clause of the Query
        ''' </summary>
        ''' <remarks>This method is called when the query is created for the initial select,
        ''' Define the Data you want to order the Query by</remarks>
        Public Overrides Sub AddOrderBy()
            'Add Orders Clause - request sorted by Alpha
            AddOrderBy(MainTableName & ".alpha", Sorting.Ascending)
        End Sub ' AddOrderBy

        ''' <summary>
        ''' Builds the part of the Query that defines the columns to select from the database
        ''' </summary>
        ''' <remarks>Define the columns that are included in the Query, because of the JOIN
        ''' you only need to specify the fields of the Main Table you want in the Dataset</remarks>
        Protected Overrides Sub AddColumns()
            'Add Select for fields needed from the main table
            SelectColumns("supplier,name,alpha,address1,address2,address3,address4,address5,address6")
        End Sub ' AddColumns

#End Region

    End Class
End Namespace
