' Extends the excelerator factory contract with a settable application detail property.
Imports Prilelia.Enterprise.Types.Core

Namespace Core

    Public Interface IEnterpriseExceleratorFactory
        Inherits IExceleratorFactory

        Property ApplicationDetail() As ApplicationDetail
    End Interface

End Namespace
