' Reads a per-analysis-code system key through SageConfig and turns it into validation settings
' for analysis codes. GetSettings maps the analysis type to a key name and reads a five-character
' value such as "V N C". It sets three flags from positions 0, 2 and 4. Results are cached per
' parameter in "SageCompanyCache", and DataAccessed counts each run of the method body. The two
' exception types report a wrong length or an unknown flag letter. SageConfig must be assigned
' before the first call.
Imports Prilelia.API.Framework.Cache
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Cache
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.NLJournals2.DTO


Namespace DAO

    Public Class NLTranCoDAO
        Implements INLTranCoDAO

        Dim _SageConfig As ISageConfiguration
        Public Property SageConfig As ISageConfiguration
            Get
                Return Me._SageConfig
            End Get
            Set(value As ISageConfiguration)
                Me._SageConfig = value
            End Set
        End Property

        Const _cacheName As String = "SageCompanyCache"
        Const _useTypeNameInCacheKey As Boolean = True

        ''' <summary>
        ''' Gets the settings from the consolidated string system key. Loads them if it doesn't
        ''' exist. Uses the "SageCompanyCache" cache that is invalidated on a change to any Company 
        ''' tabel system key.
        ''' </summary>
        <CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)>
        Public Function GetSettings(ByVal analysisType As analysisCodeType) As NLAnalysisValidationSettingsDTO Implements INLTranCoDAO.GetSettings

            ' These defaults mean no header or detail validation, with copying from header on;
            ' they are returned unchanged when the key value is empty.
            Dim _ASettings As New NLAnalysisValidationSettingsDTO With {.ValidateDetail = False, .ValidateHeader = False, .CopyDetailFromHeader = True}
            ' An analysis type other than the three handled below leaves this empty, and the
            ' lookup is still made with it.
            Dim SystemKey As String = ""

            Select Case analysisType
                Case analysisCodeType.acA
                    SystemKey = "NLANALCOA"
                Case analysisCodeType.acB
                    SystemKey = "NLANALCOB"
                Case analysisCodeType.acC
                    SystemKey = "NLANALCOC"
            End Select

            ' "N N N" is passed as the fallback value; parsed, it disables both validations and
            ' turns copying off.
            Dim RawSettings As String = SageConfig.GetString(SystemKey, "N N N")

            ' Counts every execution of the body, so cache hits that skip the body are not
            ' counted.
            DataAccessed += 1

            If RawSettings.Length = 0 Then Return _ASettings

            ' Only exactly five characters pass. Positions 1 and 3 are separators and are never
            ' checked. Example: "V N C" gives header validated, detail not validated, copy on.
            If RawSettings.Length < 5 OrElse RawSettings.Length > 5 Then
                Throw New NLANALCOAFormatException("Invalid length system key {0} value {1}", SystemKey, RawSettings)
            End If

            Dim sHeader As String = RawSettings.Substring(0, 1)
            Dim sDetail As String = RawSettings.Substring(2, 1)
            Dim sCopyToDetail As String = RawSettings.Substring(4, 1)

            Select Case sHeader

                Case "V"
                    _ASettings.ValidateHeader = True
                Case "N"
                Case Else
                    Throw New NLANALCOAInvalidException("Invalid header validation value for key:{0} value:{1}", SystemKey, RawSettings)

            End Select

            Select Case sDetail

                Case "V"
                    _ASettings.ValidateDetail = True
                Case "N"
                Case Else
                    Throw New NLANALCOAInvalidException("Invalid detail validation value for key:{0} value:{1}", SystemKey, RawSettings)

            End Select

            ' Copying starts True, so "C" keeps it and only "N" clears it, the reverse of the two
            ' validation flags.
            Select Case sCopyToDetail

                Case "C"
                Case "N"
                    _ASettings.CopyDetailFromHeader = False
                Case Else
                    Throw New NLANALCOAInvalidException("Invalid copy header to detail value for key:{0} value:{1}", SystemKey, RawSettings)
            End Select


            Return _ASettings
        End Function


        ''' <summary>
        ''' Incremented by GetSettings; satisfies ICacheDataAccessed.
        ''' </summary>
        Public Property DataAccessed As Integer Implements ICacheDataAccessed.DataAccessed

    End Class

    ''' <summary>
    ''' Thrown when a non-empty key value is not exactly five characters; the message uses {0} for
    ''' the key and {1} for the value.
    ''' </summary>
    Public Class NLANALCOAFormatException
        Inherits SageConfigurationException

        Public Sub New(ByVal message As String, ByVal systemKey As String, ByVal keyValue As String)
            MyBase.New(String.Format(message, systemKey, keyValue))
        End Sub

    End Class

    ''' <summary>
    ''' Thrown when a flag letter is not one of the two allowed for its position.
    ''' </summary>
    Public Class NLANALCOAInvalidException
        Inherits SageConfigurationException

        Public Sub New(ByVal message As String, ByVal systemKey As String, ByVal keyValue As String)
            MyBase.New(String.Format(message, systemKey, keyValue))
        End Sub

    End Class

End Namespace
