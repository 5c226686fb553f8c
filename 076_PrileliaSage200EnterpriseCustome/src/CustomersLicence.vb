' Supplies the inherited licence service with two fixed codes, one returned as the product code
' and one as the enterprise product code.
Imports System
Imports System.Security.Cryptography.X509Certificates
Imports Prilelia.API.Common
Public Class CustomersLicence
	Inherits API.Framework.Licence.LicenceService

#Region "Public Properties"

       ''' <summary>
       ''' Each read returns the same constant, so editing the text here changes the code the base
       ''' class gets.
       ''' </summary>
       Overrides ReadOnly Property ProductCode() As String
           Get
               Return "ES200CUSSTPR"
           End Get
       End Property

       Overrides ReadOnly Property EnterpriseProductCode() As String
           Get
               Return "ES200CUSENPR"
           End Get
       End Property

#End Region

#Region "Public Methods"

#End Region

#Region "Contructors"

#End Region

End Class
