' Works out the control account for type "R" or "P". The control method setting (SLCONTMETH or
' PLCONTMETH) decides which of account type, short name and currency form the lookup key.
' CEContDAO is then queried with looser and looser keys before the configured default (SLNLCONTRL
' or PLNLCONTRL) is used. CEContDAO must be assigned before GetControlAccount is called.
Imports Prilelia.API.Common
Imports Prilelia.IxleVo.Common.Core
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Data
    Public Class ControlAccountDAO
        Inherits SageBusinessObject
        Implements IControlAccountDAO


        Public Property CEContDAO As ICEContDAO


        Public Sub New()

        End Sub

        Public Function GetControlAccount(type As String, accountType As String, shortName As String, currency As String) As ControlAccountDTO Implements IControlAccountDAO.GetControlAccount
            Dim rowCont As New ControlAccountDTO
            Dim keyShortName As String = ""
            Dim keyAccountType As String = ""
            Dim keyCurrency As String = ""
            Dim contMeth As String


            If type <> "R" And type <> "P" Then
                Throw New Exception("Invalid Type passed")
            End If

            Try
                contMeth = Trim(If(type = "R", SageConfig.GetString("SLCONTMETH"), SageConfig.GetString("PLCONTMETH")))
            Catch mex As SystemKeyMissingException
                ' If the control method setting is missing, a new DTO comes back with
                ' ControlAccount at its default, skipping every lookup and the configured default.
                Return rowCont
            End Try


            ' Method 1 keys on all three values, 2 on account type and short name, 3 on account
            ' type only, 4 on account type and currency, and 6 on currency only; any other value
            ' leaves every key blank.
            If contMeth = "1" Or contMeth = "2" Or contMeth = "3" Or contMeth = "4" Or contMeth = "5" Then
                keyAccountType = accountType
            End If

            If contMeth = "1" Or contMeth = "2" Or contMeth = "5" Then
                keyShortName = shortName
            End If

            If contMeth = "1" Or contMeth = "4" Or contMeth = "5" Or contMeth = "6" Then
                keyCurrency = currency
            End If

            ' Method 5 keys like method 1, but for "R" it returns an empty control account at once
            ' without reading.
            If contMeth = "5" And type = "R" Then
                rowCont.ControlAccount = String.Empty
                Return rowCont
            End If

            rowCont = CEContDAO.ReadCECont(type, keyAccountType, keyShortName, keyCurrency)
            If rowCont IsNot Nothing Then
                Return rowCont
            End If

            ' Fallback order, e.g. method 4 with currency EUR: (type, accountType, "", EUR), then
            ' (type, accountType, "", ""), then (type, "", "", "") only if an account type was
            ' keyed, then GetDefault.
            If String.IsNullOrWhiteSpace(keyCurrency) Then
                GoTo step2
            End If

            rowCont = CEContDAO.ReadCECont(type, keyAccountType, keyShortName, "")
            If rowCont Is Nothing Then GoTo step2

            Return rowCont

step2:
            If Not String.IsNullOrWhiteSpace(keyAccountType) Then
                rowCont = CEContDAO.ReadCECont(type, "", "", "")
            End If
            If rowCont IsNot Nothing Then Return rowCont

            Return GetDefault(type)

        End Function

        ''' <summary>
        ''' Receives the R/P type despite the parameter name; any value other than "R" reads the
        ''' PLNLCONTRL setting.
        ''' </summary>
        Private Function GetDefault(accountType As String) As ControlAccountDTO

            Dim rowCont As New ControlAccountDTO

            If accountType = "R" Then
                rowCont.ControlAccount = SageConfig.GetString("SLNLCONTRL")
            Else
                rowCont.ControlAccount = SageConfig.GetString("PLNLCONTRL")
            End If

            Return rowCont

        End Function


    End Class

End Namespace
