Namespace Global.Prilelia.Sage200.Types.DAO

    ''' <summary>
    ''' Marks a data access object over Sage 200 objects (SageDAOBase and the DAO interfaces).
    ''' </summary>
    Public Interface ISageBaseDAO
    End Interface
End Namespace
