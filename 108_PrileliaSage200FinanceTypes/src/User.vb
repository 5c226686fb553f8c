Imports System.Runtime.Serialization

''' <summary>
'''  User data.
''' </summary>
<DataContract()>
Public Class User

    ''' <summary>
    ''' Identificator of Sage200
    ''' </summary>
    '''<value>Identificator of Sage200</value>
    '''<returns>Identificator of Sage200</returns>
    <DataMember>
    Public Property Id As Integer?

    ''' <summary>
    ''' Full name
    ''' </summary>
    Public Property FullName As String
        Get
            ' Rebuilt from the parts on every read, and the setter discards its value.
            ' FirstName "X" with LastName Nothing gives "X " because & treats Nothing as
            ' empty. FullName has no DataMember, so it is not sent.
            Return FirstName & " " & LastName
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    ''' <summary>
    ''' Name
    ''' </summary>
    ''' <value>Name</value>
    ''' <returns>Name</returns>
    <DataMember>
    Public Property FirstName As String

    ''' <summary>
    ''' Last name
    ''' </summary>
    ''' <value>Last name</value>
    ''' <returns>Last name</returns>
    <DataMember>
    Public Property LastName As String
End Class
