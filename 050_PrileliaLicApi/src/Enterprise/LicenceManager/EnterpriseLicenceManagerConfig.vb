' Adds five string settings to the inherited licence configuration, named like the five values
' that UserListEncoderParams requires.
Namespace Enterprise.LicenceManager
Public Class EnterpriseLicenceManagerConfig
    Inherits LicenceConfig


    Public Property UserIdColumnName As String

    Public Property ColumnSeparator As String

    Public Property RowSeparator As String

    Public Property InUseSymbol As String

    Public Property NotInUseSymbol As String

End Class
End Namespace
