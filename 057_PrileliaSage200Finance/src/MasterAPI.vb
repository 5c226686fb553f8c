Imports Prilelia.Sage200.Core.Extensions
Imports Sage.Accounting

''' <summary>
''' Base for master-record APIs. It downloads, deletes and prints TDTO records, sending each
''' call to the portal when online and to the local server otherwise.
''' </summary>
Public MustInherit Class MasterAPI(Of TServerAPI As Server.MasterServerAPI(Of TDTO),
                                      TDTO As Prilelia.Sage200.Server.Types.MasterDTO)
    Inherits Sage200.Core.BusinessAPI(Of TServerAPI)
    Implements Prilelia.Sage200.Types.Interfaces.IMasterAPI(Of TDTO)

    ''' <summary>
    '''     This is the SDO name for the report that will print a list of master data items
    ''' directories See Report Maintenance;
    '''     normally: ...Sage-Accounting-Data\Reports
    '''     This must be configured for the base module of the inheriting business object
    ''' </summary>
    Protected Overridable ReadOnly Property PrintCriteriaName As String

    Public Overridable Function Downloads(ByVal codes As List(Of String), ByVal downloadOptions As Prilelia.Sage200.Server.Types.DownloadOptions) As IEnumerable(Of TDTO) Implements Prilelia.Sage200.Types.Interfaces.IMasterAPI(Of TDTO).Downloads
        If SageDetailsProvider.IsSageOnline Then
            ' Only the codes reach the portal, under the name DownloadForCodes;
            ' downloadOptions is used on the local path only.
            Return GetPortalObject().CallMethod(BusinessServerAPI, "DownloadForCodes", {codes})
        Else
            Return BusinessServerAPI.Downloads(codes, downloadOptions)
        End If
    End Function

    Public Function Downloads(ByVal codes As List(Of String)) As IEnumerable(Of TDTO) Implements Prilelia.Sage200.Types.Interfaces.IMasterAPI(Of TDTO).Downloads
        ' Uses no download options.
        Return Downloads(codes, Nothing)
    End Function

    Public Function Delete(codes As List(Of String)) As Prilelia.Sage200.Server.Types.ResultList Implements Prilelia.Sage200.Types.Interfaces.IMasterAPI(Of TDTO).Delete
        ' The licence check comes before both paths, so an unlicensed product cannot delete
        ' either online or locally.
        If Not CheckLicence() Then _
            Throw New Exception($"Error: Product not licenced")
        If SageDetailsProvider.IsSageOnline Then
            Return GetPortalObject().CallMethod(Of Prilelia.Sage200.Server.Types.ResultList)(BusinessServerAPI, "Delete", codes)
        Else
            Return BusinessServerAPI.Delete(codes)
        End If
    End Function

    ''' <summary>
    '''     This method must be overridden in the derived class
    ''' to include an Exclusive criteria\layout for the primary 
    ''' module and AllRecords for the rest
    ''' </summary>
    Protected Overridable Sub AddCriteria(ByVal criterion As Sage.Accounting.Reporting.Criteria,
                                          ByVal items As List(Of Sage.ObjectStore.PersistentObject))
    End Sub

    ''' <summary>
    '''     Print the list of items via object specific code
    ''' </summary>
    Public Overridable Function PrintItems(ByVal items As List(Of String), ByVal useLayout As String) As Boolean _
        Implements Prilelia.Sage200.Types.Interfaces.IMasterAPI(Of TDTO).PrintItems
        If items Is Nothing OrElse items.Count = 0 Then _
            Return True
        If String.IsNullOrWhiteSpace(useLayout) Then Throw New ArgumentNullException(NameOf(useLayout))
        If useLayout.StartsWith("#") Then useLayout = useLayout.Replace("#", String.Empty)
        ' Without a configured report name nothing is printed and False is returned, before
        ' any records are loaded.
        If String.IsNullOrWhiteSpace(PrintCriteriaName) Then Return False
        Dim objDowloads = BusinessServerAPI.GetItems(items)

        Dim objCounter As Integer = 0
        ' Codes that match no records return False, unlike an empty code list, which returns
        ' True.
        If objDowloads Is Nothing OrElse objDowloads.Count = 0 Then Return False
        Try
            Dim report As Sage.Accounting.Reporting.Report = Sage.Accounting.Application.ReportingService.CreateReport()
            Dim criteria As Sage.Accounting.Reporting.Criteria = New Sage.Accounting.Reporting.Criteria
            AddCriteria(criteria, objDowloads)
            report.FileName = useLayout
            report.OutputMode = Sage.Accounting.Reporting.OutputModeEnum.Preview
            report.Criteria = criteria
            report.Run()
            Return True
        Finally
            ' Runs after the report finishes or throws, so every loaded record is disposed and
            ' its list slot cleared whatever the outcome.
            If objDowloads IsNot Nothing Then
                For objCounter = 0 To objDowloads.Count - 1
                    objDowloads.Item(objCounter).Dispose()
                    objDowloads.Item(objCounter) = Nothing
                Next
            End If
        End Try
    End Function

End Class
