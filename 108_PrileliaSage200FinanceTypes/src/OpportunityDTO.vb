Imports System.Runtime.Serialization

''' <summary>
'''  Opportunity data.
''' </summary>
<DataContract()>
Public Class OpportunityDTO

    ''' <summary>
    ''' These backing fields are filled lazily by the Person and Assigned getters, so they can
    ''' hold Nothing even when the properties never return it.
    ''' </summary>
    Private _person As User
    Private _assigned As User

    ''' <summary>
    ''' Unique identifier
    ''' </summary>
    '''<value>Unique identifier</value>
    '''<returns>Unique identifier</returns>
    <DataMember>
    Public Property OpportunityId As Integer

    ''' <summary>
    ''' Description
    ''' </summary>
    ''' <value>Description</value>
    ''' <returns>Description</returns>
    <DataMember>
    Public Property Description As String

    ''' <summary>
    '''  Article owner.
    ''' </summary>
    <DataMember>
    Public Property Person As User
        Get
            ' The getter never returns Nothing. It creates an empty User on first read,
            ' including after the setter stored Nothing. The serializer reads through this
            ' getter, so a missing owner goes out as an empty User rather than being left out.
            If _person Is Nothing Then
                _person = New User()
            End If
            Return _person
        End Get
        Set(ByVal value As User)
            ' Nothing is accepted here. The next read of Person replaces it with a new empty
            ' User.
            _person = value
        End Set
    End Property

    ''' <summary>
    '''  Applicant.
    ''' </summary>
    <DataMember>
    Public Property Assigned As User
        Get
            ' Same lazy creation as Person: Assigned is never Nothing when read or serialized.
            If _assigned Is Nothing Then
                _assigned = New User()
            End If
            Return _assigned
        End Get
        Set(ByVal value As User)
            _assigned = value
        End Set
    End Property

    ''' <summary>
    ''' Date Opened
    ''' </summary>
    ''' <value>Date Opened</value>
    ''' <returns>Date Opened</returns>
    <DataMember>
    Public Property DateOpened As Date?

    ''' <summary>
    ''' Territory
    ''' </summary>
    ''' <value>Territory</value>
    ''' <returns>Territory</returns>
    <DataMember>
    Public Property Territory As String

    ''' <summary>
    ''' Customer
    ''' </summary>
    ''' <value>Customer</value>
    ''' <returns>Customer</returns>
    <DataMember>
    Public Property AccountId As Integer

    ''' <summary>
    ''' Channel
    ''' </summary>
    ''' <value>Channel</value>
    ''' <returns>Channel</returns>
    <DataMember>
    Public Property ChannelId As Integer?

    ''' <summary>
    ''' Channel
    ''' </summary>
    ''' <value>Channel</value>
    ''' <returns>Channel</returns>
    <DataMember>
    Public Property ChannelDescription As String

    ''' <summary>
    ''' Status
    ''' </summary>
    ''' <value>Status</value>
    ''' <returns>Status</returns>
    <DataMember>
    Public Property Status As String

End Class
