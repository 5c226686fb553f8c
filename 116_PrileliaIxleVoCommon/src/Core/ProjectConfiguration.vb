' Answers, for each numbered project, whether it is enabled, and every flag property goes through
' one shared check. Each property passes a key made of COD plus its own name to CheckS1000Project,
' which drops the first three characters and compares the rest against two fixed lists. When
' SageConfig.IsSage1000 is set, codes on the mandatory list return True without asking
' ProjectProvider. Every other code gets the provider's GetProject answer, and an enabled code
' from the second list raises ProjectNotAllowedException when Sage500Version is below 6. Nothing
' is cached, so every read runs the whole check again.
Imports System.Collections.Generic
Imports System.Linq
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types.Interfaces

Namespace Core
    ''' <summary>
    ''' Only properties with an Implements clause are reachable through IProjectConfiguration; the
    ''' others are visible only on this concrete type or a subclass, and Overridable lets a subclass
    ''' replace any single flag's answer.
    ''' </summary>
    Public Class ProjectConfiguration
        Implements IProjectConfiguration

        ''' <summary>
        ''' Answers for every key that the mandatory shortcut does not settle. It is read through
        ''' its backing field _ProjectProvider, so it must be assigned before any flag outside that
        ''' shortcut is read.
        ''' </summary>
        Public Property ProjectProvider As IProjectProvider
        ''' <summary>
        ''' Supplies IsSage1000 and Sage500Version. CheckS1000Project reads IsSage1000 before
        ''' anything else, so if this is Nothing, the first flag read fails with a
        ''' NullReferenceException.
        ''' </summary>
        Public Property SageConfig As ISageConfiguration
        ''' <summary>
        ''' Lists codes whose enabled state is refused when Sage500Version is below 6. Each read
        ''' builds a new list, so the Contains call scans three entries one by one.
        ''' </summary>
        Private ReadOnly Property BeforeV6NotSupportedProjects As List(Of String)
            Get
                ' Entries have no COD prefix, so they match the output of Substring(3) in
                ' CheckS1000Project.
                Return New String() {"DA1159", "DA1170", "DA1234"}.ToList()
            End Get
        End Property

        'These projects are mandatory in S1000
        Private ReadOnly Property Sage1000MandatoryProjects() As List(Of String)
            Get
                ' All three codes from the pre-6 list also appear here, so when IsSage1000 is set
                ' they return True before the version guard can throw. Like the other list, this
                ' one is rebuilt on each read.
                Return New String() {"DA0243", "DA0262", "DA0326", "DA0331", "DA0349", "DA0370", "DA0383", "DA0389", "DA0399", "DA0421", "DA0467", "DA0537", "DA0567", "DA0584", "DA0613", "DA0659", "DA0771", "DA0772", "DA0930", "DA1046", "DA1159", "DA1170", "DA1234"}.ToList()
            End Get
        End Property

        ''' <summary>
        ''' Turns a full key such as CODDA0262 into one flag value in three stages: the mandatory
        ''' shortcut, then the provider lookup, then the version guard. A key shorter than three
        ''' characters makes Substring throw ArgumentOutOfRangeException.
        ''' </summary>
        Private Function CheckS1000Project(systemKey As String) As Boolean
            ' The shortcut runs first, so mandatory codes never reach ProjectProvider or the
            ' version guard. For example, IsSage1000 with CODDA1159 returns True even when
            ' Sage500Version is 5.
            If _SageConfig.IsSage1000 Then
                ' Removes the three-character prefix, so CODDA0262 becomes DA0262, the form used
                ' in both lists.
                Dim numeroProyecto = systemKey.Substring(3)
                If Sage1000MandatoryProjects.Contains(numeroProyecto) Then
                    Return True
                End If
            End If

            ' Runs for every non-mandatory code, and for all codes when IsSage1000 is false. The
            ' result serves as a Boolean both in the AndAlso test below and as the return value.
            Dim tieneProyecto = _ProjectProvider.GetProject(systemKey)

            ' Only an enabled project is checked against the version, so a disabled one returns
            ' False even on version 5. The comparison is strict: for a listed code, version 6
            ' passes and version 5 throws.
            If tieneProyecto AndAlso _SageConfig.Sage500Version < 6 Then
                Dim numeroProyecto = systemKey.Substring(3)
                If BeforeV6NotSupportedProjects.Contains(numeroProyecto) Then
                    ' The exception leaves the property getter, so reading a listed flag can throw
                    ' instead of returning a value; the key passed is the full COD-prefixed
                    ' string.
                    Throw New ProjectNotAllowedException(systemKey)
                End If
            End If

            ' Returned unchanged, so outside the shortcut each flag equals exactly what GetProject
            ' reported.
            Return tieneProyecto
        End Function

        ''' <summary>
        ''' A mandatory code: with IsSage1000 set it returns True without calling GetProject;
        ''' otherwise the provider decides.
        ''' </summary>
        Public Overridable ReadOnly Property DA0262() As Boolean Implements IProjectConfiguration.DA0262
            Get
                Return CheckS1000Project("CODDA0262")
            End Get
        End Property
        ''' <summary>
        ''' Also mandatory, so interface callers get True on IsSage1000 whatever the provider holds
        ''' for CODDA0370.
        ''' </summary>
        Public Overridable ReadOnly Property DA0370() As Boolean Implements IProjectConfiguration.DA0370
            Get
                Return CheckS1000Project("CODDA0370")
            End Get
        End Property
        ''' <summary>
        ''' Mandatory, but not on the pre-6 list, so this getter can never throw
        ''' ProjectNotAllowedException.
        ''' </summary>
        Public Overridable ReadOnly Property DA0383() As Boolean Implements IProjectConfiguration.DA0383
            Get
                Return CheckS1000Project("CODDA0383")
            End Get
        End Property
        ''' <summary>
        ''' Not mandatory: every read calls GetProject with CODDA0403, even on IsSage1000. The
        ''' version guard never fires because DA0403 is absent from the pre-6 list.
        ''' </summary>
        Public Overridable ReadOnly Property DA0403() As Boolean Implements IProjectConfiguration.DA0403
            Get
                Return CheckS1000Project("CODDA0403")
            End Get
        End Property
        ''' <summary>
        ''' Uses the provider only and is exposed through the interface; a False from GetProject
        ''' passes straight through.
        ''' </summary>
        Public Overridable ReadOnly Property DA0512() As Boolean Implements IProjectConfiguration.DA0512
            Get
                Return CheckS1000Project("CODDA0512")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0533() As Boolean Implements IProjectConfiguration.DA0533
            Get
                Return CheckS1000Project("CODDA0533")
            End Get
        End Property
        ''' <summary>
        ''' Mandatory, so it is fixed to True on IsSage1000; otherwise it mirrors the provider.
        ''' </summary>
        Public Overridable ReadOnly Property DA0567() As Boolean Implements IProjectConfiguration.DA0567
            Get
                Return CheckS1000Project("CODDA0567")
            End Get
        End Property
        ''' <summary>
        ''' Not mandatory, unlike the neighbouring DA0584, so it always asks the provider. Each code
        ''' is matched exactly, not by numeric range.
        ''' </summary>
        Public Overridable ReadOnly Property DA0583() As Boolean Implements IProjectConfiguration.DA0583
            Get
                Return CheckS1000Project("CODDA0583")
            End Get
        End Property
        ''' <summary>
        ''' The last of the mandatory codes that carries an Implements clause in this opening group.
        ''' </summary>
        Public Overridable ReadOnly Property DA0659() As Boolean Implements IProjectConfiguration.DA0659
            Get
                Return CheckS1000Project("CODDA0659")
            End Get
        End Property
        ''' <summary>
        ''' Has no Implements clause, so callers holding only an IProjectConfiguration cannot read
        ''' this flag.
        ''' </summary>
        Public Overridable ReadOnly Property DA0814() As Boolean
            Get
                Return CheckS1000Project("CODDA0814")
            End Get
        End Property
        ''' <summary>
        ''' Uses the provider only and is exposed through the interface; it never takes the shortcut
        ''' and never throws.
        ''' </summary>
        Public Overridable ReadOnly Property DA0904() As Boolean Implements IProjectConfiguration.DA0904
            Get
                Return CheckS1000Project("CODDA0904")
            End Get
        End Property
        ''' <summary>
        ''' Its number sits between the listed DA1159 and DA1170, but it is in neither list, so it
        ''' has no IsSage1000 shortcut and no version guard.
        ''' </summary>
        Public Overridable ReadOnly Property DA1161() As Boolean Implements IProjectConfiguration.DA1161
            Get
                Return CheckS1000Project("CODDA1161")
            End Get
        End Property
        ''' <summary>
        ''' Same path as DA1161: a direct provider lookup for CODDA1169.
        ''' </summary>
        Public Overridable ReadOnly Property DA1169() As Boolean Implements IProjectConfiguration.DA1169
            Get
                Return CheckS1000Project("CODDA1169")
            End Get
        End Property
        ''' <summary>
        ''' In both lists. On IsSage1000 the shortcut returns True before any version check.
        ''' Otherwise, if the provider enables it and Sage500Version is below 6, the getter throws
        ''' ProjectNotAllowedException carrying CODDA1170.
        ''' </summary>
        Public Overridable ReadOnly Property DA1170() As Boolean Implements IProjectConfiguration.DA1170
            Get
                Return CheckS1000Project("CODDA1170")
            End Get
        End Property
        ''' <summary>
        ''' Uses the provider only; the last interface-backed flag before the block of class-only
        ''' properties.
        ''' </summary>
        Public Overridable ReadOnly Property DA1173() As Boolean Implements IProjectConfiguration.DA1173
            Get
                Return CheckS1000Project("CODDA1173")
            End Get
        End Property
        ''' <summary>
        ''' Not on the interface, and DA1236 is in neither list, so this is a plain provider lookup.
        ''' </summary>
        Public Overridable ReadOnly Property DA1236() As Boolean
            Get
                Return CheckS1000Project("CODDA1236")
            End Get
        End Property
        ''' <summary>
        ''' Not on the interface; a plain provider lookup keyed by CODDA1484.
        ''' </summary>
        Public Overridable ReadOnly Property DA1484() As Boolean
            Get
                Return CheckS1000Project("CODDA1484")
            End Get
        End Property
        ''' <summary>
        ''' From here to the end of the class, DA0534 is the only property with an Implements
        ''' clause.
        ''' </summary>
        Public Overridable ReadOnly Property DA0167() As Boolean
            Get
                Return CheckS1000Project("CODDA0167")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0199() As Boolean
            Get
                Return CheckS1000Project("CODDA0199")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0215() As Boolean
            Get
                Return CheckS1000Project("CODDA0215")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0219() As Boolean
            Get
                Return CheckS1000Project("CODDA0219")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0223() As Boolean
            Get
                Return CheckS1000Project("CODDA0223")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0234() As Boolean
            Get
                Return CheckS1000Project("CODDA0234")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0235() As Boolean
            Get
                Return CheckS1000Project("CODDA0235")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0236() As Boolean
            Get
                Return CheckS1000Project("CODDA0236")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0237() As Boolean
            Get
                Return CheckS1000Project("CODDA0237")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0238() As Boolean
            Get
                Return CheckS1000Project("CODDA0238")
            End Get
        End Property
        ''' <summary>
        ''' The first entry of the mandatory list; on IsSage1000 it never reaches ProjectProvider.
        ''' </summary>
        Public Overridable ReadOnly Property DA0243() As Boolean
            Get
                Return CheckS1000Project("CODDA0243")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0246() As Boolean
            Get
                Return CheckS1000Project("CODDA0246")
            End Get
        End Property
        ''' <summary>
        ''' Not mandatory, although DA0262 is; adjacent numbers share no treatment.
        ''' </summary>
        Public Overridable ReadOnly Property DA0263() As Boolean
            Get
                Return CheckS1000Project("CODDA0263")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0266() As Boolean
            Get
                Return CheckS1000Project("CODDA0266")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0269() As Boolean
            Get
                Return CheckS1000Project("CODDA0269")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0288() As Boolean
            Get
                Return CheckS1000Project("CODDA0288")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0292() As Boolean
            Get
                Return CheckS1000Project("CODDA0292")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0293() As Boolean
            Get
                Return CheckS1000Project("CODDA0293")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0295() As Boolean
            Get
                Return CheckS1000Project("CODDA0295")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0304() As Boolean
            Get
                Return CheckS1000Project("CODDA0304")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0321() As Boolean
            Get
                Return CheckS1000Project("CODDA0321")
            End Get
        End Property
        ''' <summary>
        ''' Mandatory: on IsSage1000 it is True even if GetProject would report CODDA0326 as
        ''' disabled.
        ''' </summary>
        Public Overridable ReadOnly Property DA0326() As Boolean
            Get
                Return CheckS1000Project("CODDA0326")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0329() As Boolean
            Get
                Return CheckS1000Project("CODDA0329")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0330() As Boolean
            Get
                Return CheckS1000Project("CODDA0330")
            End Get
        End Property
        ''' <summary>
        ''' Mandatory, so on IsSage1000 it does not depend on ProjectProvider being assigned.
        ''' </summary>
        Public Overridable ReadOnly Property DA0331() As Boolean
            Get
                Return CheckS1000Project("CODDA0331")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0348() As Boolean
            Get
                Return CheckS1000Project("CODDA0348")
            End Get
        End Property
        ''' <summary>
        ''' A mandatory code; its neighbour DA0348 above is not, so only this one takes the
        ''' shortcut.
        ''' </summary>
        Public Overridable ReadOnly Property DA0349() As Boolean
            Get
                Return CheckS1000Project("CODDA0349")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0355() As Boolean
            Get
                Return CheckS1000Project("CODDA0355")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0361() As Boolean
            Get
                Return CheckS1000Project("CODDA0361")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0382() As Boolean
            Get
                Return CheckS1000Project("CODDA0382")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0388() As Boolean
            Get
                Return CheckS1000Project("CODDA0388")
            End Get
        End Property
        ''' <summary>
        ''' Mandatory, while DA0388 just above goes to the provider.
        ''' </summary>
        Public Overridable ReadOnly Property DA0389() As Boolean
            Get
                Return CheckS1000Project("CODDA0389")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0398() As Boolean
            Get
                Return CheckS1000Project("CODDA0398")
            End Get
        End Property
        ''' <summary>
        ''' Mandatory; DA0398 above it follows the provider path.
        ''' </summary>
        Public Overridable ReadOnly Property DA0399() As Boolean
            Get
                Return CheckS1000Project("CODDA0399")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0405() As Boolean
            Get
                Return CheckS1000Project("CODDA0405")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0408() As Boolean
            Get
                Return CheckS1000Project("CODDA0408")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0414() As Boolean
            Get
                Return CheckS1000Project("CODDA0414")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0417() As Boolean
            Get
                Return CheckS1000Project("CODDA0417")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0418() As Boolean
            Get
                Return CheckS1000Project("CODDA0418")
            End Get
        End Property
        ''' <summary>
        ''' A mandatory code; on IsSage1000 the answer is fixed at True.
        ''' </summary>
        Public Overridable ReadOnly Property DA0421() As Boolean
            Get
                Return CheckS1000Project("CODDA0421")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0431() As Boolean
            Get
                Return CheckS1000Project("CODDA0431")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0432() As Boolean
            Get
                Return CheckS1000Project("CODDA0432")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0450() As Boolean
            Get
                Return CheckS1000Project("CODDA0450")
            End Get
        End Property
        ''' <summary>
        ''' Mandatory; elsewhere it returns whatever GetProject gives for CODDA0467.
        ''' </summary>
        Public Overridable ReadOnly Property DA0467() As Boolean
            Get
                Return CheckS1000Project("CODDA0467")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0477() As Boolean
            Get
                Return CheckS1000Project("CODDA0477")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0483() As Boolean
            Get
                Return CheckS1000Project("CODDA0483")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0492() As Boolean
            Get
                Return CheckS1000Project("CODDA0492")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0501() As Boolean
            Get
                Return CheckS1000Project("CODDA0501")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0511() As Boolean
            Get
                Return CheckS1000Project("CODDA0511")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0514() As Boolean
            Get
                Return CheckS1000Project("CODDA0514")
            End Get
        End Property
        ''' <summary>
        ''' Carries the only Implements clause in this block; it reaches
        ''' IProjectConfiguration.DA0534 through an ordinary provider lookup.
        ''' </summary>
        Public Overridable ReadOnly Property DA0534() As Boolean Implements IProjectConfiguration.DA0534
            Get
                Return CheckS1000Project("CODDA0534")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0536() As Boolean
            Get
                Return CheckS1000Project("CODDA0536")
            End Get
        End Property
        ''' <summary>
        ''' Mandatory, unlike its neighbours DA0536 and DA0538, which always ask the provider.
        ''' </summary>
        Public Overridable ReadOnly Property DA0537() As Boolean
            Get
                Return CheckS1000Project("CODDA0537")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0538() As Boolean
            Get
                Return CheckS1000Project("CODDA0538")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0539() As Boolean
            Get
                Return CheckS1000Project("CODDA0539")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0543() As Boolean
            Get
                Return CheckS1000Project("CODDA0543")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0545() As Boolean
            Get
                Return CheckS1000Project("CODDA0545")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0553() As Boolean
            Get
                Return CheckS1000Project("CODDA0553")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0554() As Boolean
            Get
                Return CheckS1000Project("CODDA0554")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0582() As Boolean
            Get
                Return CheckS1000Project("CODDA0582")
            End Get
        End Property
        ''' <summary>
        ''' Mandatory; contrast DA0582 and DA0585, which do not take the shortcut.
        ''' </summary>
        Public Overridable ReadOnly Property DA0584() As Boolean
            Get
                Return CheckS1000Project("CODDA0584")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0585() As Boolean
            Get
                Return CheckS1000Project("CODDA0585")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0594() As Boolean
            Get
                Return CheckS1000Project("CODDA0594")
            End Get
        End Property
        ''' <summary>
        ''' A mandatory code; on IsSage1000 the version guard is never reached for it.
        ''' </summary>
        Public Overridable ReadOnly Property DA0613() As Boolean
            Get
                Return CheckS1000Project("CODDA0613")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0619() As Boolean
            Get
                Return CheckS1000Project("CODDA0619")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0675() As Boolean
            Get
                Return CheckS1000Project("CODDA0675")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0682() As Boolean
            Get
                Return CheckS1000Project("CODDA0682")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0687() As Boolean
            Get
                Return CheckS1000Project("CODDA0687")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0727() As Boolean
            Get
                Return CheckS1000Project("CODDA0727")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0744() As Boolean
            Get
                Return CheckS1000Project("CODDA0744")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0746() As Boolean
            Get
                Return CheckS1000Project("CODDA0746")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0766() As Boolean
            Get
                Return CheckS1000Project("CODDA0766")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0769() As Boolean
            Get
                Return CheckS1000Project("CODDA0769")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0770() As Boolean
            Get
                Return CheckS1000Project("CODDA0770")
            End Get
        End Property
        ''' <summary>
        ''' Mandatory, as is DA0772 below; DA0770 is not.
        ''' </summary>
        Public Overridable ReadOnly Property DA0771() As Boolean
            Get
                Return CheckS1000Project("CODDA0771")
            End Get
        End Property
        ''' <summary>
        ''' Mandatory: on IsSage1000 it is True without a GetProject call.
        ''' </summary>
        Public Overridable ReadOnly Property DA0772() As Boolean
            Get
                Return CheckS1000Project("CODDA0772")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0797() As Boolean
            Get
                Return CheckS1000Project("CODDA0797")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0798() As Boolean
            Get
                Return CheckS1000Project("CODDA0798")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0799() As Boolean
            Get
                Return CheckS1000Project("CODDA0799")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0800() As Boolean
            Get
                Return CheckS1000Project("CODDA0800")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0813() As Boolean
            Get
                Return CheckS1000Project("CODDA0813")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0820() As Boolean
            Get
                Return CheckS1000Project("CODDA0820")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0822() As Boolean
            Get
                Return CheckS1000Project("CODDA0822")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0829() As Boolean
            Get
                Return CheckS1000Project("CODDA0829")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0838() As Boolean
            Get
                Return CheckS1000Project("CODDA0838")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0918() As Boolean
            Get
                Return CheckS1000Project("CODDA0918")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0925() As Boolean
            Get
                Return CheckS1000Project("CODDA0925")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0926() As Boolean
            Get
                Return CheckS1000Project("CODDA0926")
            End Get
        End Property
        ''' <summary>
        ''' Mandatory, while DA0925 and DA0926 above use the provider.
        ''' </summary>
        Public Overridable ReadOnly Property DA0930() As Boolean
            Get
                Return CheckS1000Project("CODDA0930")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0988() As Boolean
            Get
                Return CheckS1000Project("CODDA0988")
            End Get
        End Property
        Public Overridable ReadOnly Property DA0995() As Boolean
            Get
                Return CheckS1000Project("CODDA0995")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1000() As Boolean
            Get
                Return CheckS1000Project("CODDA1000")
            End Get
        End Property
        ''' <summary>
        ''' Mandatory. Outside IsSage1000 it is a plain lookup, because it is not on the pre-6 list.
        ''' </summary>
        Public Overridable ReadOnly Property DA1046() As Boolean
            Get
                Return CheckS1000Project("CODDA1046")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1129() As Boolean
            Get
                Return CheckS1000Project("CODDA1129")
            End Get
        End Property
        ''' <summary>
        ''' In both lists. With IsSage1000 false: if GetProject is true and the version is 5, it
        ''' throws; if GetProject is true and the version is 6, it returns True; if GetProject is
        ''' false, it returns False with no version check.
        ''' </summary>
        Public Overridable ReadOnly Property DA1159() As Boolean
            Get
                Return CheckS1000Project("CODDA1159")
            End Get
        End Property
        ''' <summary>
        ''' Not listed, so it never throws, even though DA1159 next to it can.
        ''' </summary>
        Public Overridable ReadOnly Property DA1160() As Boolean
            Get
                Return CheckS1000Project("CODDA1160")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1168() As Boolean
            Get
                Return CheckS1000Project("CODDA1168")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1171() As Boolean
            Get
                Return CheckS1000Project("CODDA1171")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1174() As Boolean
            Get
                Return CheckS1000Project("CODDA1174")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1175() As Boolean
            Get
                Return CheckS1000Project("CODDA1175")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1176() As Boolean
            Get
                Return CheckS1000Project("CODDA1176")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1179() As Boolean
            Get
                Return CheckS1000Project("CODDA1179")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1182() As Boolean
            Get
                Return CheckS1000Project("CODDA1182")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1197() As Boolean
            Get
                Return CheckS1000Project("CODDA1197")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1218() As Boolean
            Get
                Return CheckS1000Project("CODDA1218")
            End Get
        End Property
        ''' <summary>
        ''' In neither list; a direct provider lookup for CODDA1233.
        ''' </summary>
        Public Overridable ReadOnly Property DA1233() As Boolean
            Get
                Return CheckS1000Project("CODDA1233")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1237() As Boolean
            Get
                Return CheckS1000Project("CODDA1237")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1244() As Boolean
            Get
                Return CheckS1000Project("CODDA1244")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1245() As Boolean
            Get
                Return CheckS1000Project("CODDA1245")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1251() As Boolean
            Get
                Return CheckS1000Project("CODDA1251")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1272() As Boolean
            Get
                Return CheckS1000Project("CODDA1272")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1275() As Boolean
            Get
                Return CheckS1000Project("CODDA1275")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1276() As Boolean
            Get
                Return CheckS1000Project("CODDA1276")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1282() As Boolean
            Get
                Return CheckS1000Project("CODDA1282")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1292() As Boolean
            Get
                Return CheckS1000Project("CODDA1292")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1299() As Boolean
            Get
                Return CheckS1000Project("CODDA1299")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1300() As Boolean
            Get
                Return CheckS1000Project("CODDA1300")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1302() As Boolean
            Get
                Return CheckS1000Project("CODDA1302")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1308() As Boolean
            Get
                Return CheckS1000Project("CODDA1308")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1309() As Boolean
            Get
                Return CheckS1000Project("CODDA1309")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1313() As Boolean
            Get
                Return CheckS1000Project("CODDA1313")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1314() As Boolean
            Get
                Return CheckS1000Project("CODDA1314")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1339() As Boolean
            Get
                Return CheckS1000Project("CODDA1339")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1407() As Boolean
            Get
                Return CheckS1000Project("CODDA1407")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1465() As Boolean
            Get
                Return CheckS1000Project("CODDA1465")
            End Get
        End Property
        Public Overridable ReadOnly Property DA1528() As Boolean
            Get
                ' Like every flag here, it performs a fresh check on each read, because the class
                ' keeps no cache.
                Return CheckS1000Project("CODDA1528")
            End Get
        End Property
    End Class
End Namespace
