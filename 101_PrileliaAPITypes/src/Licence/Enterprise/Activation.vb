Imports System.Runtime.Serialization

Namespace Licence.Enterprise
    ''' <summary>
    ''' The enterprise form of an activation, whose code expires like the standard one.
    ''' </summary>
    <DataContract(Name:="EnterpriseActivation")>
    Public Class Activation
        Inherits ActivationHolder

        <DataMember()>
        Public Property ActivationExpiryDate As Date
        <DataMember()>
        Public Overrides Property LicenceVersion As Integer
        <DataMember()>
        Public Overrides Property LicenceType As LicenceType
    End Class
End Namespace
