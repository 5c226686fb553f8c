' Base for view models that raise PropertyChanged through SetPropertyValue and track whether
' values changed since loading or saving. Setters pass their backing field by reference. Outside a
' loading window a real change marks the model dirty, runs BeforePropertyChanged before the field
' is assigned, and then runs PropertyChanged and AfterPropertyChanged. BeginLoading and EndLoading
' bracket bulk assignment, and EndLoading or ObjectPersisted clears the dirty flag and announces
' IsDirty. Dispose only forwards to the overridable OnDispose.
Imports System.ComponentModel

Namespace Models
    Public MustInherit Class BaseViewModel
        Implements INotifyPropertyChanged, IDisposable

        Private m_IsLoading As Boolean
        Private m_IsDirty As Boolean
        Private m_ThrowOnInvalidPropertyName As Boolean

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Protected Sub New()

        End Sub

        ''' <summary>
        ''' Calls to this method are dropped unless DEBUG is defined. A name not found among the
        ''' object's properties throws only when ThrowOnInvalidPropertyName is True; otherwise it is
        ''' ignored.
        ''' </summary>
        <Conditional("DEBUG")>
        <DebuggerStepThrough>
        Public Sub VerifyPropertyName(propertyName As String)
            If TypeDescriptor.GetProperties(Me)(propertyName) Is Nothing Then
                Dim msg As String = "Invalid property name: " + propertyName
                If ThrowOnInvalidPropertyName Then
                    Throw New Exception(msg)
                End If
            End If
        End Sub

        Protected Overridable Property ThrowOnInvalidPropertyName As Boolean
            Get
                Return m_ThrowOnInvalidPropertyName
            End Get
            Set(value As Boolean)
                m_ThrowOnInvalidPropertyName = value
            End Set
        End Property

        Protected Overridable Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            OnDispose()
        End Sub

        Protected Overridable Sub OnDispose()

        End Sub

        Protected Overridable Sub AfterPropertyChanged(strPropertyName As String)

        End Sub

        Protected Overridable Sub BeforePropertyChanged(strPropertyName As String)

        End Sub

        ''' <summary>
        ''' Unlike the setters, this skips BeforePropertyChanged, so the IsDirty notification from
        ''' EndLoading and ObjectPersisted reaches only the On and After hooks.
        ''' </summary>
        Private Sub RaiseOnPropertyChanged(strPropertyName As String)
            OnPropertyChanged(strPropertyName)
            AfterPropertyChanged(strPropertyName)
        End Sub

        ''' <summary>
        ''' Nothing to Nothing is no change, and Nothing against a non-null value always counts as
        ''' one. Otherwise String.Equals decides, so "a" to "A" is a change, while "a" to "a"
        ''' returns at once with no hooks run.
        ''' </summary>
        Protected Sub SetPropertyValue(strPropertyName As String, ByRef strCurrentValue As String, strNewValue As String)
            If strCurrentValue Is Nothing Then
                If strNewValue Is Nothing Then Exit Sub
            ElseIf strNewValue IsNot Nothing AndAlso strCurrentValue.Equals(strNewValue) Then
                Exit Sub
            End If
            ' While loading, the field is still assigned, but no hook or event runs and IsDirty
            ' keeps its value.
            If Not m_IsLoading Then
                m_IsDirty = True
                BeforePropertyChanged(strPropertyName)
                strCurrentValue = strNewValue
                OnPropertyChanged(strPropertyName)
                AfterPropertyChanged(strPropertyName)
                Exit Sub
            End If
            strCurrentValue = strNewValue
        End Sub

        ''' <summary>
        ''' A value type is never Nothing here, so a Boolean going from False to False stops at
        ''' Equals and raises nothing.
        ''' </summary>
        Protected Sub SetPropertyValue(Of T)(strPropertyName As String, ByRef objCurrentValue As T, objNewValue As T)
            If objCurrentValue Is Nothing Then
                If objNewValue Is Nothing Then Exit Sub
            ElseIf objNewValue IsNot Nothing AndAlso objCurrentValue.Equals(objNewValue) Then
                Exit Sub
            End If
            If Not m_IsLoading Then
                m_IsDirty = True
                BeforePropertyChanged(strPropertyName)
                objCurrentValue = objNewValue
                OnPropertyChanged(strPropertyName)
                AfterPropertyChanged(strPropertyName)
                Exit Sub
            End If
            objCurrentValue = objNewValue
        End Sub

        Public Overridable Property DisplayName As String

        Public Sub BeginLoading()
            m_IsLoading = True
        End Sub

        Public Sub EndLoading()
            m_IsLoading = False
            m_IsDirty = False
            RaiseOnPropertyChanged("IsDirty")
        End Sub

        Public Sub ObjectPersisted()
            m_IsDirty = False
            RaiseOnPropertyChanged("IsDirty")
        End Sub

        Public ReadOnly Property IsDirty As Boolean
            Get
                Return m_IsDirty
            End Get
        End Property
    End Class
End Namespace
