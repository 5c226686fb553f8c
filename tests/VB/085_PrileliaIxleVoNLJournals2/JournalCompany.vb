Imports Tests.IxleVoModules

Namespace IxleVoNLJournals

    ''' <summary>The demo company's database, reset, and the NL journals module as its definitions join it, licensed.</summary>
    Public Class JournalCompany
        Inherits ModuleCompany

        Public Sub New()
            MyBase.New("assembly://Prilelia.IxleVo.NLJournals2/Prilelia.IxleVo.NLJournals2/NLJournalsObjects.xml")
            Licence.Licensed(True)
        End Sub
    End Class
End Namespace
