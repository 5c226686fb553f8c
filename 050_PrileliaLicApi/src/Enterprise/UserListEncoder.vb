' Renders a list of enterprise products as a delimited text table of users against products.
' UserListEncoderParams holds the five non-null strings that control the output, and
' UserListEncoder uses them. The first row is the user id column name followed by each product
' code. Each later row is one distinct user, in sorted order, followed by an in-use or not-in-use
' symbol for each product.
Namespace Enterprise
''' <summary>
''' A Nothing argument throws ArgumentNullException, but empty strings are accepted.
''' </summary>
Public Class UserListEncoderParams
    Public ReadOnly Property UserIdColumnName As String
    Public ReadOnly Property ColumnSeparator As String
    Public ReadOnly Property RowSeparator As String
    Public ReadOnly Property InUseSymbol As String
    Public ReadOnly Property NotInUseSymbol As String

    Public Sub New(userIdColumnName As String, columnSeparator As String, rowSeparator As String, inUseSymbol As String, notInUseSymbol As String)
        If userIdColumnName Is Nothing Then
            Throw New ArgumentNullException("userIdColumnName")
        End If
        If columnSeparator Is Nothing Then
            Throw New ArgumentNullException("columnSeparator")
        End If
        If rowSeparator Is Nothing Then
            Throw New ArgumentNullException("rowSeparator")
        End If
        If inUseSymbol Is Nothing Then
            Throw New ArgumentNullException("inUseSymbol")
        End If
        If notInUseSymbol Is Nothing Then
            Throw New ArgumentNullException("notInUseSymbol")
        End If
        _UserIdColumnName = userIdColumnName
        _ColumnSeparator = columnSeparator
        _RowSeparator = rowSeparator
        _InUseSymbol = inUseSymbol
        _NotInUseSymbol = notInUseSymbol
    End Sub
End Class

Public Class UserListEncoder
    Implements IUserListEncoder

    Private ReadOnly _params As UserListEncoderParams

    Public Sub New(params As UserListEncoderParams)
        If params Is Nothing Then Throw New ArgumentNullException("params")
        _params = params
    End Sub

    Public Function Encode(userList As List(Of Licence.Online.Types.Enterprise.EnterpriseProductDto)) As String Implements IUserListEncoder.Encode
        ' A user listed under several products gets a single row because of Distinct, and Sort
        ' uses the default string comparer. A Nothing list makes SelectMany throw
        ' ArgumentNullException.
        Dim users As List(Of String) = userList.SelectMany(Function(dto) dto.Users).Distinct().ToList()
        users.Sort()
        Dim matrix As New List(Of List(Of String))()
        matrix.Add(New List(Of String)())
        matrix.First().Add(_params.UserIdColumnName)
        ' Product columns keep the input order, and duplicate product codes are kept.
        matrix.First().AddRange(userList.Select(Function(dto) dto.ProductCode).ToList())
        ' Each row lists the products in the same order as the header, so the symbols line up with
        ' their product codes.
        matrix.AddRange(users.Select(Function(u)
                                         Dim l As New List(Of String)() From {u}
                                         l.AddRange(userList.Select(Function(dto)
                                                                        If dto.Users.Contains(u) Then
                                                                            Return _params.InUseSymbol
                                                                        End If
                                                                        Return _params.NotInUseSymbol
                                                                    End Function).ToList())
                                         Return l
                                     End Function).ToList())
        ' For example, with products A {u2,u1} and B {u1}, separators "," and ";", symbols "X" and
        ' "-", and column name "Id", the result is "Id,A,B;u1,X,X;u2,X,-". An empty list gives
        ' just "Id".
        Return String.Join(_params.RowSeparator, matrix.Select(Function(w) String.Join(_params.ColumnSeparator, w)).ToArray())
    End Function
End Class
End Namespace
