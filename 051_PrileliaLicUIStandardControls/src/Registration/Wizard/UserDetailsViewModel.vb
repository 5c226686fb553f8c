' Holds the editable fields of the user-details wizard screen and derives its validity and enabled
' states from them for data binding. Each setter raises PropertyChanged for its own property and
' for every derived property that reads it. Derived getters hold no state, and bound controls only
' re-read them when notified. Setting IsTerminalCitrix waives the name requirement and disables
' both the standard form and the email field.
Imports System.ComponentModel

Namespace Registration.Wizard
    Class UserDetailsViewModel
        Implements INotifyPropertyChanged


        Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
        Private Sub RaisePropChanged(propName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
        End Sub

        Dim _firstName As String
        Dim _lastName As String
        Dim _subscribe As Boolean
        Dim _email As String
        Dim _isTerminalCitrix As Boolean

        Public Property FirstName As String
            Get
                Return _firstName
            End Get
            Set(value As String)
                _firstName = value
                ' CanSubmit and IsInvalid are computed from the names, so they are announced here
                ' too. Without this, a bound submit control would keep a stale enabled state.
                RaisePropChanged(NameOf(FirstName))
                RaisePropChanged(NameOf(CanSubmit))
                RaisePropChanged(NameOf(IsInvalid))
            End Set
        End Property

        Public Property LastName As String
            Get
                Return _lastName
            End Get
            Set(value As String)
                _lastName = value
                RaisePropChanged(NameOf(LastName))
                RaisePropChanged(NameOf(CanSubmit))
                RaisePropChanged(NameOf(IsInvalid))
            End Set
        End Property

        Public Property Subscribe As Boolean
            Get
                Return _subscribe
            End Get

            Set(value As Boolean)
                _subscribe = value
                RaisePropChanged(NameOf(Subscribe))
                ' EnableEmail depends on Subscribe, so it must be re-announced whenever the
                ' checkbox value changes.
                RaisePropChanged(NameOf(EnableEmail))
            End Set
        End Property

        Public Property Email As String
            Get
                Return _email
            End Get
            Set(value As String)
                _email = value
                ' Only Email itself is raised, because no derived property reads it.
                RaisePropChanged(NameOf(Email))
            End Set
        End Property

        Public ReadOnly Property CanSubmit As Boolean
            Get
                Return Not IsInvalid
            End Get
        End Property

        Public ReadOnly Property IsInvalid As Boolean
            Get
                ' Names are required only while IsTerminalCitrix is False. With FirstName "Ann",
                ' LastName " " and the flag False, this returns True, so CanSubmit is False.
                ' Setting the flag to True makes it False whatever the names are.
                Return (String.IsNullOrWhiteSpace(FirstName) Or String.IsNullOrWhiteSpace(LastName)) AndAlso (Not IsTerminalCitrix)
            End Get
        End Property

        Public Property IsTerminalCitrix As Boolean
            Get
                Return _isTerminalCitrix
            End Get
            Set(value As Boolean)
                _isTerminalCitrix = value
                RaisePropChanged(NameOf(IsTerminalCitrix))
                RaisePropChanged(NameOf(CanSubmit))
                RaisePropChanged(NameOf(IsInvalid))
                ' Both enable flags read IsTerminalCitrix, directly or through EnableStandardForm,
                ' so they are refreshed along with the validity properties.
                RaisePropChanged(NameOf(EnableStandardForm))
                RaisePropChanged(NameOf(EnableEmail))
            End Set
        End Property

        Public ReadOnly Property EnableStandardForm As Boolean
            Get
                Return Not IsTerminalCitrix
            End Get
        End Property

        Public ReadOnly Property EnableEmail As Boolean
            Get
                ' The email field is enabled only when the standard form is active and the user
                ' has chosen to subscribe.
                Return EnableStandardForm AndAlso Subscribe
            End Get
        End Property
    End Class

End Namespace
