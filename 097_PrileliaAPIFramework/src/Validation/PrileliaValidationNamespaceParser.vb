Imports System.Xml
Imports Spring.Objects.Factory.Config
Imports Spring.Objects.Factory.Xml
Imports Spring.Validation.Config

Namespace Validation
    ''' <summary>
    ''' Reads a &lt;prileliaGroup&gt; element as a validation group (like Spring's &lt;v:group&gt;) made
    ''' as a PrileliaValidatorGroup, so its attributes also set GroupMessageID, GroupBaseParameters
    ''' and ValidateDirtyOnly.
    ''' </summary>
    Public Class PrileliaValidationNamespaceParser
        Implements IObjectDefinitionParser

        Public Function ParseElement(ByVal element As XmlElement, ByVal parserContext As ParserContext) As IObjectDefinition Implements IObjectDefinitionParser.ParseElement
            Return New ValidationNamespaceParser().ParseGroupElement(element, parserContext, GetType(PrileliaValidatorGroup))
        End Function
    End Class
End Namespace
