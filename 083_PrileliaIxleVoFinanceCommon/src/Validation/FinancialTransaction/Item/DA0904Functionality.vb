Imports Prilelia.IxleVo.Common.Types.Interfaces

Namespace Validation.FinancialTransaction.Item
    ''' <summary>
    ''' Each switch needs DA0904 plus every setting of the one before it: first PLPAYREF, then
    ''' PLPAYREFU, then CODPLEXTNO. AndAlso stops at the first False, so later settings are not
    ''' read.
    ''' </summary>
    Public Module DA0904Functionality

        ''' <summary>
        ''' Determines if we should use the extended payment reference values or not.
        ''' </summary>
        ''' <returns>True if should be used, otherwise false</returns>
        Public Function UseExtendedPaymentReference(ByVal projectConfig As IProjectConfiguration, ByVal sageConfig As ISageConfiguration)
            Return projectConfig.DA0904 AndAlso sageConfig.GetBool("PLPAYREF")
        End Function

        ''' <summary>
        ''' Determines if we should use the unique extended payment reference values or not.
        ''' </summary>
        ''' <returns>True if should be used, otherwise false</returns>
        Public Function UseUniqueExtendedPaymentReference(ByVal projectConfig As IProjectConfiguration, ByVal sageConfig As ISageConfiguration)
            Return projectConfig.DA0904 AndAlso sageConfig.GetBool("PLPAYREFU") AndAlso sageConfig.GetBool("PLPAYREF")
        End Function


        ''' <summary>
        ''' Determines if we should use the Prilelia enhanced item no.
        ''' </summary>
        ''' <returns>True if should be used, otherwise false</returns>
        Public Function UsePrileliaExtendedItemNoFunctionality(ByVal projectConfig As IProjectConfiguration, ByVal sageConfig As ISageConfiguration) As Boolean
            Return projectConfig.DA0904 AndAlso sageConfig.GetBool("PLPAYREFU") AndAlso sageConfig.GetBool("PLPAYREF") AndAlso sageConfig.GetBool("CODPLEXTNO")
        End Function

    End Module
End Namespace
