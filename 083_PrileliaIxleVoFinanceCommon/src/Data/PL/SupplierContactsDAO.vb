' Points the shared contacts logic of ContactsBaseDAO at the supplier contacts table "plcontm",
' keyed by the "supplier" column. This class only overrides the table name and field name, so the
' reading and writing come from ContactsBaseDAO.
Imports System
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Data.Account
Imports Prilelia.IxleVo.Common.Types.Contacts
Imports Prilelia.IxleVo.Finance.Types.Contacts
Imports Prilelia.IxleVo.Finance.Common.DAO

Namespace Data.PL

#Region "DAO's"

    Public Class SupplierContactsDAO
        Inherits ContactsBaseDAO
        Implements ISupplierContactsDAO

        Public Sub New()
        End Sub

        Public Overrides ReadOnly Property TableName() As String
            Get
                Return FullTableName("plcontm")
            End Get
        End Property

        Public Overrides ReadOnly Property FieldName() As String
            Get
                Return "supplier"
            End Get
        End Property

    End Class

#End Region

End Namespace
