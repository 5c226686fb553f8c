Imports com.softwarekey.Client.Licensing

''' <summary>
''' A fixed catalogue of four named machine-identification methods. Entries are built only inside
''' this class, once, and then shared by every lookup.
''' </summary>
Public NotInheritable Class SystemIdentifierMethod
    Implements ISystemIdentifierMethod
    Property AdvancedOption As Boolean Implements ISystemIdentifierMethod.AdvancedOption
    Property Algorithms As List(Of SystemIdentifierAlgorithm) Implements ISystemIdentifierMethod.Algorithms
    Property Index As Integer Implements ISystemIdentifierMethod.Index
    Property TypeDescription As String Implements ISystemIdentifierMethod.TypeDescription
    Property TypeName As String Implements ISystemIdentifierMethod.TypeName
    Property UserHint As String Implements ISystemIdentifierMethod.UserHint

    ''' <summary>
    ''' Private, so callers can only get catalogue entries through the shared functions and cannot
    ''' build their own.
    ''' </summary>
    Private Sub New()

    End Sub
    ''' <summary>
    ''' Methods C and D are both given this same list instance, so a change made through either
    ''' one's Algorithms is seen by the other.
    ''' </summary>
    Private Shared ReadOnly TypeCAlgorithms As New List(Of SystemIdentifierAlgorithm) From {
            New HardDiskVolumeSerialIdentifierAlgorithm(), 'System Volume (HDD) Volume Serial Number
            New MotherboardManufacturerAndNameIdentifierAlgorithm(), 'Motherboard Manufacturer*, Motherboard Product*
            New ProcessorNumberOfCoresIdentifierAlgorithm(), 'Processor Number Of Cores (Quad Core etc.)
            New ProcessorNumberOfLogicalProcessorsIdentifierAlgorithm(), 'Processor Number Of Logical Processors
            New ProcessorFamilyNameAndDeviceIdIdentifierAlgorithm(), 'Processor Family Name*, Processor Device ID*
            New ProcessorManufacturerAndSpeedIdentifierAlgorithm(), 'Processor Manufacturer*, Processor Speed
            New ProductNameAndStepIdentifierAlgorithm(), 'Operating System Name* (Windows 7 Ultimate), Processor Stepping*
            New ProductTypeIdentifierAlgorithm(), 'Raid Support, SCSI Support, IDE Support (not required if tested)
            New RAMCountMaxAndCapationIdentifierAlgorithm(), 'RAM Count, RAM Capacity, RAM Depth
            New RAMCaptionAndDepthIdentifierAlgorithm()}
    ''' <summary>
    ''' Nothing until the first call to GetAllSystemIdentifierMethods fills it; after that the same
    ''' list is reused.
    ''' </summary>
    Private Shared _methods As List(Of ISystemIdentifierMethod)
    Shared Function GetSystemIdentifierMethod(methodName As String) As ISystemIdentifierMethod
        Try

            ' Names are compared ignoring case and surrounding spaces on both sides, so " a "
            ' selects method A. Single requires exactly one match. No match, a duplicate name, or
            ' a null name all surface as the same generic exception.
            Return (From m As ISystemIdentifierMethod In GetAllSystemIdentifierMethods()
                    Where m.TypeName.ToUpper.Trim = methodName.ToUpper.Trim).Single

        Catch ex As Exception
            Throw New Exception("Invalid Licence Method Name")
        End Try
    End Function
    ''' <summary>
    ''' Returns a query ordered by Index rather than a copy, so callers see A, B, C, D in that
    ''' order, and the query is re-evaluated each time it is enumerated.
    ''' </summary>
    Public Shared Function GetAllSystemIdentifierMethods() As IOrderedEnumerable(Of ISystemIdentifierMethod)
        If _methods Is Nothing Then

            _methods = New List(Of ISystemIdentifierMethod)
            With _methods
                ' Method A combines the BIOS UUID with the system volume serial and is offered as
                ' the desktop choice.
                .Add(New SystemIdentifierMethod With {
                     .Index = 0,
                     .AdvancedOption = False,
                     .Algorithms = New List(Of SystemIdentifierAlgorithm) From {
                        New BiosUuidIdentifierAlgorithm, 'Motherboard UUID
                        New HardDiskVolumeSerialIdentifierAlgorithm()
                    }, 'System Volume (HDD) Volume Serial Number
                .TypeDescription = "Method A",
                .TypeName = "A",
                .UserHint = "I am using a desktop"
                })
                ' Method B has an empty algorithm list and is flagged as an advanced option.
                .Add(New SystemIdentifierMethod With {
                     .Index = 1,
                     .AdvancedOption = True,
                     .Algorithms = New List(Of SystemIdentifierAlgorithm)(),
                     .TypeDescription = "Method B",
                     .TypeName = "B",
                     .UserHint = "Only if instructed by Prilelia"
             })
                ' Method C uses all ten shared algorithms with exact matching.
                .Add(New SystemIdentifierMethod With {
                     .Index = 2,
                     .AdvancedOption = True,
                     .Algorithms = TypeCAlgorithms,
                     .TypeDescription = "Method C",
                     .TypeName = "C",
                     .UserHint = "Only if instructed by Prilelia"
             })
                ' Method D has the same algorithms as C but sets UseFuzzy, the only entry that
                ' does. It is the laptop choice and is not advanced.
                .Add(New SystemIdentifierMethod With {
                     .Index = 3,
                     .AdvancedOption = False,
                     .Algorithms = TypeCAlgorithms,
                     .TypeDescription = "Method D",
                     .TypeName = "D",
                     .UserHint = "I am using a laptop",
                     .UseFuzzy = True
             })

            End With


        End If
        Return From m As ISystemIdentifierMethod In _methods
               Order By m.Index
    End Function
    ''' <summary>
    ''' Left False unless set in the initializer; among the catalogue entries only method D sets it.
    ''' </summary>
    Public Property UseFuzzy As Boolean Implements ISystemIdentifierMethod.UseFuzzy
End Class
