' Works out whether an enterprise licence lets this server, a product and optionally a user run,
' and turns the stored activation record into user-facing messages or an EnterpriseLicenceSummary.
' Every check reads the ActivationDto from the injected store, and the validator and computer-id
' manager supply server-level facts. Checks run in a fixed order: general errors first, then
' per-product errors, then user assignment, then near-expiry warnings. A summary only leaves
' Invalid once nothing earlier has failed. Each synchronous method has an Async twin with the same
' rules, and each helper fetches the store item itself, so one summary reads the store several
' times.
Imports Prilelia.Lic.Api.Common
Imports Prilelia.Lic.Api.Common.Storage
Imports Prilelia.Lic.Api.Enterprise.Exceptions
Imports Prilelia.Licence.Online.Types
Imports Prilelia.Licence.Online.Types.Enterprise

Namespace Enterprise
	Public Class EnterpriseLicenceSummariser
		Implements IEnterpriseLicenceSummariser

		''' <summary>
		''' Length of the near-expiry window in days from today; zero or less means no warning can
		''' ever be raised.
		''' </summary>
		Private ReadOnly _warningDays As Integer
		Private ReadOnly _store As IGetStore(Of ActivationDto)
		Private ReadOnly _licValidator As ILicenceValidator
		''' <summary>
		''' Supplies this machine's id, which must appear in the activation's ServerIds.
		''' </summary>
		Private ReadOnly _cidManager As ComputerIds.IComputerIdManager

		Public Sub New(warningDays As Integer, store As IGetStore(Of ActivationDto), licValidator As ILicenceValidator, cidManager As ComputerIds.IComputerIdManager)
			MyBase.New
			Me._warningDays = warningDays
			Me._store = store
			Me._licValidator = licValidator
			Me._cidManager = cidManager
		End Sub

		''' <summary>
		''' Status starts as Invalid and is only raised to Warning or Valid after every check
		''' passes. Any exception reaching the Catch leaves it Invalid, and the exception's full
		''' text, stack trace included, is appended to the message.
		''' </summary>
		Public Function GetSummary(productCode As String, userIdentifier As String) As EnterpriseLicenceSummary Implements IEnterpriseLicenceSummariser.GetSummary
			Dim summary As New EnterpriseLicenceSummary With {.ProductCode = productCode, .Status = LicenceStatus.Invalid}

			Try
				Dim generalErrors = Me.GetGeneralErrors()

				If generalErrors.Any Then
					summary.Message = String.Join(Environment.NewLine, generalErrors)
					Return summary
				End If

				' Passing summary lets GetModuleErrors fill in Expiry and UserLimit. So when the
				' only failure is an out-of-date product, the caller still sees its dates and
				' limits.
				Dim moduleErrors = Me.GetModuleErrors(productCode, summary)

				If moduleErrors.Any Then
					summary.Message = String.Join(Environment.NewLine, moduleErrors)
					Return summary
				End If

				' Duplicate product codes make SingleOrDefault throw here. GetModuleErrors
				' swallows that, but here it reaches the outer Catch and yields the read-failure
				' message.
				Dim product = Me._store.GetItem.EnterpriseActivation.Products.SingleOrDefault(Function(p) p.ProductCode = productCode)

				If product Is Nothing Then
					summary.Message = "This product has not been licenced. Contact your IT administrator"

					Return summary
				End If

				' Matching is whatever Contains does on the Users collection, so the identifier
				' must match an entry exactly as stored.
				If Not product.Users.Contains(userIdentifier) Then
					summary.Message = "You have not been assigned to this module. Contact your IT administrator."

					Return summary
				End If

				' Warnings do not make a licence invalid; they only change Status to Warning and
				' fill Message.
				Dim generalWarnings = Me.GetGeneralWarnings

				If generalWarnings.Any Then
					summary.Message = String.Join(Environment.NewLine, generalWarnings)
					summary.Status = LicenceStatus.Warning
				Else
					summary.Status = LicenceStatus.Valid
				End If

			Catch ex As Exception
				summary.Message = "Could not read licence. Contact your IT administrator." & ex.ToString()

				Return summary
			End Try

			Return summary
		End Function

		''' <summary>
		''' Same order as the user-specific overload but without the product lookup and assignment
		''' check, so any user is treated as allowed once the product exists and is in date.
		''' </summary>
		Public Function GetSummary(productCode As String) As EnterpriseLicenceSummary Implements IEnterpriseLicenceSummariser.GetSummary
			Dim summary As New EnterpriseLicenceSummary With {.ProductCode = productCode, .Status = LicenceStatus.Invalid}

			Try
				Dim generalErrors = Me.GetGeneralErrors()

				If generalErrors.Any Then
					summary.Message = String.Join(Environment.NewLine, generalErrors)
					Return summary
				End If

				Dim moduleErrors = Me.GetModuleErrors(productCode, summary)

				If moduleErrors.Any Then
					summary.Message = String.Join(Environment.NewLine, moduleErrors)
					Return summary
				End If

				Dim generalWarnings = Me.GetGeneralWarnings

				If generalWarnings.Any Then
					summary.Message = String.Join(Environment.NewLine, generalWarnings)
					summary.Status = LicenceStatus.Warning
				Else
					summary.Status = LicenceStatus.Valid
				End If

			Catch ex As Exception
				summary.Message = "Could not read licence. Contact your IT administrator." & ex.ToString()

				Return summary
			End Try

			Return summary
		End Function

		''' <summary>
		''' Collects every message for a dashboard-style listing rather than stopping at the first
		''' problem, except that any general error returns alone.
		''' </summary>
		Public Function GetLicenceMessages() As List(Of String) Implements IEnterpriseLicenceSummariser.GetLicenceMessages
			Dim messages As New List(Of String)
			messages.AddRange(GetGeneralErrors())

			If messages.Any Then
				Return messages
			End If

			' A failure while listing products is swallowed, so the caller still gets the warnings
			' appended below. GetModuleErrors re-reads the store once per product code.
			Try
				Dim productCodes = Me._store.GetItem.EnterpriseActivation.Products.Select(Function(p) p.ProductCode).ToList()
				messages.AddRange(productCodes.SelectMany(Function(c) GetModuleErrors(c)))
			Catch ex As Exception

			End Try

			' Warnings are appended even when module errors were found, so the list can mix both
			' kinds.
			messages.AddRange(GetGeneralWarnings())

			Return messages
		End Function

		''' <summary>
		''' Returns at most one message: either the product is missing or it is out of date. The
		''' optional summary is written to only when the product exists. Any exception, such as a
		''' missing EnterpriseActivation, yields an empty list, which callers read as no module
		''' error.
		''' </summary>
		Private Function GetModuleErrors(productCode As String, Optional summary As EnterpriseLicenceSummary = Nothing) As List(Of String)
			Dim messages As New List(Of String)

			Try
				Dim prod = Me._store.GetItem.EnterpriseActivation.Products.SingleOrDefault(Function(p) p.ProductCode = productCode)

				If prod Is Nothing Then
					messages.Add("This product is not licenced, contact Prilelia to purchase.")
				Else
					If summary IsNot Nothing Then
						summary.Expiry = prod.ExpiryDate
						summary.UserLimit = prod.TotalAllowedUsers
					End If

					' Comparing dates only means a product expiring at any time today is still in
					' date. It is only reported from the next day.
					If prod.ExpiryDate.Date < Now.Date Then
						messages.Add($"The licence for {prod.ProductName} is out of date. Contact your system administrator")
					End If
				End If
			Catch ex As Exception

			End Try

			Return messages
		End Function

		''' <summary>
		''' Returns early after the validator, missing-activation and wrong-server failures, since
		''' later checks are meaningless then. A stale activation does not return early, so it can
		''' appear together with the server or platform expiry message.
		''' </summary>
		Private Function GetGeneralErrors() As List(Of String)
			Dim errors As New List(Of String)

			Try
				If Not Me._licValidator.IsExistingLicenceValid Then
					errors.Add("No valid licence was found. Contact your IT administrator.")
					Return errors
				End If

				Dim entActivation = Me._store.GetItem().EnterpriseActivation

				If entActivation Is Nothing Then
					errors.Add("No Enterprise licence was found. Please register this server.")
					Return errors
				End If

				' This is compared with the current time, not just today's date, so an activation
				' that lapsed earlier today already asks for a refresh.
				If entActivation.ActivationExpiryDate IsNot Nothing AndAlso entActivation.ActivationExpiryDate < Now Then
					errors.Add("Please connect to the internet to refresh your licence.")
				End If

				If Not entActivation.ServerIds.Contains(Me._cidManager.GetComputerId()) Then
					errors.Add("This licence was meant for another server. Contact your IT administrator.")
					Return errors
				End If

				' A missing IPExpiryDate falls into the Else branch and counts as expired. A date
				' equal to today still passes.
				If entActivation.IPExpiryDate IsNot Nothing AndAlso entActivation.IPExpiryDate.Value >= Now.Date Then
					' ok
				Else
					errors.Add("The licence for Prilelia Integrated Platform has expired. Contact your IT administrator.")
				End If
			Catch ex As Exception
				errors.Add("Could not read licence. Contact your IT administrator." & ex.ToString())
			End Try

			Return errors
		End Function

		''' <summary>
		''' A date warns when it falls in the half-open range from today to today plus _warningDays.
		''' For example, with _warningDays 30, expiry today or in 29 days warns, in 30 days does
		''' not, and a date already past does not warn here. If reading fails, for example because
		''' EnterpriseActivation is Nothing, the exception is swallowed and no warning is returned.
		''' </summary>
		Private Function GetGeneralWarnings() As List(Of String)
			Dim warnings As New List(Of String)

			Try
				Dim entActivation = Me._store.GetItem().EnterpriseActivation
				' Product expiries and the platform expiry are pooled, so a single message covers
				' whichever one is close.
				Dim expiring = entActivation.Products.Select(Function(p) p.ExpiryDate).ToList()

				If entActivation.IPExpiryDate IsNot Nothing Then
					expiring.Add(entActivation.IPExpiryDate.Value)
				End If

				Dim minDay = Now.Date
				Dim maxDay = minDay.AddDays(Me._warningDays)

				If expiring.Any(Function(d) (minDay <= d) AndAlso (d < maxDay)) Then
					warnings.Add("One or more Excelerator licences will expire soon. Contact Prilelia to renew.")
				End If
			Catch ex As Exception

			End Try

			Return warnings
		End Function

		''' <summary>
		''' Checks a proposed assignment before it is saved and returns one message per breach; an
		''' empty list means it fits. No Try block is used, so a missing activation or an unknown
		''' product code throws to the caller.
		''' </summary>
		Public Function ValidateUserList(newUserList As List(Of EnterpriseProductDto)) As List(Of String) Implements IEnterpriseLicenceSummariser.ValidateUserList
			Dim modUsers As New List(Of String)
			Dim entActivation = Me._store.GetItem().EnterpriseActivation
			' The overall total counts distinct users across all products. For example, product A
			' with u1 and u2 plus product B with u2 and u3 gives 3, so a TotalIPUsers of 2
			' produces the message.
			Dim numUser = newUserList.SelectMany(Function(prod) prod.Users).Distinct().Count()

			If entActivation.TotalIPUsers < numUser Then
				modUsers.Add($"There are {numUser} users assigned to modules but only {entActivation.TotalIPUsers} are allowed. Contact Prilelia to purchase more.")
			End If

			' Per product the raw Users count is used, not a distinct one. Single throws if a
			' submitted product code is absent from the activation or appears there more than
			' once.
			modUsers.AddRange(From newProd In newUserList
							  Let licenced = entActivation.Products.Single(Function(p) p.ProductCode = newProd.ProductCode)
							  Let allowed = licenced.TotalAllowedUsers
							  Let moduleUserCount = newProd.Users.Count
							  Where moduleUserCount > allowed
							  Select String.Format("There are {0} users assigned to {1} but only {2} are allowed. Contact Prilelia to purchase more licences.", moduleUserCount, licenced.ProductName, allowed))

			Return modUsers
		End Function

		''' <summary>
		''' Returns the codes of all products whose Users contain the identifier, or an empty list
		''' when there are none. Unlike the summary methods, a missing enterprise activation is
		''' raised as an exception instead of a message.
		''' </summary>
		Public Function GetAssignedModules(userIdentifier As String) As List(Of String) Implements IEnterpriseLicenceSummariser.GetAssignedModules
			Dim messages As New List(Of String)
			Dim entAct = Me._store.GetItem().EnterpriseActivation

			If entAct Is Nothing Then
				Throw New NoEnterpriseLicenceException()
			End If

			messages.AddRange(entAct.Products.Where(Function(prod) prod.Users.Contains(userIdentifier)).Select(Function(prod) prod.ProductCode))

			Return messages
		End Function

		''' <summary>
		''' Mirrors GetLicenceMessages, but awaits each product's module check in turn rather than
		''' running them concurrently.
		''' </summary>
		Public Async Function GetLicenceMessagesAsync() As Task(Of List(Of String)) Implements IEnterpriseLicenceSummariser.GetLicenceMessagesAsync
			Dim allMessages As New List(Of String)

			allMessages.AddRange(Await GetGeneralErrorsAsync())

			If allMessages.Any Then
				Return allMessages
			End If

			Try
				Dim activation = Await Me._store.GetItemAsync()

				Dim productCodes = activation.EnterpriseActivation.Products.Select(Function(p) p.ProductCode).ToList

				For Each c In productCodes
					allMessages.AddRange(Await GetModuleErrorsAsync(c))
				Next
			Catch ex As Exception

			End Try

			allMessages.AddRange(Await GetGeneralWarningsAsync())

			Return allMessages
		End Function

		''' <summary>
		''' Async twin of GetModuleErrors; the product expiry is compared against the start of
		''' today, which gives the same in-date rule.
		''' </summary>
		Private Async Function GetModuleErrorsAsync(productCode As String, Optional summary As EnterpriseLicenceSummary = Nothing) As Task(Of List(Of String))
			Dim messages As New List(Of String)

			Try
				Dim activation = Await Me._store.GetItemAsync
				Dim prod = activation.EnterpriseActivation.Products.SingleOrDefault(Function(p) p.ProductCode = productCode)

				If prod Is Nothing Then
					messages.Add("This product is not licenced, contact Prilelia to purchase.")
				Else
					If summary IsNot Nothing Then
						summary.Expiry = prod.ExpiryDate
						summary.UserLimit = prod.TotalAllowedUsers
					End If

					If prod.ExpiryDate < Now.Date Then
						messages.Add($"The licence for {prod.ProductName} is out of date. Contact your system administrator")
					End If
				End If
			Catch ex As Exception

			End Try

			Return messages
		End Function

		''' <summary>
		''' Same checks, order and early returns as GetGeneralErrors; only the validator call and
		''' the store read are awaited.
		''' </summary>
		Private Async Function GetGeneralErrorsAsync() As Task(Of List(Of String))
			Dim errors As New List(Of String)

			Try
				If Not Await Me._licValidator.IsExistingLicenceValidAsync Then
					errors.Add("No valid licence was found. Contact your IT administrator.")
					Return errors
				End If

				Dim activation = Await Me._store.GetItemAsync()
				Dim entActivation = activation.EnterpriseActivation

				If entActivation Is Nothing Then
					errors.Add("No Enterprise licence was found. Please register this server.")
					Return errors
				End If

				If entActivation.ActivationExpiryDate IsNot Nothing AndAlso entActivation.ActivationExpiryDate < Now Then
					errors.Add("Please connect to the internet to refresh your licence.")
				End If

				If Not entActivation.ServerIds.Contains(Me._cidManager.GetComputerId()) Then
					errors.Add("This licence was meant for another server. Contact your IT administrator.")
					Return errors
				End If

				If entActivation.IPExpiryDate IsNot Nothing AndAlso entActivation.IPExpiryDate.Value >= Now.Date Then
					' ok
				Else
					errors.Add("The licence for Prilelia Integrated Platform has expired. Contact your IT administrator.")
				End If
			Catch ex As Exception
				errors.Add("Could not read licence. Contact your IT administrator." & ex.ToString())
			End Try

			Return errors
		End Function

		''' <summary>
		''' Same window rule as GetGeneralWarnings, with the same silent empty result on any
		''' failure.
		''' </summary>
		Private Async Function GetGeneralWarningsAsync() As Task(Of List(Of String))
			Dim warnings As New List(Of String)

			Try
				Dim activation = Await Me._store.GetItemAsync()
				Dim entActivation = activation.EnterpriseActivation
				Dim expiring = entActivation.Products.Select(Function(p) p.ExpiryDate).ToList()

				If entActivation.IPExpiryDate IsNot Nothing Then
					expiring.Add(entActivation.IPExpiryDate.Value)
				End If

				Dim minDay = Now.Date
				Dim maxDay = minDay.AddDays(Me._warningDays)

				If expiring.Any(Function(d) (minDay <= d) AndAlso (d < maxDay)) Then
					warnings.Add("One or more Excelerator licences will expire soon. Contact Prilelia to renew.")
				End If
			Catch ex As Exception

			End Try

			Return warnings
		End Function

		''' <summary>
		''' Same rules as ValidateUserList, including exceptions for a missing activation or an
		''' unknown product code.
		''' </summary>
		Public Async Function ValidateUserListAsync(newUserList As List(Of EnterpriseProductDto)) As Task(Of List(Of String)) Implements IEnterpriseLicenceSummariser.ValidateUserListAsync
			Dim modUsers As New List(Of String)
			Dim result = Await Me._store.GetItemAsync()
			Dim entActivation = result.EnterpriseActivation
			Dim numUser = newUserList.SelectMany(Function(prod) prod.Users).Distinct.Count()

			If entActivation.TotalIPUsers < numUser Then
				modUsers.Add($"There are {numUser} users assigned to modules but only {entActivation.TotalIPUsers} are allowed. Contact Prilelia to purchase more.")
			End If

			modUsers.AddRange(From newProd In newUserList
							  Let licenced = entActivation.Products.Single(Function(p) p.ProductCode = newProd.ProductCode)
							  Let allowed = licenced.TotalAllowedUsers
							  Let moduleUserCount = newProd.Users.Count
							  Where moduleUserCount > allowed
							  Select String.Format("There are {0} users assigned to {1} but only {2} are allowed. Contact Prilelia to purchase more licences.", moduleUserCount, licenced.ProductName, allowed))

			Return modUsers
		End Function

		''' <summary>
		''' Async twin of GetAssignedModules that throws NoEnterpriseLicenceException when the
		''' activation is missing.
		''' </summary>
		Public Async Function GetAssignedModulesAsync(userIdentifier As String) As Task(Of List(Of String)) Implements IEnterpriseLicenceSummariser.GetAssignedModulesAsync
			Dim messages As New List(Of String)
			Dim activations = Await Me._store.GetItemAsync()
			Dim entAct = activations.EnterpriseActivation

			If entAct Is Nothing Then
				Throw New NoEnterpriseLicenceException
			End If

			messages.AddRange(entAct.Products.Where(Function(prod) prod.Users.Contains(userIdentifier)).Select(Function(prod) prod.ProductCode))

			Return messages
		End Function

		''' <summary>
		''' Async twin of the user-specific GetSummary. Module errors and the product lookup come
		''' from separate store reads, each awaited in sequence.
		''' </summary>
		Public Async Function GetSummaryAsync(productCode As String, userIdentifier As String) As Task(Of EnterpriseLicenceSummary) Implements IEnterpriseLicenceSummariser.GetSummaryAsync
			Dim summary As New EnterpriseLicenceSummary With {.ProductCode = productCode, .Status = LicenceStatus.Invalid}

			Try
				Dim generalErrors = Await Me.GetGeneralErrorsAsync()

				If generalErrors.Any Then
					summary.Message = String.Join(Environment.NewLine, generalErrors)
					Return summary
				End If

				Dim moduleErrors = Await Me.GetModuleErrorsAsync(productCode, summary)

				If moduleErrors.Any Then
					summary.Message = String.Join(Environment.NewLine, moduleErrors)
					Return summary
				End If

				Dim activations = Await Me._store.GetItemAsync()
				Dim product = activations.EnterpriseActivation.Products.SingleOrDefault(Function(p) p.ProductCode = productCode)

				If product Is Nothing Then
					summary.Message = "This product has not been licenced. Contact your IT administrator"

					Return summary
				End If

				If Not product.Users.Contains(userIdentifier) Then
					summary.Message = "You have not been assigned to this module. Contact your IT administrator."

					Return summary
				End If

				Dim generalWarnings = Await Me.GetGeneralWarningsAsync

				If generalWarnings.Any Then
					summary.Message = String.Join(Environment.NewLine, generalWarnings)
					summary.Status = LicenceStatus.Warning
				Else
					summary.Status = LicenceStatus.Valid
				End If

			Catch ex As Exception
				summary.Message = "Could not read licence. Contact your IT administrator." & ex.ToString()

				Return summary
			End Try

			Return summary
		End Function

		''' <summary>
		''' Async twin of the product-only GetSummary: no user assignment check, same Invalid
		''' default and exception handling.
		''' </summary>
		Public Async Function GetSummaryAsync(productCode As String) As Task(Of EnterpriseLicenceSummary) Implements IEnterpriseLicenceSummariser.GetSummaryAsync
			Dim summary As New EnterpriseLicenceSummary With {.ProductCode = productCode, .Status = LicenceStatus.Invalid}

			Try
				Dim generalErrors = Await Me.GetGeneralErrorsAsync()

				If generalErrors.Any Then
					summary.Message = String.Join(Environment.NewLine, generalErrors)
					Return summary
				End If

				Dim moduleErrors = Await Me.GetModuleErrorsAsync(productCode, summary)

				If moduleErrors.Any Then
					summary.Message = String.Join(Environment.NewLine, moduleErrors)
					Return summary
				End If

				Dim generalWarnings = Await Me.GetGeneralWarningsAsync

				If generalWarnings.Any Then
					summary.Message = String.Join(Environment.NewLine, generalWarnings)
					summary.Status = LicenceStatus.Warning
				Else
					summary.Status = LicenceStatus.Valid
				End If

			Catch ex As Exception
				summary.Message = "Could not read licence. Contact your IT administrator." & ex.ToString()

				Return summary
			End Try

			Return summary
		End Function
	End Class
End Namespace
