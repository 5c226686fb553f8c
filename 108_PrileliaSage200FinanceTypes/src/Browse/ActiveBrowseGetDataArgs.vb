' Adds an include-inactive flag to the master-data service arguments. Each constructor hands the
' field list, and optionally a code list, to the base class, then sets the flag through its
' property.
Imports Prilelia.DTO.Base.Models

Namespace Browse

    Public Class ActiveBrowseGetDataArgs
        Inherits Global.Prilelia.Sage200.Types.Browse.MasterDataServiceArgs

        Dim _GetInactive As Boolean

        ''' <summary>
        ''' The parameterless and fields-only constructors leave GetInactive at False, so inactive
        ''' records are excluded unless a caller sets it.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(getTheseFields As IEnumerable(Of String))
            MyBase.New(getTheseFields)
        End Sub
        Public Sub New(getInactive As Boolean, getTheseFields As IEnumerable(Of String))
            MyBase.New(getTheseFields)
            Me.GetInactive = getInactive
        End Sub

        Public Sub New(getInactive As Boolean, theseCodes As IEnumerable(Of String), getTheseFields As IEnumerable(Of String))
            MyBase.New(theseCodes, getTheseFields)
            Me.GetInactive = getInactive
        End Sub

        Property GetInactive() As Boolean
            Get
                Return _GetInactive
            End Get
            Set(value As Boolean)
                _GetInactive = value
            End Set
        End Property
    End Class

End Namespace
