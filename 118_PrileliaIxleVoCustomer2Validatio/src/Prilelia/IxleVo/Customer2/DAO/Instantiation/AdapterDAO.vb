Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types

Namespace Global.Prilelia.IxleVo.Customer2.DAO.Instantiation

    ''' <summary>
    ''' Base of the customer module's DAOs: the company's sales ledger database, reached through
    ''' Adapter.
    ''' </summary>
    Public MustInherit Class AdapterDAO
        Inherits SageBaseDAO

        Protected Sub New()
            MyBase.New(SageModules.AR)
        End Sub

        Protected ReadOnly Property Adapter As DAOAdapter
            Get
                Return New DAOAdapter(AdoTemplate)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The DAO's way into the database: SpringTemplate runs its commands on the DAO's AdoTemplate.
    ''' </summary>
    Public Class DAOAdapter
        Public Sub New(template As Spring.Data.Generic.AdoTemplate)
            SpringTemplate = New SpringTemplateAdapter(template)
        End Sub

        Public ReadOnly Property SpringTemplate As SpringTemplateAdapter
    End Class

    Public Class SpringTemplateAdapter
        Private ReadOnly _template As Spring.Data.Generic.AdoTemplate

        Public Sub New(template As Spring.Data.Generic.AdoTemplate)
            _template = template
        End Sub

        ''' <summary>
        ''' Runs the command once and returns its scalar as T. Each entry of the list gives its
        ''' values as parameters, in the list's (sorted) order, named after its key without spaces
        ''' ("Credit Notes" gives @CreditNotes; a second value of the entry @CreditNotes2).
        ''' </summary>
        Public Function ExecuteScalar(Of T)(commandType As CommandType, commandText As String, parameters As SortedList(Of String, Object())) As T
            Dim dbParameters = _template.CreateDbParameters()
            For Each entry In parameters
                For i = 0 To entry.Value.Length - 1
                    dbParameters.AddWithValue(entry.Key.Replace(" ", "") & If(i = 0, "", CStr(i + 1)), entry.Value(i))
                Next
            Next
            Return CType(Convert.ChangeType(_template.ExecuteScalar(commandType, commandText, dbParameters), GetType(T)), T)
        End Function
    End Class
End Namespace

Namespace Global.Prilelia.IxleVo.Customer2.DAO.Implementation
    Partial Public Class SLItemDAO
        Inherits Instantiation.AdapterDAO
    End Class
End Namespace
