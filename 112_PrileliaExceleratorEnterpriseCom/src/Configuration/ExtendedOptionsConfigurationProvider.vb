' Adapts the base options provider so that application options carried by an ApplicationDetail
' override matching keys in the application section. Assigning ApplicationDetails also pushes its
' Name into the base ApplicationName. The shadowed ApplicationName and UseServerTemplate are read
' from that detail, and their setters discard any value. CreateApplicationSection builds the base
' section and then runs MergeApplicationKeys on it, so ApplicationDetails has to be assigned
' before sections are created.
Imports System.Configuration
Imports Prilelia.Enterprise.Types.Core
Imports Prilelia.Excelerator.Configuration
Imports Prilelia.Excelerator.Core

Namespace Configuration
    Public Class ExtendedOptionsConfigurationProvider
        Inherits OptionsConfigurationProvider
        Implements Prilelia.Excelerator.Interfaces.IOptionsConfigurationProvider

        Public Sub New(excelerator As ExceleratorBase)
            ' GetOptions is reached late-bound through CObj, so the member is resolved on the
            ' excelerator's runtime type when the delegate runs.
            MyBase.New(Function() CObj(excelerator).GetOptions(), False)

        End Sub

        Private _applicationDetails As ApplicationDetail

        Public Property ApplicationDetails As ApplicationDetail
            Get
                Return _applicationDetails
            End Get
            Set(value As ApplicationDetail)
                _applicationDetails = value
                ' ApplicationName here is the shadowed getter, so the base receives
                ' ApplicationDetails.Name, or Nothing when the detail is Nothing.
                MyBase.ApplicationName = ApplicationName
            End Set
        End Property

        Public Shadows Property ApplicationName As String Implements Prilelia.Excelerator.Interfaces.IOptionsConfigurationProvider.ApplicationName
            Get
                Return If(ApplicationDetails Is Nothing, Nothing, ApplicationDetails.Name)
            End Get
            Set(value As String)

            End Set
        End Property

        Public Shadows Property UseServerTemplate() As Boolean Implements Prilelia.Excelerator.Interfaces.IOptionsConfigurationProvider.UseServerTemplate
            Get
                Return ApplicationDetails.ApplicationTemplate IsNot Nothing AndAlso ApplicationDetails.ApplicationTemplate.UseServerTemplate
            End Get
            Set(value As Boolean)

            End Set
        End Property

        Protected Overloads Overrides Function CreateApplicationSection() As ApplicationOptionsSection
            Dim applicationSection = MyBase.CreateApplicationSection()

            MergeApplicationKeys(applicationSection)

            Return applicationSection
        End Function

        Protected Overloads Overrides Sub MergeApplicationKeys(applicationSection As ApplicationOptionsSection)
            MyBase.MergeApplicationKeys(applicationSection)

            If Me.ApplicationDetails.ApplicationOptions IsNot Nothing AndAlso Me.ApplicationDetails.ApplicationOptions.Count <> 0 Then
                ' Only the first option whose Key equals the section key is looked at. For
                ' example, options ("Theme","") then ("Theme","Dark") leave the key untouched,
                ' because the blank first match exits the loop.
                For Each key In applicationSection.Keys
                    ' The key is copied to a local so the lambda below captures this key's value
                    ' rather than the loop variable.
                    Dim keyCopy As String = key.Key
                    For Each extOption In Me.ApplicationDetails.ApplicationOptions.Where(Function(candidate) keyCopy = candidate.Key)
                        If String.IsNullOrWhiteSpace(extOption.Value) Then
                            Exit For
                        End If

                        key.Scope = Prilelia.Excelerator.Types.Configuration.OptionScopeEnum.Application
                        key.KeyValue = extOption.Value
                        key.Description = extOption.Description
                        Exit For
                    Next
                Next
            End If
        End Sub
    End Class
End Namespace
