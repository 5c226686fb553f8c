' Holds product settings in a string-keyed dictionary that the constructor seeds with the two
' constant keys set to Nothing. Because those keys already exist, calling Add with either one
' throws, so assign them through the indexer.
Imports System.Collections.Generic
Imports Prilelia.DTO.Base.Core
Public Class ProductState
    Implements Prilelia.DTO.Base.IProductState

    Public Const MenuSelectedCompany As String = "MenuSelectedCompany"
    Public Const OwnerHwnd As String = "OwnerHwnd"
    Public Property Settings() As System.Collections.Generic.IDictionary(Of String, Object) Implements Prilelia.DTO.Base.IProductState.Settings

    Public Sub New()
        Settings = New Dictionary(Of String, Object)
        Settings.Add(MenuSelectedCompany, Nothing)
        Settings.Add(OwnerHwnd, Nothing)
    End Sub

End Class
