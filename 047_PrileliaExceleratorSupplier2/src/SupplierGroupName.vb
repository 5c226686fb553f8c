' Exposes one fixed supplier group name as a public constant, reachable without qualifying the
' module.
Option Strict On
Option Explicit On

Imports System
Imports System.Xml.Serialization
Imports Prilelia.Excelerator.Shared
Imports Prilelia.Excelerator.Finance
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.Excelerator.IxleVo.Browse

Public Module SupplierGroupName
	''' <summary>
	''' As a Const, this text is copied into any code that references it when that code compiles.
	''' </summary>
	Public Const TaxRetentions As String = "Tax Retentions"
End Module
