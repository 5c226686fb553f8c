' Checks a master record DTO against the copy the DAO finds in storage. With no stored copy, the
' DTO is left as new with empty change lists. With one, the DTO is marked existing, linked to the
' stored copy and compared with it, and any difference raises a warning the caller may ignore.
' Choosing the Overwrite option on that warning sets the DTO's action to overwrite.
Namespace Validation.Master

    Public Class MasterRecordExistsValidator(Of TDTO As Types.Data.Master.MasterRecordDTO)
        Inherits SEDTOWarningValidatorBase(Of TDTO)

#Region "Property Definitions"
        Private _MasterRecordDAO As Data.IMasterRecordDAO(Of TDTO)
        Public Property MasterRecordDAO() As Data.IMasterRecordDAO(Of TDTO)
            Get
                Return _MasterRecordDAO
            End Get
            Set(ByVal value As Data.IMasterRecordDAO(Of TDTO))
                _MasterRecordDAO = value
            End Set
        End Property
        Private _dtoComparer As API.Framework.MetaData.IDTOComparer
        Protected Overridable ReadOnly Property DTOComparer() As API.Framework.MetaData.IDTOComparer
            Get
                ' The comparer is built once on first use and then reused; its IgnoreProperties is
                ' reassigned on every validation before comparing.
                If _dtoComparer Is Nothing Then
                    _dtoComparer = New API.Framework.MetaData.DTOComparer(True)
                End If

                Return _dtoComparer
            End Get
        End Property

#End Region

        Protected Overrides Sub SetMessageParameters(masterTableDTO As TDTO)
            ' The record key is the only message parameter, so the warning names the code that
            ' already exists.
            MessageParameters = (New String() {masterTableDTO.Key}).ToList()
        End Sub

        Protected Overrides Function InternalValidate(ByVal masterTableDTO As TDTO) As Boolean
            Try
                ' These are reset first so state from an earlier validation of the same DTO can't
                ' carry over; if no stored copy is found, these values are what the caller sees.
                masterTableDTO.IsNew = True
                masterTableDTO.IsDirty = False
                masterTableDTO.ChangedFields.Clear()
                masterTableDTO.RecordsFound.Clear()

                Dim originalDTO As Types.Data.Master.MasterRecordDTO
                ' MasterRecordDAO must be assigned before validation; a Nothing result means the
                ' record is new.
                originalDTO = MasterRecordDAO.GetData(masterTableDTO)
                If originalDTO IsNot Nothing Then
                    DTOComparer.IgnoreProperties = IgnorePropertiesInComparison()
                    masterTableDTO.Original = originalDTO

                    masterTableDTO.IsNew = False
                    Dim compareResults = DTOComparer.CompareDTO(originalDTO, masterTableDTO)
                    If compareResults.Differences.Count > 0 Then
                        masterTableDTO.IsDirty = True

                        ' If the warning isn't ignored, the method returns False here, before
                        ' ChangedFields and RecordsFound are filled, so both stay empty.
                        If Not CallIgnoreWarning(masterTableDTO) Then
                            Return False
                        End If
                    End If
                    ' This is reached when the stored copy shows no differences or the warning was
                    ' ignored; the found records are taken from the stored copy, not from the DTO.
                    masterTableDTO.ChangedFields.AddRange(API.Framework.MetaData.DTOComparer.CreateObjectList(compareResults.Differences))
                    masterTableDTO.RecordsFound.AddRange(originalDTO.RecordsFound)
                End If

                Return True
            Catch ex As Exception
                Throw
            End Try
        End Function

        Protected Overridable ReadOnly Property IgnorePropertiesInComparison() As List(Of String)
            Get
                Return Nothing
            End Get
        End Property

        Protected Overridable Function CallIgnoreWarning(masterTableDTO As TDTO) As Boolean
            If Not MyBase.IgnoreWarning(masterTableDTO, RecordExistsID) Then
                Return False
            End If

            Return True
        End Function

        Protected Overridable ReadOnly Property RecordExistsID As String
            Get
                Return "MasterRecordExistsValidatorException.CodeAlreadyExist"
            End Get
        End Property

        Protected Overrides Sub OnWarningIgnored(optionChosen As DTO.Base.WarningOption, warningDTO As DTO.Base.WarningMessageDTO, objectToValidate As TDTO)
            ' Any other option, or none, leaves Action unchanged.
            If optionChosen IsNot Nothing AndAlso optionChosen.Id = "Overwrite" Then
                objectToValidate.Action = Types.RecordExistsAction.OVERWRITE
            End If
        End Sub


        Public Overrides ReadOnly Property RunIfNotDirty As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

End Namespace
