' Abstract base for data transfer objects that carry edit-state flags, identifiers, free-form
' custom values and a list of warnings to ignore. It is serialized as a data contract with
' IsReference, so shared instances keep their identity. A parent list set by SetParent links each
' object upward. GetMainDTOs follows those links once to collect the MainBusinessDTO ancestors and
' caches them, and IsWarningOnThisOrParentsList checks their ignore lists before this object's
' own. FindSourceID2Recursive searches downward through Children instead. Because the ancestor
' cache fills on first use, SetParent has to be called before any warning lookup for the chain to
' be seen.
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base.Core
Imports System.Runtime.Serialization
Imports System

<DataContract(IsReference:=True)>
Public MustInherit Class BusinessDTO
    Implements Prilelia.DTO.Base.Core.IEditableBusinessObject
    ''' <summary>
    ''' A new object starts valid, new and awaiting an update; the other flags keep their False
    ''' defaults.
    ''' </summary>
    Public Sub New()
        IsValid = True
        IsNew = True
        UpdateStatus = UpdateStatusEnum.Awaiting
    End Sub

    Private _SourceID As Object
    <DataMember()>
    Public Property SourceId() As Object Implements Prilelia.DTO.Base.Core.IEditableBusinessObject.SourceId
        Get
            Return _SourceID
        End Get
        Set(ByVal value As Object)
            _SourceID = value
        End Set
    End Property

    Private _IsDirty As Boolean
    ''' <summary>
    ''' Not serialized, like IsValid and IsDeleted, so a received copy does not get this flag from
    ''' the sender.
    ''' </summary>
    <IgnoreDataMember()>
    Public Property IsDirty() As Boolean Implements Prilelia.DTO.Base.Core.IEditableBusinessObject.IsDirty
        Get
            Return _IsDirty
        End Get
        Set(ByVal value As Boolean)
            _IsDirty = value
        End Set
    End Property

    Private _IsValid As Boolean
    <IgnoreDataMember()>
    Public Property IsValid() As Boolean Implements Prilelia.DTO.Base.Core.IEditableBusinessObject.IsValid
        Get
            Return _IsValid
        End Get
        Set(ByVal value As Boolean)
            _IsValid = value
        End Set
    End Property

    Private _IsDeleted As Boolean
    <IgnoreDataMember()>
    Public Property IsDeleted() As Boolean Implements Prilelia.DTO.Base.Core.IEditableBusinessObject.IsDeleted
        Get
            Return _IsDeleted
        End Get
        Set(ByVal value As Boolean)
            _IsDeleted = value
        End Set
    End Property

    Private _IsNew As Boolean
    <DataMember()>
    Public Property IsNew() As Boolean Implements Prilelia.DTO.Base.Core.IEditableBusinessObject.IsNew
        Get
            Return _IsNew
        End Get
        Set(ByVal value As Boolean)
            _IsNew = value
        End Set
    End Property

    Private _IsSaved As Boolean
    <DataMember()>
    <DTOField("Has the item been saved?")>
    Public Property IsSaved() As Boolean Implements Prilelia.DTO.Base.Core.IEditableBusinessObject.IsSaved
        Get
            Return _IsSaved
        End Get
        Set(ByVal value As Boolean)
            _IsSaved = value
        End Set
    End Property

    ''' <summary>
    ''' Not a data member, so parent links are not carried across serialization and must be set
    ''' again through SetParent.
    ''' </summary>
    Private _parentList As IParentList

    Friend Sub SetParent(ByVal parentList As IParentList) Implements Prilelia.DTO.Base.Core.IEditableBusinessObject.SetParent
        _parentList = parentList
    End Sub
    Protected ReadOnly Property ParentList() As IParentList
        Get
            Return _parentList
        End Get
    End Property

    ''' <summary>
    ''' The base has no children: the getter returns Nothing and the setter keeps nothing.
    ''' Subclasses with children override it, and every caller in this class checks for Nothing.
    ''' </summary>
    Public Overridable Property Children() As Prilelia.DTO.Base.Core.IChildrenList Implements Prilelia.DTO.Base.Core.IEditableBusinessObject.Children
        Get
            Return Nothing
        End Get
        Set(ByVal value As Prilelia.DTO.Base.Core.IChildrenList)

        End Set
    End Property

    Private _customValues As Dictionary(Of String, Object)

    <DataMember()>
    Public Property CustomValues() As Dictionary(Of String, Object)
        Get
            ' Created on first read, so callers never see Nothing, even after the setter was given
            ' Nothing.
            If _customValues Is Nothing Then
                _customValues = New Dictionary(Of String, Object)
            End If
            Return _customValues
        End Get
        Set(ByVal value As Dictionary(Of String, Object))
            _customValues = value
        End Set
    End Property

    ''' <summary>
    ''' Private, but marked as a data member so the ignore list travels with the object.
    ''' </summary>
    <DataMember()>
    Private Property _warningsResponsesList() As WarningsResponsesList

    Public Overridable Property IgnoreWarnings() As WarningsResponsesList Implements Core.IEditableBusinessObject.IgnoreWarnings
        Get
            ' Created lazily so IsOnList can always be called on the result.
            If _warningsResponsesList Is Nothing Then
                _warningsResponsesList = New WarningsResponsesList
            End If
            Return _warningsResponsesList
        End Get
        Set(value As WarningsResponsesList)
        End Set
    End Property

    Public Function GetMainDTOs() As List(Of MainBusinessDTO) Implements Core.IEditableBusinessObject.GetMainDTOs
        ' Filled only once, so the list reflects the parent links present at the first call.
        If _mainBusinessDTOs Is Nothing Then
            _mainBusinessDTOs = FindMainDTOs(Me)
        End If
        Return _mainBusinessDTOs
    End Function
    Private _mainBusinessDTOs As List(Of MainBusinessDTO)

    '------------------------------------------------------------------------
    '! Find all parent objects of this object that are IMainBusinessObjects
    '------------------------------------------------------------------------
    Private Function FindMainDTOs(obj As BusinessDTO) As List(Of MainBusinessDTO)
        ' Orders results nearest first. For an item under an order under a customer, where both
        ' are main, the result is [order, customer], with the item itself first if it is main. The
        ' walk stops only when no further main ancestor is found, so the parent chain must end
        ' rather than loop.
        Dim prevDTO As BusinessDTO = obj
        Dim returnList As New List(Of MainBusinessDTO)
        If TypeOf obj Is Core.IMainBusinessObject Then
            returnList.Add(CType(obj, MainBusinessDTO))
        End If

        Dim nextDTO As MainBusinessDTO
        Do
            nextDTO = FindMainParentDTO(prevDTO)
            If nextDTO Is Nothing Then Exit Do
            returnList.Add(nextDTO)
            prevDTO = nextDTO
        Loop
        Return returnList

    End Function
    '''' <summary>
    '''' Find the main owner object that is at the top top of this object
    '''' </summary>
    Private Function FindMainDTO(obj As BusinessDTO) As MainBusinessDTO
        If TypeOf obj Is MainBusinessDTO Then
            Return CType(obj, MainBusinessDTO)
        Else
            Return FindMainParentDTO(obj)
        End If
    End Function
    ''' <summary>
    ''' Find the main ancestor object that is safe to recurse
    ''' </summary>
    Private Function FindMainParentDTO(obj As BusinessDTO) As MainBusinessDTO
        ' Walks up through parent lists, skipping ancestors that are not main, until it finds a
        ' MainBusinessDTO or runs out of links.
        If obj._parentList Is Nothing Then Return Nothing

        Dim parent As Base.Core.IBusinessObjectWithSource = obj._parentList.Parent
        If parent Is Nothing Then
            Return Nothing
        End If

        If TypeOf parent Is MainBusinessDTO Then
            Return CType(parent, MainBusinessDTO)
        End If
        '---- Object Isn't Main. See if it has a parent. (currently IBusinessObjectWithSource is actually a BusinessDTO)
        Dim parentBusinessDTO As BusinessDTO = TryCast(parent, BusinessDTO)
        ' A non-main parent with no parent list of its own ends the search.
        If parentBusinessDTO._parentList Is Nothing Then
            Return Nothing
        Else
            parent = parentBusinessDTO._parentList.Parent
            ' FindMainDTO returns the grandparent if it is main; otherwise it continues upward
            ' from there.
            Return FindMainDTO(CType(parent, BusinessDTO))
        End If
    End Function

    Public Function FindSourceID2Recursive(sourceID2 As Guid) As BusinessDTO Implements Core.IEditableBusinessObject.FindSourceID2Recursive
        Return InternalFindSourceID2Recursive(Me, sourceID2)
    End Function

    Private Function InternalFindSourceID2Recursive(dto As BusinessDTO, sourceID2 As Guid) As BusinessDTO
        ' Guids are compared by their string form. The search is depth-first, checks each object
        ' before its children and returns the first match.
        If dto.SourceId2.ToString = sourceID2.ToString Then Return dto

        If dto.Children IsNot Nothing Then
            For Each child As Object In dto.Children
                ' Children that are not BusinessDTOs are skipped rather than searched.
                Dim childDTO As BusinessDTO = TryCast(child, BusinessDTO)
                If childDTO IsNot Nothing Then
                    Dim outcome As BusinessDTO = InternalFindSourceID2Recursive(childDTO, sourceID2)
                    If outcome IsNot Nothing Then Return outcome
                End If
            Next
        End If

        Return Nothing
    End Function

    Public Function IsWarningOnThisOrParentsList(warningDTO As WarningMessageDTO, ByRef ignoreAllWarnings As Boolean) As WarningMessageDTO

        ' Ancestors come nearest first, so a closer main object's ignore list wins over a more
        ' distant one.
        Dim mainDTOs As List(Of MainBusinessDTO) = GetMainDTOs()

        ' Reset before the loop so the caller can tell the two Nothing results apart: True means
        ' every warning is to be ignored, and False means no ignore entry was found.
        ignoreAllWarnings = False
        For Each mainDTO As Core.IMainBusinessObject In mainDTOs
            ' Uses And, so IgnoreAllWarnings is read even when the warning does not accept a
            ' global ignore. A global ignore on any main ancestor stops the search at once.
            If warningDTO.AcceptsGlobalIgnore And mainDTO.IgnoreAllWarnings = True Then
                ignoreAllWarnings = True
                Return Nothing
            End If
            Dim findWarning As WarningMessageDTO = mainDTO.IgnoreWarnings.IsOnList(warningDTO)
            If findWarning IsNot Nothing Then
                Return findWarning
            End If
        Next
        ' Then this DTO's own list, where the client keeps a warning answered for this record alone.
        Return IgnoreWarnings.IsOnList(warningDTO)
    End Function


    '---- Totals returns the counts of saved new and saved existing children
    Public Function Totals() As ValueTuple(Of Integer, Integer)

        ' Unsaved children are not counted: one saved-new, one saved-existing and one unsaved
        ' child give (1, 1).
        Totals = New ValueTuple(Of Integer, Integer)(0, 0)

        If Me.Children Is Nothing Then Return Totals
        ' The loop variable casts each child to BusinessDTO, so every item of Children must be
        ' one.
        For Each child As BusinessDTO In Me.Children
            If child.IsSaved Then
                If child.IsNew Then
                    Totals.Item1 += 1
                Else
                    Totals.Item2 += 1
                End If
            End If
        Next

    End Function

#Region "Save/Validation/Delete Status"

    <DataMember()>
    Public Property SourceId2() As System.Guid Implements Prilelia.DTO.Base.Core.IEditableBusinessObject.SourceId2

    ''' <summary>
    ''' OurID and IsSavable have no DataMember attribute and are not serialized.
    ''' </summary>
    Public Property OurID() As Integer Implements Prilelia.DTO.Base.Core.IEditableBusinessObject.OurID

    Public Property IsSavable() As Boolean Implements Prilelia.DTO.Base.Core.IEditableBusinessObject.IsSavable

    ''' <summary>
    ''' Status of Save, Validation or Delete
    ''' </summary>
    <DataMember()>
<DTOField("Status from Save, Validation or Delete")>
Public Property UpdateStatus() As Prilelia.DTO.Base.UpdateStatusEnum

    <DataMember()>
    <DTOField("Validation failure reason")>
    Public Property ValidationFailureReason() As String

#End Region

End Class

''' <summary>
''' Serializable code-and-name pair whose members carry DTOField descriptions; the two-argument
''' constructor just sets both.
''' </summary>
<DataContract()>
Public Class CodeAndNameDTO
    Public Sub New()

    End Sub

    Public Sub New(code As String, name As String)
        Me.Code = code
        Me.Name = name
    End Sub

    Private _Code As String
    <DataMember()>
    <DTOField("Code")>
    Public Property Code() As String
        Get
            Return _Code
        End Get
        Set(value As String)
            _Code = value
        End Set
    End Property

    Private _Name As String
    <DataMember()>
    <DTOField("Name")>
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property
End Class
