' The tests that show WinForms dialogs draw text through Mono's libgdiplus and fontconfig, which
' crash the process when two threads draw at once: test classes run one after another.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

' Under Mono, the first use of System.Web (115's sign-in page reads its return address with
' HttpUtility) swaps the configuration system, and the test assembly's App.config is no longer read
' (137's tests need its provider setting): those tests run last.
<Assembly: Xunit.TestCollectionOrderer("Tests.SystemWebLastOrderer", "Prilelia.Tests.VB")>

Public Class SystemWebLastOrderer
    Implements Xunit.ITestCollectionOrderer

    Public Function OrderTestCollections(testCollections As IEnumerable(Of Xunit.Abstractions.ITestCollection)) As IEnumerable(Of Xunit.Abstractions.ITestCollection) Implements Xunit.ITestCollectionOrderer.OrderTestCollections
        Return testCollections.OrderBy(Function(c) c.DisplayName.Contains("Tests.LicUICommonLogic."))
    End Function
End Class
