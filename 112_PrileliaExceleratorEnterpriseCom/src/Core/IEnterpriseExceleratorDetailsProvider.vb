' Exposes the current company and application detail, both readable and writable.
Imports Prilelia.Enterprise.Types.Core

Namespace Core

    Public Interface IEnterpriseExceleratorDetailsProvider
        Property CurrentCompany() As String

        Property ApplicationDetail() As ApplicationDetail
    End Interface

End Namespace
