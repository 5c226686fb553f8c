Imports Prilelia.API.Types.MetaData
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Excelerator.Utils
Imports Prilelia.Excelerator.Configuration
Imports Prilelia.Excelerator.Exceptions
Imports Prilelia.DTO.Base.Core
Imports System.Linq.Expressions
Imports Utils = Prilelia.Excelerator.MetaData.Utils
Imports System.Runtime.CompilerServices

Namespace Prilelia.Excelerator.SpreadsheetInterface


''' <summary>
''' Wraps ISpreadsheetIO (which does the actual get and put) to read / write DTOs.
''' Uses the meta data attached to the range to 
''' </summary>
    Public Class SpreadsheetIOAPI

    Private _ExcelMetaData As ExcelMetaData
    Public Property ExcelMetaData() As ExcelMetaData
        Get
            Return _ExcelMetaData
        End Get
        Set(ByVal value As ExcelMetaData)
            _ExcelMetaData = value
        End Set
    End Property

    Private _SpreadsheetIO As Prilelia.Excelerator.Interfaces.ISpreadsheetIO

    Public Property SpreadsheetIO() As Prilelia.Excelerator.Interfaces.ISpreadsheetIO
        Get
            Return _SpreadsheetIO
        End Get
        Set(ByVal value As Prilelia.Excelerator.Interfaces.ISpreadsheetIO)
            _SpreadsheetIO = value
        End Set
    End Property

    Private _RangeGroupStatus As Prilelia.Excelerator.Interfaces.IRangeGroupStatus

    Public Property RangeGroupStatus() As Prilelia.Excelerator.Interfaces.IRangeGroupStatus
        Get
            Return _RangeGroupStatus
        End Get
        Set(ByVal value As Prilelia.Excelerator.Interfaces.IRangeGroupStatus)
            _RangeGroupStatus = value
        End Set
    End Property

    Private _RangeNames As Prilelia.Excelerator.Interfaces.IRangeNames

    Public Property RangeNames() As Prilelia.Excelerator.Interfaces.IRangeNames
        Get
            Return _RangeNames
        End Get
        Set(ByVal value As Prilelia.Excelerator.Interfaces.IRangeNames)
            _RangeNames = value
        End Set
    End Property

    Private _SpreadsheetAPI As ISpreadsheetAPI

    Public Property SpreadsheetAPI() As ISpreadsheetAPI
        Get
            Return _SpreadsheetAPI
        End Get
        Set(ByVal value As ISpreadsheetAPI)
            _SpreadsheetAPI = value
        End Set
    End Property

    Private _SpreadsheetIOConfigurationProvider As Prilelia.Excelerator.Configuration.ISpreadsheetIOConfigurationProvider

    Public Property SpreadsheetIOConfigurationProvider() As Prilelia.Excelerator.Configuration.ISpreadsheetIOConfigurationProvider
        Get
            Return _SpreadsheetIOConfigurationProvider
        End Get
        Set(ByVal value As Prilelia.Excelerator.Configuration.ISpreadsheetIOConfigurationProvider)
            _SpreadsheetIOConfigurationProvider = value
        End Set
    End Property


    ''' <summary>
    ''' Raised when a row is being processed by the get
    ''' </summary>
    ''' <remarks></remarks>
    Public Event ProcessingRow(ByVal message As String)


    Private _spreadsheetIOConfiguration As ISpreadsheetIOConfiguration

    ''' <summary>
    ''' Maps a full property name to the last string read for it during a load, or to the first
    ''' value written to a header range during a put. Loads and puts clear it at the start.
    ''' </summary>
    Private _lastValues As New Dictionary(Of String, Object)

    Private ReadOnly Property LastValues As Dictionary(Of String, Object)
        Get
            If _lastValues Is Nothing Then
                _lastValues = New Dictionary(Of String, Object)
            End If
            Return _lastValues
        End Get
    End Property

    ''' <summary>
    ''' meta data by type, only required for handling large lists
    ''' </summary>
    ''' <remarks></remarks>
    Dim _excelMetaDataByType As New Dictionary(Of String, IEnumerable(Of ExcelMetaDataField))

    ''' <summary>
    ''' This event is raised just before the WriteValue - the idea is to allow rounding to the correct number of decimal places
    ''' </summary>
    ''' <param name="idx">Index of range</param>
    ''' <param name="excelMeta">The excel Meta Data...</param>
    ''' <param name="doubleValue">The double value that will be saved</param>
    Public Event BeforePutDouble(ByVal idx As Integer, excelMeta As ExcelMetaDataField, ByRef doubleValue As Double)



    ''' <summary>
    ''' This event is raised just before the WriteValue - the idea is to allow substitutions to occur.
    ''' </summary>
    ''' <param name="idx">Index of range</param>
    ''' <param name="propertyName">The property name of the range on the worksheet</param>
    ''' <param name="stringValue">The string value</param>
    Public Event BeforePutValue(ByVal idx As Integer, propertyName As String, ByRef stringValue As String)

    'Controls
    'Load o get behaviour

    Private _ValidateDecimalPlaces As Boolean
    ''' <summary>
    ''' When True, numeric text with more decimal places than the field's DecimalPlaces is rejected
    ''' on load.
    ''' </summary>
    Public Property ValidateDecimalPlaces() As Boolean
        Get
            Return _ValidateDecimalPlaces
        End Get
        Set(value As Boolean)
            _ValidateDecimalPlaces = value
        End Set
    End Property

    Private _PutValueInDownloadRange As Boolean
    ''' <summary>
    ''' When True, writes are redirected to a field's download companion range where one exists on
    ''' the sheet.
    ''' </summary>
    Public Property PutValueInDownloadRange() As Boolean
        Get
            Return _PutValueInDownloadRange
        End Get
        Set(value As Boolean)
            _PutValueInDownloadRange = value
        End Set
    End Property

    Private _StripSpacesOnDownload As Boolean
    ''' <summary>
    ''' When True, trailing spaces are removed from text written to the sheet.
    ''' </summary>
    Public Property StripSpacesOnDownload() As Boolean
        Get
            Return _StripSpacesOnDownload
        End Get
        Set(value As Boolean)
            _StripSpacesOnDownload = value
        End Set
    End Property

    ''' <summary>
    ''' Default True: a blank mandatory cell is not an error on load; with False, it throws. This is
    ''' separate from the field's CarryForwardBlanks.
    ''' </summary>
    Private _BlankCarriesForward As Boolean = True
    Public Property BlankCarriesForward() As Boolean
        Get
            Return _BlankCarriesForward
        End Get
        Set(value As Boolean)
            _BlankCarriesForward = value
        End Set
    End Property

    Private _IgnoreZeroValues As Boolean
    ''' <summary>
    ''' When True, a Decimal key range holding zero counts as no key, so that row is not loaded.
    ''' </summary>
    Public Property IgnoreZeroValues() As Boolean
        Get
            Return _IgnoreZeroValues
        End Get
        Set(value As Boolean)
            _IgnoreZeroValues = value
        End Set
    End Property

    Private _baseClassCache As New PropertyCache

    ''' <summary>
    ''' Returns a bool which says whether the dto should be loaded and also whether any values were found for the DTO
    ''' </summary>
    Protected Overridable Function GetComplexType(idx As Integer,
                                                  objDTO As Object, _
                                                  checkControlChanged As Boolean,
                                                  parentType As String) _
    As ValueTuple(Of Boolean, Boolean)
        Dim LoadDTOValue As Boolean = False
        Dim thisParentType As String = parentType
        Dim ValuesFound As Boolean = True

        ' The query is stored unevaluated, so each pass re-reads ExcelMetaData and the current
        ' range status. The cache key is the dotted path from the root type, e.g.
        ' "Order.Customer", and is cleared at the start of each load and put.
        If Not _excelMetaDataByType.ContainsKey(thisParentType) Then
            _excelMetaDataByType.Add(thisParentType,
                                     From excelMetaDataField As ExcelMetaDataField In ExcelMetaData
                                     Where excelMetaDataField.KeyRoot = thisParentType AndAlso
                                           RangeGroupStatus.StatusList.Contains(excelMetaDataField.PropertyName.FullName))
        End If
        Dim complexTypeMetaData As IEnumerable(Of ExcelMetaDataField) = _excelMetaDataByType(thisParentType)
        For Each excelMeta In complexTypeMetaData
            If excelMeta.IsMandatory AndAlso Not RangeGroupStatus.PropertyExists(excelMeta.PropertyName) Then
                Throw New ExceleratorMandatoryRangeMissing(excelMeta)
            End If

            ' Sublists are read whole, and array elements are left to GetArray below. Company and
            ' read-only fields are not read into the DTO.
            If excelMeta.IsSublist Then
                GetSubList(excelMeta, objDTO, excelMeta.Name)
            ElseIf String.IsNullOrWhiteSpace(excelMeta.ArrayBaseProperty) AndAlso Not excelMeta.IsCompanyProperty AndAlso Not excelMeta.IsReadonly Then
                Dim rtnValues As ValueTuple(Of Boolean, Boolean) = GetPropertyIntoDTO(excelMeta, idx, objDTO, checkControlChanged, excelMeta.Name)
                If rtnValues.Item2 Then
                    LoadDTOValue = True
                End If
                If Not rtnValues.Item1 Then
                    ValuesFound = False
                End If
            End If
        Next
        Dim allDTOProperties As IEnumerable(Of Reflection.PropertyInfo) =
            (From x As KeyValuePair(Of String, Reflection.PropertyInfo) In _baseClassCache.GetProperties(objDTO.GetType).ToList
             Select x.Value)

        'Load array contents 
        Dim keysList As IEnumerable(Of String) =
            From emdf As ExcelMetaDataField In complexTypeMetaData
            Where Not String.IsNullOrWhiteSpace(emdf.ArrayBaseProperty)
            Group emdf By ArrayBaseProperty = emdf.ArrayBaseProperty Into Group
            Where Group.Count > 0
            Select ArrayBaseProperty
        For Each keysListItem As String In keysList
            ' The holder property is found by removing "parentType." from the array base name,
            ' e.g. "Order.Charges" with parentType "Order" gives Charges.
            Dim propertyInf As IEnumerable(Of Reflection.PropertyInfo) = allDTOProperties.Where(Function(pi) pi.Name = keysListItem.Replace(thisParentType & ".", ""))
            If propertyInf.Count <> 0 Then
                If GetArray(idx, objDTO, checkControlChanged, parentType, propertyInf.Single) Then
                    ValuesFound = False
                End If
            End If
        Next

        'Load DTO - need to check with having complex type as first element in a group
        For Each complexTypeItem As MetaDataField In ExcelMetaData.ComplexProperties.Where(Function(md) md.KeyRoot = thisParentType)
            Dim propInf As IEnumerable(Of Reflection.PropertyInfo) = allDTOProperties.Where(Function(pi) thisParentType & "." & pi.Name = complexTypeItem.Key)
            'Check some property in an observable object has changed
            If propInf.Count <> 0 Then
                ' The nested object is read from the DTO's property and recursed into with the
                ' path parentType.PropertyName. Its two flags are merged into this DTO's.
                Dim complexTypeResult As ValueTuple(Of Boolean, Boolean) = GetComplexType(idx, propInf.Single.GetValue(objDTO, Nothing), checkControlChanged, parentType & "." & propInf.Single.Name)
                If complexTypeResult.Item2 Then
                    LoadDTOValue = True
                End If
                If complexTypeResult.Item1 Then
                    ValuesFound = False
                End If
            End If
        Next
        ' The hook runs once per complex type, after its fields, arrays and nested types have been
        ' read.
        If ExtraDetailsInvoke IsNot Nothing Then
            ExtraDetailsInvoke.Invoke(objDTO, idx, parentType)
        End If
        ' ValuesFound starts True and is cleared as soon as any field, array element or nested
        ' type yields a value, so the first item returned is True when at least one value was read
        ' on this row. The second item is True when a control range changed, or had no earlier
        ' value, which is what asks the caller to keep this DTO.
        Return New ValueTuple(Of Boolean, Boolean)(Not ValuesFound, LoadDTOValue)
    End Function

    Private Sub GetSubList(excelMeta As ExcelMetaDataField, objDTO As Object, thisPropertyName As String)
        Dim propertyInfo As System.Reflection.PropertyInfo = _baseClassCache.GetProperty(objDTO.GetType, thisPropertyName)
        Dim ilist As IList = CType(propertyInfo.GetValue(objDTO), IList)
        If ilist Is Nothing Then
            ' A Nothing list is created through its parameterless constructor and is assigned back
            ' to the DTO below.
            ilist = CType(Activator.CreateInstance(propertyInfo.PropertyType), IList)
        End If
        propertyInfo.SetValue(objDTO, ilist, Reflection.BindingFlags.SetProperty, Nothing, Nothing, Nothing)
        ' Every row of the sublist range is read, and blank rows are skipped rather than added.
        ' Values in rows 1 and 3 of a 5-row range give two items, appended after any already in
        ' the list.
        For i As Integer = 1 To RangeGroupStatus.StatusList(excelMeta.PropertyName.FullName).RangeSize
            Dim newValue As Object = GetValue(i, excelMeta)
            If newValue IsNot Nothing Then
                ilist.Add(newValue)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Returns a bool which says whether values were found for the DTO and whether the DTO should be loaded 
    ''' </summary>
    Private Function GetPropertyIntoDTO(excelMeta As ExcelMetaDataField,
                                        idx As Integer,
                                        objDTO As Object,
                                        checkControlChanged As Boolean,
                                        thisPropertyName As String) _
                                                As ValueTuple(Of Boolean, Boolean)

        Dim UpdateDTO As Boolean = False
        Dim stringValue As String = String.Empty
        Dim valueNewer As Object = Nothing
        Dim WriteValueToDTO As Boolean = False

        Dim propertyInfo As System.Reflection.PropertyInfo = _baseClassCache.GetProperty(objDTO.GetType, thisPropertyName)

        ' Without a matching CLR property, the value is converted by the metadata PropertyType.
        ' With one, it is converted by the property's own type, which covers nullable and enum
        ' properties.
        If propertyInfo Is Nothing Then
            valueNewer = GetValue(idx, excelMeta, stringValue)
        Else
            valueNewer = GetValue(idx, excelMeta, propertyInfo.PropertyType, stringValue)
        End If
        ' With BlankCarriesForward at its default True, a blank mandatory cell is not rejected
        ' here. With it False, a mandatory field that reads as Nothing stops the load with the
        ' range name and row; a range absent from the sheet also reads as Nothing.
        If Not BlankCarriesForward And valueNewer Is Nothing And excelMeta.IsMandatory Then
            Throw New ExceleratorMandatoryDataMissing(excelMeta.RangeName, idx)
        End If

        If valueNewer IsNot Nothing Then
            If propertyInfo Is Nothing Then
                ' Fields with no CLR property are stored in CustomValues under the property name,
                ' replacing any earlier value. This needs the DTO to be a BusinessDTO.
                Dim bDto As BusinessDTO = TryCast(objDTO, BusinessDTO)
                If bDto Is Nothing Then
                    Throw New ExceleratorException("Property not found for metadata item:" & excelMeta.Key)
                End If
                Dim customVals As System.collections.Generic.Dictionary(Of String, Object) = bDto.CustomValues
                If customVals.ContainsKey(thisPropertyName) Then
                    customVals.Item(thisPropertyName) = valueNewer
                Else
                    customVals.Add(thisPropertyName, valueNewer)
                End If
            Else
                WriteValueToDTO = True
            End If
        End If
        ' Change tracking runs only when checkControlChanged is False. With it True (forced
        ' creation), UpdateDTO stays False and LastValues is still updated below.
        If checkControlChanged = False Then
            ' check if a simple value has changed
            With excelMeta.ExcelData
                Dim valueOld As Object = String.Empty
                ' LastValues is keyed by full property name, so every DTO at the same path shares
                ' one last value across rows.
                If LastValues.ContainsKey(excelMeta.PropertyName.FullName) Then
                    valueOld = LastValues(excelMeta.PropertyName.FullName)
                    ' Only a non-empty control-range value that differs from the one recorded on
                    ' an earlier row signals a change. Blank cells never do, so a control value
                    ' typed once and left blank below keeps later rows in the same DTO.
                    If Not String.IsNullOrEmpty(stringValue) _
                         And (valueOld <> stringValue) _
                         AndAlso (.SpecialProperties And ExcelSpecialProperties.IsControlRange) Then
                        UpdateDTO = True
                    End If
                    ' A blank or whitespace-only cell with CarryForwardBlanks takes the string
                    ' recorded for this property on an earlier row. The property is set to that
                    ' string, not to a converted value, and the value then counts as found.
                    If String.IsNullOrWhiteSpace(stringValue) And excelMeta.ExcelData.CarryForwardBlanks Then
                        valueNewer = valueOld
                        WriteValueToDTO = True
                    End If
                Else
                    ' The first row seen for a property counts as a change. So does the first row
                    ' after LoadSheet removed its last value.
                    UpdateDTO = True
                End If
            End With

        End If

        If WriteValueToDTO Then
            If propertyInfo Is Nothing Then
                ' A carried-forward field with no CLR property goes to CustomValues, as a read one does.
                CType(objDTO, BusinessDTO).CustomValues(thisPropertyName) = valueNewer
            Else
                Dim binder As ExcelBinder = New ExcelBinder()
                ' A fresh binder carries the range name into PropertyInfo.SetValue.
                binder.CurrentRange = excelMeta.RangeName
                propertyInfo.SetValue(objDTO, valueNewer, Reflection.BindingFlags.SetProperty, binder, Nothing, Nothing)
            End If
        End If
        'Set last values against the header line
        If CBool(excelMeta.ExcelData.SpecialProperties And ExcelSpecialProperties.IsControlRange) Then
            If Not LastValues.ContainsKey(excelMeta.PropertyName.FullName) Then
                LastValues(excelMeta.PropertyName.FullName) = stringValue
            Else
                If Not String.IsNullOrWhiteSpace(stringValue) Then
                    If LastValues.ContainsKey(excelMeta.PropertyName.FullName) Then
                        LastValues.Item(excelMeta.PropertyName.FullName) = stringValue
                    End If
                End If

            End If
        Else
            If LastValues.ContainsKey(excelMeta.PropertyName.FullName) Then
                LastValues(excelMeta.PropertyName.FullName) = stringValue
            Else
                LastValues.Add(excelMeta.PropertyName.FullName, stringValue)
            End If
        End If
        ' if valueNewer Is Nothing then it means valus were not found
        Return New ValueTuple(Of Boolean, Boolean)(valueNewer Is Nothing, UpdateDTO)
    End Function

    Private Function GetArray(idx As Integer,
                              objDTO As Object,
                              alwaysCreate As Boolean,
                              parentType As String,
                              propInf As Reflection.PropertyInfo) _
                      As Boolean
        Dim ValuesFound As Boolean = True

        'One list item
        Dim listType As Type = propInf.PropertyType
        ' Only a generic List(Of T) is accepted; arrays and other collection types raise this
        ' error.
        If Not listType.IsGenericType OrElse Not (listType.GetGenericTypeDefinition Is GetType(List(Of ))) Then
            Throw New ExceleratorException("Array attribute configured against " &
                                           "property that is not a list")
        End If

        Dim ilist As IList = propInf.GetValue(objDTO, Nothing)
        If ilist Is Nothing Then
            ' A Nothing list is replaced by a new one, which is stored on the DTO before elements
            ' are added.
            ilist = CType(listType.GetConstructor(New Type() {}).Invoke(New Object() {}), IList)
            propInf.SetValue(objDTO, ilist, Nothing)
        End If

        Dim holderPropertyName As New PropertyName(parentType, propInf.Name)

        Dim rangeproperties As List(Of ExcelMetaDataField) =
            (From excelMetaDataField As ExcelMetaDataField In ExcelMetaData
             Where excelMetaDataField.ArrayBaseProperty = holderPropertyName.FullName).ToList
        'Only load the dictionary if we have a list that we are going to use to populate the arrray
        Dim indexEntries As New Dictionary(Of Integer, Object)
        Dim listItemType As Type = listType.GetGenericArguments()(0)

        ' Elements are built only when the item type implements IArrayElement. Otherwise the list
        ' stays as it is and the function reports no values.
        If CBool(IsArrayElem(listItemType)) Then
            For Each excelMeta As ExcelMetaDataField In rangeproperties
                If RangeGroupStatus.PropertyExists(excelMeta.PropertyName.FullName) Then
                    Dim bldr As ArrayPropNameBuilder = New ArrayPropNameBuilder(excelMeta.PropertyName.FullName)

                    Dim listObj As Object
                    ' One element is made per distinct ArrayIndex parsed from the metadata name,
                    ' tagged with ArrayOffset and appended. List order therefore follows the order
                    ' indexes first appear in the metadata, after any items already present.
                    If Not indexEntries.ContainsKey(bldr.ArrayIndex) Then
                        listObj = listItemType.GetConstructor(New Type() {}).Invoke(New Object() {})
                        CType(listObj, IArrayElement).ArrayOffset = bldr.ArrayIndex
                        listObj.GetType.GetProperties()
                        ilist.Add(listObj)
                        indexEntries.Add(bldr.ArrayIndex, listObj)
                    Else
                        listObj = indexEntries(bldr.ArrayIndex)
                    End If
                    If excelMeta.IsMandatory AndAlso Not RangeGroupStatus.PropertyExists(excelMeta.PropertyName) Then
                        Throw New ExceleratorMandatoryRangeMissing(excelMeta)
                    End If
                    If listObj IsNot Nothing AndAlso Not excelMeta.IsReadonly Then
                        ' alwaysCreate is passed on as checkControlChanged, so element values take
                        ' part in change tracking only when it is False.
                        Dim loadDTO As ValueTuple(Of Boolean, Boolean) = GetPropertyIntoDTO(excelMeta, idx, listObj, alwaysCreate, bldr.PropertyName)
                        If Not loadDTO.Item1 Then
                            ValuesFound = False
                        End If
                    End If
                End If
            Next
        End If
        ' True when at least one element property yielded a value.
        Return Not ValuesFound
    End Function

#Region " Load "

    ''' <summary>
    ''' ExtraDetailsInvoke is used to override
    ''' </summary>
    ''' <param name="dto">|The DTO which is being populated 
    ''' this is okay for a standard DTO, but probably will need to be 
    ''' reversed for the business DTO</param>
    ''' <param name="index">index of item in the line</param>
    ''' <param name="parentType"></param>
    ''' <remarks></remarks>
    Public Delegate Sub LoadExtraDetails(dto As Object, index As Integer, parentType As String)
    Public Property ExtraDetailsInvoke() As LoadExtraDetails

    ''' <summary>
    ''' To be called when a collection on the spreadsheet containing a
    ''' single data type is loaded
    ''' </summary>
    Protected Overridable Function GetValuesForDTO(ByRef index As Integer,
                                                   alwaysCreate As Boolean,
                                                   groupMetaData As GroupMetaData) As Object
        Dim objDTO As Object

        Dim thisParentType As Type = groupMetaData.DTOType
        ' The DTO is created before the size checks, so a BusinessDTO with a fresh SourceID2 is
        ' built even when Nothing is returned.
        Dim objectDTO As IEditableBusinessObject = CreateDTO(thisParentType)
        'Note the line index may be overridden by the Multi-Load handler
        Dim ForceCreationValuesFound As Boolean = False
        ' GroupSizes is indexed by group level; a level with no rows on the sheet yields Nothing
        ' at once.
        Dim rangeSize As Integer = RangeGroupStatus.GroupSizes(groupMetaData.Level)
        If rangeSize <= 0 Then
            Return Nothing
        End If
        ' Past the end of the group's rows, a DTO is returned only when creation is forced.
        ' Example: group size 3 and index 4 returns Nothing unless alwaysCreate.
        If index > rangeSize And Not alwaysCreate Then
            Return Nothing
        End If
        Dim loadDTO As ValueTuple(Of Boolean, Boolean) = GetComplexType(index, objectDTO, alwaysCreate, thisParentType.Name)
        ' Only the change flag decides. A row whose values were read but whose control ranges did
        ' not change yields Nothing unless alwaysCreate, and the values read into objectDTO are
        ' dropped.
        If loadDTO.Item2 Then
            ForceCreationValuesFound = True
        End If
        If alwaysCreate Or ForceCreationValuesFound Then
            'Set the NO to 0 for DTOs with just one element
            CType(objectDTO, IBusinessObjectWithSource).SourceId = If(rangeSize = 1, 0, index)
            objDTO = objectDTO
        Else
            Return Nothing
        End If
        Return objDTO
    End Function

    Protected Function GetMetadataForProperty(propInf As System.Reflection.PropertyInfo, parentType As String) As ExcelMetaDataField

        Dim rtnValue As ExcelMetaDataField = Nothing
        Dim pn As PropertyName = New PropertyName(parentType, propInf.Name)
        If ExcelMetaData.Contains(pn.FullName) Then
            rtnValue = ExcelMetaData.Item(pn.FullName)
        End If
        Return rtnValue
    End Function

    ''' <summary>
    ''' Gets the value for the range specified in the expression - this version is 
    ''' i.e. function(s) => s.Name referencing the lambda expression for the property value
    ''' </summary>
    Public Function GetValue(Of TDTO)(ByVal index As Integer, ByVal expression As Expression(Of Func(Of TDTO, Object))) As Object
        Dim thaStringValue As String = String.Empty
        Return GetValue(index, ExcelMetaData.Item(Utils.GetFullPropertyName(Of TDTO)(expression)), thaStringValue)
    End Function

    Public Function GetValue(Of TDTO)(ByVal index As Integer, ByVal expression As Expression(Of Func(Of TDTO, Object)), defaultIfNull As Object) As Object

        Dim stringValue As String = String.Empty
        Dim newvalue As Object = GetValue(index, ExcelMetaData.Item(Utils.GetFullPropertyName(Of TDTO)(expression)), stringValue)
        ' Only Nothing is replaced. An empty string read from a Text field with BlankRangeExists
        ' is returned as is.
        If newvalue Is Nothing Then
            Return defaultIfNull
        End If
        Return newvalue

    End Function


    ''' <summary>
    ''' Gets the value associated with the named range
    ''' </summary>
    ''' <param name="index">ngth in characters</param>
    ''' <param name="propertyName">The property name of the range on the Spreadsheet</param>
    ''' <returns>The value in the named range</returns>
    Public Function GetValue(ByVal index As Integer, ByRef propertyName As String) As Object
        Dim thaStringValue As String = String.Empty
        Return GetValue(index, ExcelMetaData.Item(propertyName), thaStringValue)
    End Function

    ''' <summary>
    ''' The untyped reader's Object result is converted to TReturn, and Nothing becomes the type's
    ''' default.
    ''' </summary>
    Public Function GetValue(Of TReturn)(ByVal index As Integer, ByRef propertyName As String) As TReturn
        Dim thaStringValue As String = String.Empty
        Return GetValue(index, ExcelMetaData.Item(propertyName), thaStringValue)
    End Function

    ''' <summary>
    ''' Gets the value associated with the excelMeta.RangeName
    ''' </summary>
    ''' <param name="index">ngth in characters</param>
    ''' <param name="excelMeta">ExcelMetaDataField of the range on the Spreadsheet</param>
    ''' <returns>The value in the named range</returns>
    Public Function GetValue(ByVal index As Integer, ByVal excelMeta As ExcelMetaDataField) As Object
        Dim thaStringValue As String = String.Empty
        Return GetValue(index, excelMeta, thaStringValue)
    End Function

    Friend Function GetValue(Of TReturn)(ByVal index As Integer, ByVal excelMeta As ExcelMetaDataField) As TReturn
        Dim thaStringValue As String = String.Empty
        Return GetValue(Of TReturn)(index, excelMeta, thaStringValue)
    End Function

    ''' <summary>
    ''' Unlike the untyped reader, this one applies a ValueConverter and maps BooleanY_. A blank or
    ''' absent range returns the type's default, e.g. 0 for Double, which lets ProcessLine treat a
    ''' blank decimal key as zero.
    ''' </summary>
    Private Function GetValue(Of TReturn)(ByVal index As Integer, ByVal excelMeta As ExcelMetaDataField,
                                          ByRef stringValue As String) As TReturn

        stringValue = String.Empty

        If Not GetValueAsString(index, excelMeta, stringValue) Then
            Return Nothing
        End If
        ' An empty cell counts as no value unless the field has BlankRangeExists. Then the empty
        ' string is converted: False for booleans, 0 for numbers, the OLE zero date for dates and
        ' "" for text.
        If String.IsNullOrEmpty(stringValue) And Not excelMeta.ExcelData.BlankRangeExists Then
            Return Nothing
        End If
        Return ConvertGotValue(excelMeta, stringValue)


    End Function

    Private Function ConvertGotValue(excelMeta As ExcelMetaDataField, stringValue As String) As Object
        Dim rtnvalue As Object
        With excelMeta
            ' A field's ValueConverter takes precedence over PropertyType and receives the raw
            ' cell string through ConvertBack.
            If excelMeta.ExcelData.ValueConverter IsNot Nothing Then
                rtnvalue = excelMeta.ExcelData.ValueConverter.ConvertBack(stringValue, GetType(String), Nothing, Nothing)
            Else
                ' Decimal and Double both come back as Double here; Long has no case and
                ' raises "Invalid property type".
                Select Case .PropertyType
                    Case PropertyType.Boolean : rtnvalue = SetStringToBoolean(stringValue)
                    Case PropertyType.Boolean : rtnvalue = SetStringToBoolean(stringValue)
                    Case PropertyType.String : rtnvalue = stringValue
                    Case PropertyType.Decimal, PropertyType.Double : rtnvalue = SetStringToDouble(stringValue, .ExcelData.DecimalPlaces)
                    Case PropertyType.Date : rtnvalue = SetStringToDate(stringValue)
                    Case PropertyType.Integer : rtnvalue = SetStringToInt(stringValue)
                    Case Else : Throw New ExceleratorException("Invalid property type")
                End Select
            End If
        End With
        Return rtnvalue
    End Function

    ''' <summary>
    ''' Gets the value associated with the named range
    ''' </summary>
    ''' <param name="index">Index used to get data from rangesize > 1</param>
    ''' <param name="excelMeta">The ExcelNamedRange containing metadata ifor the named excel Range</param>
    ''' <param name="T">Used instead of of excelNamedRange.DotNetType: Strings, Datetime, Integers
    ''' Booleans, Doubles and Enum types are valid values on T.
    ''' This paramter allows support for nullable date</param>
    ''' <param name="stringValue">The string value from excel</param>
    ''' <returns>The value of type T in the named Range</returns>
    Public Function GetValue(ByVal index As Integer, ByVal excelMeta As ExcelMetaDataField, ByVal T As Type,
          ByRef stringValue As String) As Object

        stringValue = String.Empty
        Dim outValue As Object = Nothing

        ' Check if we can use the spreadsheet API to put the data directly into the datatype
        If SpreadsheetIO.SupportsGetValueByType Then
            outValue = GetValueByType(index, excelMeta, T, stringValue)
            If String.IsNullOrEmpty(stringValue) And Not excelMeta.ExcelData.BlankRangeExists Then
                Return Nothing
            End If
            Return outValue
        End If

        If Not GetValueAsString(index, excelMeta, stringValue) Then
            Return Nothing
        End If
        If String.IsNullOrEmpty(stringValue) And Not excelMeta.ExcelData.BlankRangeExists Then
            Return Nothing
        End If
        Dim nullableType As Type = Nullable.GetUnderlyingType(T)
        Dim dotNetBaseDataType As Type = T
        If nullableType IsNot Nothing Then
            dotNetBaseDataType = T.GetGenericArguments(0)
        ElseIf T.IsEnum Then
            'Currently nullable enums are not supported
            Return SetStringToEnum(T, stringValue)
        End If
        Try
            With excelMeta
                ' Target types without a case here, such as Single, Byte or Char, give Nothing
                ' rather than an error.
                Select Case dotNetBaseDataType
                    Case Is = GetType(String) : outValue = stringValue
                    Case Is = GetType(Double)
                        Dim preFormatValue As Double = SetStringToDouble(stringValue, .ExcelData.DecimalPlaces)
                        ' Decimal is rounded half to even at DecimalPlaces, e.g. with 2 places
                        ' 0.125 gives 0.12 and 0.375 gives 0.38. With ValidateDecimalPlaces on,
                        ' extra places have already been rejected, so this changes values only
                        ' when validation is off.
                        If excelMeta.PropertyType = PropertyType.Decimal Then
                            outValue = Math.Round(preFormatValue, .ExcelData.DecimalPlaces, MidpointRounding.ToEven)
                        Else
                            outValue = preFormatValue
                        End If


                    Case Is = GetType(DateTime) : outValue = SetStringToDate(stringValue)
                    Case Is = GetType(Int32) : outValue = SetStringToInt(stringValue)
                    Case Is = GetType(Int64) : outValue = SetStringToLong(stringValue)
                    Case Is = GetType(Int16) : outValue = SetStringToInt(stringValue)
                    Case Is = GetType(Boolean) : outValue = SetStringToBoolean(stringValue)
                    Case Is = GetType(Decimal)
                        ' The Double from SetStringToDouble is converted to Decimal here, so the
                        ' value carries at most Double precision.
                        Dim preFormatValue As Decimal = SetStringToDouble(stringValue, .ExcelData.DecimalPlaces)
                        If excelMeta.PropertyType = PropertyType.Decimal Then
                            outValue = Math.Round(preFormatValue, .ExcelData.DecimalPlaces, MidpointRounding.ToEven)
                        Else
                            outValue = preFormatValue
                        End If

                End Select
            End With
        Catch ex As Exception

            ' The message carries the index as requested, not the row a header range maps it to.
            Throw New ExceleratorException(
                String.Format("Error occurred for range:{0} line:{1} {2}",
                excelMeta.RangeName, index, ex.Message), ex)
        End Try

        Return outValue

    End Function

    ''' <summary>
    ''' Gets the value associated with the named range
    ''' </summary>
    ''' <param name="index">Index in the spreadsheet</param>
    ''' <param name="excelMeta">The ExcelNamedRange containing metadata ifor the named excel Range</param>
    ''' <param name="T">The basic type to get the valve of the named range into</param>
    ''' <param name="stringValue"></param>
    ''' <returns>A typed value containing the contents of the sheet or Nothing</returns>
    Public Function GetValueByType(ByVal index As Integer, ByVal excelMeta As ExcelMetaDataField, ByVal T As Type,
          ByRef stringValue As String) As Object

        'Make sure the start line is within the range (i.e only one value if we are checking if the line is being used as a header in a multi-value column)
        If Not RangeGroupStatus.PropertyExists(excelMeta.PropertyName) Then Return Nothing

        Dim lineIndex As Integer = IIf(CBool(RangeGroupStatus.StatusList(excelMeta.PropertyName.FullName).UsedAsHeader), 1, index)

        Dim rangeLen As Integer = RangeGroupStatus.StatusList(excelMeta.PropertyName.FullName).RangeSize
        ' A row past the range's own size is an error, not a blank; a 10-row range asked for row
        ' 11 throws.
        If rangeLen < lineIndex Then
            Throw New AccessBeyondEndOfRangeException(excelMeta.RangeName, lineIndex, rangeLen)
        End If

        Dim RangeName As String = RangeNames.FullRangeName(excelMeta)

        ' Nullable types will not work when passed directly - since we force the value into a string
        '  therefore call the underlying data type logic to parse the string to itsFinal format T
        Dim dotNetBaseDataType As Type = T
        If Nullable.GetUnderlyingType(T) IsNot Nothing Then
            dotNetBaseDataType = T.GetGenericArguments(0)
        End If

        Dim newValue As Object = Nothing

        Try
            With excelMeta
                Select Case dotNetBaseDataType
                    Case Is = GetType(String) : newValue = SpreadsheetIO.GetValue(Of String)(lineIndex, RangeName)

                    Case Is = GetType(Double)
                        Dim preFormatValue As Double = SpreadsheetIO.GetValue(Of Double)(lineIndex, RangeName)
                        If excelMeta.PropertyType = PropertyType.Decimal Then
                            newValue = Math.Round(preFormatValue, .ExcelData.DecimalPlaces, MidpointRounding.ToEven)
                        Else
                            newValue = preFormatValue
                        End If

                    Case Is = GetType(DateTime) : newValue = SpreadsheetIO.GetValue(Of DateTime)(lineIndex, RangeName)
                    Case Is = GetType(Int32) : newValue = SpreadsheetIO.GetValue(Of Integer)(lineIndex, RangeName)
                    Case Is = GetType(Int64) : newValue = SpreadsheetIO.GetValue(Of Long)(lineIndex, RangeName)
                    Case Is = GetType(Int16) : newValue = SpreadsheetIO.GetValue(Of Int16)(lineIndex, RangeName)
                    Case Is = GetType(Boolean) : newValue = SpreadsheetIO.GetValue(Of Boolean)(lineIndex, RangeName)
                    Case Is = GetType(Decimal)
                        Dim preFormatValue As Decimal = SpreadsheetIO.GetValue(Of Decimal)(lineIndex, RangeName)
                        If excelMeta.PropertyType = PropertyType.Decimal Then
                            newValue = Math.Round(preFormatValue, .ExcelData.DecimalPlaces, MidpointRounding.ToEven)
                        Else
                            newValue = preFormatValue
                        End If

                End Select
            End With
        Catch ex As Exception

            Throw New ExceleratorException(
                String.Format("Error occurred for range:{0} line:{1} {2}",
                excelMeta.RangeName, index, ex.Message), ex)
        End Try

        ' ToString uses the current culture. Callers' blank tests see an empty string only for a
        ' Nothing or empty-string result.
        If newValue IsNot Nothing Then stringValue = newValue.ToString

        Return newValue
    End Function

    ''' <summary>
    ''' Used by the G/S functions
    ''' </summary>
    ''' <param name="index"></param>
    ''' <param name="excelMeta"></param>
    ''' <param name="stringValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetValue(ByVal index As Integer, ByVal excelMeta As ExcelMetaDataField,
          ByRef stringValue As String) As Object

        stringValue = String.Empty
        Dim outValue As Object = Nothing


        If Not GetValueAsString(index, excelMeta, stringValue) Then
            Return Nothing
        End If
        If String.IsNullOrEmpty(stringValue) And Not excelMeta.ExcelData.BlankRangeExists Then
            Return Nothing
        End If

        With excelMeta
            ' This reader is used where no CLR type is known. No ValueConverter is applied, and
            ' types without a case here, such as Char, return Nothing. Decimal goes through
            ' SetStringToDecimal and Double through SetStringToDouble, and both return Double.
            Select Case .PropertyType
                Case PropertyType.String : outValue = stringValue
                Case PropertyType.Double : outValue = SetStringToDouble(stringValue, .ExcelData.DecimalPlaces)
                Case PropertyType.Date : outValue = SetStringToDate(stringValue)
                Case PropertyType.Integer : outValue = SetStringToInt(stringValue)
                Case PropertyType.Long : outValue = SetStringToLong(stringValue)
                Case PropertyType.Decimal : outValue = SetStringToDecimal(stringValue, .ExcelData.DecimalPlaces)
                Case PropertyType.Boolean : outValue = SetStringToBoolean(stringValue)
            End Select
        End With
        Return outValue


    End Function

    Private Function GetValueAsString(ByVal index As Integer, ByVal excelMeta As ExcelMetaDataField,
                                      ByRef sVal As String) As Boolean

        Try
            sVal = String.Empty
            With excelMeta
                ' This returns False only when the range is absent from the sheet; a blank cell
                ' returns True with an empty string.
                If Not RangeGroupStatus.PropertyExists(.PropertyName) Then Return False

                Dim lineIndex As Integer = IIf(CBool(RangeGroupStatus.StatusList(.PropertyName.FullName).UsedAsHeader), 1, index)

                Dim rangeLen As Integer = RangeGroupStatus.StatusList(.PropertyName.FullName).RangeSize
                If rangeLen < lineIndex Then
                    Throw New AccessBeyondEndOfRangeException(.RangeName, lineIndex, rangeLen)
                End If
                sVal = SpreadsheetIO.GetValue(lineIndex, RangeNames.FullRangeName(excelMeta))
            End With
        Catch exAccess As AccessBeyondEndOfRangeException
            Throw
        Catch ex As ExceleratorException
            Dim gettingValueException As New ErrorGettingValueExException(excelMeta.RangeName, ex)
            gettingValueException.Data.Add("description", excelMeta.Description)
            Throw gettingValueException
        Catch
            Throw
        End Try
        ' This runs outside the Try, so length and newline errors are not wrapped.
        ProcessStringValue(index, excelMeta, sVal)

        Return True
    End Function

    Private Sub ProcessStringValue(index As Integer, excelMeta As ExcelMetaDataField, ByRef sVal As String)
        'If the value in a textual range exceeds the size of the string
        With excelMeta
            ' A Length of 0 or less means no limit. Over the limit, text either fails the load or
            ' is cut, e.g. Length 5 turns "ABCDEFG" into "ABCDE".
            If .PropertyType = PropertyType.String AndAlso .Length > 0 AndAlso sVal.Length > .Length Then
                ' _spreadsheetIOConfiguration is set by InitializeBeforeLoad, which must have run
                ' before any text overrun reaches here.
                If _spreadsheetIOConfiguration.ValidateLengthOnLoad Then
                    Throw New ExceleratorStringOverrunException(excelMeta.RangeName, index)

                Else
                    sVal = sVal.Substring(0, .Length)
                End If
            End If

            ' This is checked after truncation, so a line break beyond the length limit is cut off
            ' rather than rejected. Any CR or LF is refused.
            If Not .ExcelData.AllowNewLineCharacters Then
                If sVal.Contains(vbCrLf) OrElse sVal.Contains(vbLf) OrElse sVal.Contains(vbCr) Then
                    Throw New ExceleratorInvalidCharsException(.Description, index)
                End If
            End If
        End With
    End Sub

    Private Function SetStringToBoolean(ByVal stringValue As String) As Boolean
        ' A blank reads as False. Accepted text ignores case: Y, TRUE, YES or 1, and N, FALSE, NO
        ' or 0. Anything else throws a plain Exception, which only the typed reader wraps with
        ' range and line.
        If String.IsNullOrEmpty(stringValue) Then
            Return False
        End If
        Dim thaReturnValue As Boolean
        Select Case stringValue.ToUpper
            Case "Y", "TRUE", "YES", "1"
                thaReturnValue = True
            Case "N", "FALSE", "NO", "0"
                thaReturnValue = False
            Case Else
                Throw New System.Exception("Not a valid value : " & stringValue)
        End Select
        Return thaReturnValue
    End Function

    Private Function SetStringToLong(ByVal stringValue As String) As Long
        Dim thaReturnValue As Long
        Try
            ' Comparing a string with Nothing is True for both Nothing and "", so a blank gives 0.
            ' Val reads the leading number in invariant form, e.g. "12abc" gives 12, "1,234" gives
            ' 1 and "abc" gives 0. CLng then rounds half to even, so "2.5" gives 2, and an
            ' overflow passes through the second Catch.
            If Not stringValue = Nothing Then
                thaReturnValue = CLng(Val(stringValue))
            Else
                thaReturnValue = 0
            End If
        Catch thaException As InvalidCastException
            Throw New ExceleratorException("Unable to convert data to long")
        Catch
            Throw
        End Try
        Return thaReturnValue
    End Function

    Private Function SetStringToInt(ByVal stringValue As String) As Integer
        Dim thaReturnValue As Integer
        Try
            If Not stringValue = Nothing Then
                ' Int floors before CInt, so "2.7" gives 2 and "-2.7" gives -3, unlike
                ' SetStringToLong, which rounds.
                thaReturnValue = CInt(Int(Val(stringValue)))
            Else
                thaReturnValue = 0
            End If
        Catch thaException As InvalidCastException
            Throw New ExceleratorException("Unable to convert data to integer")
        Catch
            Throw
        End Try
        Return thaReturnValue
    End Function

    Private Function SetStringToDecimal(ByVal stringValue As String, ByVal decimalPlaces As Integer) As Double
        Dim thaReturnValue As Double
        If Not stringValue = Nothing Then
            Try
                ' CDec parses with the current culture, unlike Val. Non-numeric text throws
                ' InvalidCastException, and the result is returned as Double.
                thaReturnValue = Convert.ToDouble(CDec(stringValue))
            Catch thaException As InvalidCastException
                Throw New ExceleratorException("Unable to convert data to decimal")
            Catch
                Throw
            End Try

            ' A negative decimalPlaces, or ValidateDecimalPlaces off, skips the check. Otherwise a
            ' value that changes when rounded is rejected, e.g. "1.234" with 2 places.
            If decimalPlaces >= 0 And ValidateDecimalPlaces Then
                If Math.Round(thaReturnValue, decimalPlaces, MidpointRounding.ToEven) <> thaReturnValue Then
                    Throw New ExceleratorException("More than " & decimalPlaces & " decimal places are not allowed")
                End If
            End If

        Else
            thaReturnValue = 0.0
        End If

        Return thaReturnValue
    End Function

    Private Function SetStringToDouble(ByVal stringValue As String, ByVal decimalPlaces As Integer) As Double
        Dim thaReturnValue As Double
        If Not stringValue = Nothing Then
            Try
                ' CDbl parses with the current culture, so the decimal separator follows the
                ' machine settings.
                thaReturnValue = CDbl(stringValue)
            Catch thaException As InvalidCastException
                Throw New ExceleratorException("Unable to convert data to double")
            Catch
                Throw
            End Try
            ' The same rule as SetStringToDecimal applies: "1.234" with 2 places is rejected when
            ' validation is on.
            If decimalPlaces >= 0 And ValidateDecimalPlaces Then
                If Math.Round(thaReturnValue, decimalPlaces, MidpointRounding.ToEven) <> thaReturnValue Then
                    Throw New ExceleratorException("More than " & decimalPlaces & " decimal places are not allowed")
                End If
            End If

        Else
            thaReturnValue = 0.0
        End If

        Return thaReturnValue
    End Function

    ''' <summary>
    ''' Only enum member names are accepted; numeric text such as "2" matches no name and raises
    ''' "Invalid value".
    ''' </summary>
    Private Function SetStringToEnum(enumType As Type, stringValue As String) As Object
        Dim enumNames As String() = System.Enum.GetNames(enumType)

        For Each enumName As String In enumNames
            If enumName.ToLower = stringValue.ToLower Then
                Return [Enum].Parse(enumType, enumName)
            End If
        Next
        Throw New ExceleratorException(String.Format("Invalid value {0}.", stringValue))

    End Function

    Private Function SetStringToDate(ByVal stringValue As String) As Date
        Dim thaDate As Date

        If Not String.IsNullOrEmpty(stringValue) Then
            ' The current culture's date formats are used, and any time of day is dropped.
            If Not Date.TryParse(stringValue, thaDate) Then
                Throw New ExceleratorException(String.Format("Invalid value {0} in date range", stringValue))
            End If
            thaDate = thaDate.Date
        Else
            ' A blank reads as the OLE Automation zero date, not Date.MinValue, so a test for "no
            ' date" must compare with Date.FromOADate(0).
            thaDate = Date.FromOADate(0)
        End If

        Return thaDate
    End Function

#End Region

#Region " Put "

    ''' <summary>
    ''' add boolean to return index of the name of the property in the range status 
    ''' </summary>
    ''' <param name="idx"></param>
    ''' <param name="excelMeta"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function EffIndex(idx As Integer, excelMeta As ExcelMetaDataField) As Integer
        Return EffIndex(idx, excelMeta.PropertyName)
    End Function

    Private Function EffIndex(idx As Integer, propName As PropertyName) As Integer
        Return EffIndex(idx, propName.FullName)
    End Function

    Private Function EffIndex(idx As Integer, propName As String) As Integer
        Dim statIndex As RangeStatus = RangeGroupStatus.StatusList(propName)

        ' Row 0 is treated as row 1, and a header range always uses row 1, e.g. idx 5 on a header
        ' range gives 1.
        Dim effectiveIndex As Integer = If(idx = 0, 1, idx)

        If Not statIndex.UsedAsHeader Then
            Return effectiveIndex
        Else
            Return 1
        End If
    End Function

    Private Function GetExcelMetaDataFieldToPutValue(excelMeta As ExcelMetaDataField) As ExcelMetaDataField
        ' Writes go to the download companion range only when PutValueInDownloadRange is on, the
        ' field is not itself download-only and the companion exists on the sheet.
        If PutValueInDownloadRange _
          AndAlso Not excelMeta.IsDownloadOnly _
          AndAlso excelMeta.ExcelMetaDataFieldDownload IsNot Nothing _
          AndAlso RangeGroupStatus.PropertyExists(excelMeta.ExcelMetaDataFieldDownload.PropertyName) Then
            Return excelMeta.ExcelMetaDataFieldDownload
        End If
        Return excelMeta
    End Function

    ''' <summary>
    ''' Put the value of the excelMeta into the RIP must be called before the PutValue routine to ensure the
    ''' correct metadata field is sent to the PutValue
    ''' </summary>
    Private Sub PutValueInDownloadOnlyRange(idx As Integer, excelMeta As ExcelMetaDataField, value As Object)
        If excelMeta Is Nothing Then Exit Sub
        If PutValueInDownloadRange _
          AndAlso Not excelMeta.IsDownloadOnly _
          AndAlso excelMeta.ExcelMetaDataFieldDownload IsNot Nothing Then
            Dim propName As String = excelMeta.ExcelMetaDataFieldDownload.PropertyName.FullName()
            If RangeGroupStatus.PropertyExists(propName) Then
                If StripSpacesOnDownload AndAlso (value.GetType.Name.Equals(GetType(String).Name)) Then
                    value = value.TrimEnd()
                End If

                PutValue(EffIndex(idx, propName), propName, value)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Puts the value in stringValue into the RIP with the name associated with the property name on DTO
    ''' with the no index
    ''' </summary>
    ''' <param name="idx">Index to put the value in at in the range group size</param>
    ''' <param name="expression">used to indicate expression for the proeprty which is obtained from generics
    ''' i.e. function(s) => s.Name referencing the lambda expression for the property value</param>
    ''' <param name="stringValue">The string value to put in the range</param>
    ''' <remarks></remarks>
    Public Sub PutValue(Of T)(idx As Integer, expression As System.Linq.Expressions.Expression(Of Func(Of T, Object)), stringValue As String)
        Dim excelMeta As ExcelMetaDataField = ExcelMetaData.Item(expression)
        PutValue(idx, excelMeta, stringValue)
    End Sub

    ''' <summary>
    ''' Puts the value in doubleValue into the RIP with the name associated with the property name on DTO
    ''' with the no index
    ''' </summary>
    ''' <param name="idx">Index to put the value in at in the range group size</param>
    ''' <param name="expression">i.e. function(s) => s.Name</param>
    ''' <param name="doubleValue">The double value to put in the range</param>
    ''' <remarks></remarks>
    Public Sub PutValue(Of T)(idx As Integer, expression As System.Linq.Expressions.Expression(Of Func(Of T, Object)), doubleValue As Nullable(Of Double))
        Dim excelMeta As ExcelMetaDataField = ExcelMetaData.Item(expression)
        PutValue(idx, excelMeta, doubleValue)
    End Sub

    ''' <summary>
    ''' Puts the value in doubleValue into the RIP with the name associated with the property name on DTO
    ''' with the no index
    ''' </summary>
    ''' <param name="idx">Index to put the value in at in the range group size</param>
    ''' <param name="expression">i.e. function(s) => s.Name</param>
    ''' <param name="dateValue">The double value to put in the range</param>
    ''' <remarks></remarks>
    Public Sub PutValue(Of T)(idx As Integer, expression As System.Linq.Expressions.Expression(Of Func(Of T, Object)), dateValue As Nullable(Of Date))
        Dim excelMeta As ExcelMetaDataField = ExcelMetaData.Item(expression)
        PutValue(idx, excelMeta, dateValue)
    End Sub

    Public Sub PutValue(Of T)(idx As Integer, expression As System.Linq.Expressions.Expression(Of Func(Of T, Object)), integerValue As Integer)
        Dim excelMeta As ExcelMetaDataField = ExcelMetaData.Item(expression)
        PutValue(idx, excelMeta, integerValue)
    End Sub

    Public Sub PutValue(Of T)(idx As Integer, expression As System.Linq.Expressions.Expression(Of Func(Of T, Object)), integerValue As Nullable(Of Integer))
        Dim excelMeta As ExcelMetaDataField = ExcelMetaData.Item(expression)
        PutValue(idx, excelMeta, integerValue)
    End Sub

    Public Sub PutValue(Of T)(idx As Integer, expression As System.Linq.Expressions.Expression(Of Func(Of T, Object)), boolVal As Boolean)
        Dim excelMeta As ExcelMetaDataField = ExcelMetaData.Item(expression)
        PutValue(idx, excelMeta, boolVal)
    End Sub


    Public Sub PutValue(idx As Integer, ByRef propertyName As String, value As Object)
        PutValue(idx, ExcelMetaData.Item(propertyName), value)
    End Sub

    Private Sub PutNothingValue(idx As Integer, excelMeta As ExcelMetaDataField)
        PutNothingValue(idx, excelMeta.PropertyName.FullName)
    End Sub

    Private Sub PutNothingValue(idx As Integer, propName As String)
        If RangeGroupStatus.PropertyExists(propName) Then
            PutValue(idx, propName, String.Empty)
        End If
    End Sub

    Public Sub PutValue(idx As Integer, excelMeta As ExcelMetaDataField, value As Object)
        ' A Nothing value clears the cell by writing an empty string. PutProperty, by contrast,
        ' skips Nothing and leaves the cell as it was.
        If value Is Nothing Then
            PutNothingValue(idx, excelMeta)
            Exit Sub
        End If
        ' A ValueConverter wins over the runtime type. Values of types not listed below, such as
        ' Single, Byte or enums, are not written and raise no error.
        If excelMeta.ExcelData.ValueConverter IsNot Nothing Then
            Dim cvnStr As String = excelMeta.ExcelData.ValueConverter.Convert(value, GetType(String), Nothing, Nothing)
            PutValue(idx, excelMeta, cvnStr)
        ElseIf TypeOf value Is String Then
            PutValue(idx, excelMeta, CStr(value))
        ElseIf TypeOf value Is DateTime Then
            PutValue(idx, excelMeta, CDate(value))
        ElseIf TypeOf value Is Nullable(Of DateTime) Then
            PutValue(idx, excelMeta, value)
        ElseIf TypeOf value Is Double Then
            PutValue(idx, excelMeta, CDbl(value))
        ElseIf TypeOf value Is Decimal Then
            PutValue(idx, excelMeta, CDec(value))
        ElseIf TypeOf value Is Integer Then
            PutValue(idx, excelMeta, CInt(value))
        ElseIf TypeOf value Is Boolean Then
            PutValue(idx, excelMeta, CBool(value))
        ElseIf TypeOf value Is Int16 Then
            PutValue(idx, excelMeta, CShort(value))
        ElseIf TypeOf value Is Long Then
            PutValue(idx, excelMeta, CLng(value))

        End If
    End Sub

    Public Sub PutValue(idx As Integer, propertyName As String, stringValue As String)
        ' A Nothing string leaves the cell as it is; PutNothingValue passes String.Empty to clear
        ' it.
        If stringValue Is Nothing Then Exit Sub
        Dim excelMeta As ExcelMetaDataField = GetExcelMetaDataFieldToPutValue(ExcelMetaData.Item(propertyName))
        ' propertyName becomes the redirect target's name, so the existence check and row index
        ' below use the download range when one is chosen.
        propertyName = excelMeta.PropertyName.FullName()
        If RangeGroupStatus.PropertyExists(propertyName) Then
            Dim preFormatStringValue As String = stringValue
            ' Only trailing spaces are removed.
            If StripSpacesOnDownload Then
                preFormatStringValue = stringValue.TrimEnd()
            End If
            SpreadsheetIO.PutValue(EffIndex(idx, propertyName), RangeNames.FullRangeName(excelMeta), preFormatStringValue)
        End If

    End Sub

    Private Sub PutValueInDownloadOnlyRange(idx As Integer, propName As String, value As Object)
        PutValueInDownloadOnlyRange(idx, ExcelMetaData.Item(propName), value)
    End Sub

    Public Sub PutValue(idx As Integer, excelMeta As ExcelMetaDataField, boolValue As Boolean)
        If excelMeta Is Nothing Then Exit Sub
        ' Booleans are written as Y or N, which SetStringToBoolean reads back.
        Dim stringValue As String = If(boolValue, "Y", "N")
        PutValue(idx, excelMeta, stringValue)
    End Sub

    Public Sub PutValue(idx As Integer, excelMeta As ExcelMetaDataField, stringValue As String)
        If excelMeta Is Nothing Then Exit Sub
        PutValue(idx, excelMeta.PropertyName.FullName, stringValue)
    End Sub


    Public Sub PutValue(idx As Integer, ByRef propertyName As String, dateValue As Nullable(Of DateTime))
        PutValue(idx, ExcelMetaData.Item(propertyName), dateValue)
    End Sub

    Public Sub PutValue(idx As Integer, excelMeta As ExcelMetaDataField, dateValue As Nullable(Of DateTime))
        If dateValue.HasValue Then
            PutValue(idx, excelMeta, dateValue.Value)
        Else
            PutNothingValue(idx, excelMeta)
        End If
    End Sub

    Public Sub PutValue(idx As Integer, ByRef propertyName As String, dateValue As Date)
        PutValue(idx, ExcelMetaData.Item(propertyName), dateValue)
    End Sub

    Public Sub PutValue(idx As Integer, excelMeta As ExcelMetaDataField, dateValue As Date)
        ' The existence check uses the redirected field, but the row index uses the original
        ' field's header status.
        Dim strOriginalName As String = excelMeta.PropertyName.FullName
        excelMeta = GetExcelMetaDataFieldToPutValue(excelMeta)
        If RangeGroupStatus.PropertyExists(excelMeta.PropertyName) Then
            SpreadsheetIO.PutValue(EffIndex(idx, strOriginalName), RangeNames.FullRangeName(excelMeta), dateValue)
        End If
    End Sub

    Public Sub PutValue(idx As Integer, ByRef propertyName As String, doubleValue As Nullable(Of Double))

        PutValue(idx, ExcelMetaData.Item(propertyName), doubleValue)


    End Sub


    Public Sub PutValue(idx As Integer, excelMeta As ExcelMetaDataField, doubleValue As Nullable(Of Double))

        ' A Nothing double writes "0.0" rather than clearing the cell; a Nothing date clears it
        ' instead.
        If doubleValue.HasValue Then
            PutValue(idx, excelMeta.PropertyName.FullName, CType(doubleValue, Double))
        Else
            PutValue(idx, excelMeta.PropertyName.FullName, "0.0")
        End If

    End Sub

    Public Sub PutValue(idx As Integer, ByRef propertyName As String, doubleValue As Double)
        Dim excelMeta As ExcelMetaDataField = GetExcelMetaDataFieldToPutValue(ExcelMetaData.Item(propertyName))

        ' Handlers may change doubleValue, which is passed ByRef, e.g. to round it before it is
        ' formatted. The event is raised even when the range is absent, and the check below uses
        ' the original name while the redirected range is written.
        RaiseEvent BeforePutDouble(idx, excelMeta, doubleValue)
        If RangeGroupStatus.PropertyExists(propertyName) Then
            ' ToString uses the current culture, so the decimal separator follows the machine
            ' settings.
            SpreadsheetIO.PutValue(EffIndex(idx, propertyName),
                                   RangeNames.FullRangeName(excelMeta),
                                   doubleValue.ToString)

        End If
    End Sub

    Public Sub PutValue(idx As Integer, excelMeta As ExcelMetaDataField, doubleValue As Double)
        PutValue(idx, excelMeta.PropertyName.FullName, doubleValue)
    End Sub


    Public Sub PutValue(idx As Integer, ByRef propertyName As String, decimalValue As Nullable(Of Decimal))

        PutValue(idx, ExcelMetaData.Item(propertyName), decimalValue)

    End Sub


    Public Sub PutValue(idx As Integer, excelMeta As ExcelMetaDataField, decimalValue As Nullable(Of Decimal))

        If decimalValue.HasValue Then
            PutValue(idx, excelMeta.PropertyName.FullName, CType(decimalValue, Decimal))
        Else
            ' As with doubles, a Nothing decimal writes "0.0", not a blank.
            PutValue(idx, excelMeta.PropertyName.FullName, "0.0")
        End If

    End Sub

    Public Sub PutValue(idx As Integer, ByRef propertyName As String, decimalValue As Decimal)
        Dim excelMeta As ExcelMetaDataField = GetExcelMetaDataFieldToPutValue(ExcelMetaData.Item(propertyName))

        ' The Decimal reaches the shared event as a Double.
        RaiseEvent BeforePutDouble(idx, excelMeta, decimalValue)

        If RangeGroupStatus.PropertyExists(propertyName) Then
            SpreadsheetIO.PutValue(EffIndex(idx, propertyName),
                                   RangeNames.FullRangeName(excelMeta),
                                   decimalValue.ToString)

        End If
    End Sub

    Public Sub PutValue(idx As Integer, excelMeta As ExcelMetaDataField, decimalValue As Decimal)
        PutValue(idx, excelMeta.PropertyName.FullName, decimalValue)
    End Sub



    Public Sub PutValue(idx As Integer, ByRef propertyName As String, intValue As Nullable(Of Integer))

        PutValue(idx, ExcelMetaData.Item(propertyName), intValue)

    End Sub


    Public Sub PutValue(idx As Integer, excelMeta As ExcelMetaDataField, intValue As Nullable(Of Integer))

        If intValue.HasValue Then
            PutValue(idx, excelMeta, CType(intValue, Integer))
        Else
            ' A Nothing integer writes "0", not a blank.
            PutValue(idx, excelMeta.PropertyName.FullName, "0")
        End If

    End Sub

    Public Sub PutValue(idx As Integer, ByRef propertyName As String, intValue As Integer)
        Dim excelMeta As ExcelMetaDataField = GetExcelMetaDataFieldToPutValue(ExcelMetaData.Item(propertyName))
        ' No BeforePutDouble is raised here, so integers have no rounding or substitution hook.
        If RangeGroupStatus.PropertyExists(propertyName) Then
            SpreadsheetIO.PutValue(EffIndex(idx, propertyName),
                                   RangeNames.FullRangeName(excelMeta),
                                   intValue.ToString)

        End If
    End Sub

    Public Sub PutValue(idx As Integer, excelMeta As ExcelMetaDataField, intValue As Integer)
        PutValue(idx, excelMeta.PropertyName.FullName, intValue)
    End Sub

#End Region

    Private _recordsFound As Integer

    Public ReadOnly Property RecordsFound As Integer
        Get
            Return _recordsFound
        End Get
    End Property

    Public Sub InitializeBeforeLoad()
        ' Key ranges are resolved first, and this throws when no usable key range is on the sheet.
        SetKeyRangeValue()
        ' ProcessStringValue reads this configuration during the load.
        _spreadsheetIOConfiguration = SpreadsheetIOConfigurationProvider.GetSpreadsheetIOSettings
    End Sub

    Private Function CreateDTO(dtoType As Type) As Object
        Dim rtn As Object = Activator.CreateInstance(dtoType)
        Dim busDTO As BusinessDTO = TryCast(rtn, BusinessDTO)
        If busDTO IsNot Nothing Then
            ' Every created BusinessDTO gets a new SourceID2, so two loads of the same sheet give
            ' different ids.
            busDTO.SourceID2 = Guid.NewGuid
        End If
        Return rtn
    End Function

    ''' <summary>
    ''' Allow exclusion of a DTO
    ''' </summary>
    Public Property ExcludeDTO As Func(Of Type, Object, Boolean)


#Region "Load / Unload"


    Public Function LoadSheet(Of T)() As T

        Dim mainDTO As IMainBusinessObject = CreateDTO(GetType(T))
        Dim objDTOs As New Dictionary(Of Integer, IEditableBusinessObject)

        Dim loadedNewChildforTypeAtLevelXX As New List(Of Integer)

        'Clear out the last values referenced in the control ranges
        InitializeBeforeLoad()
        'Get the highest level
        'End line is used in the call to get any values when all 
        Dim maxLevel As Integer = (From grpLevel In ExcelMetaData.TransactionGroups
                                   Select grpLevel.Level).Max

        _recordsFound = 0


        ' Key 0 holds the main DTO and is what LoadSheet returns. A level-0 group DTO replaces it,
        ' and every other level looks up its parent at level - 1.
        objDTOs.Add(0, mainDTO)


        ' Both caches are cleared so type metadata and earlier rows' values from a previous load
        ' or put cannot affect change detection.
        _excelMetaDataByType.Clear()
        LastValues.Clear()
        Dim groupMetaDatas As GroupMetaDataList
        ' Rows run from 1 to the longest range, and a row is processed only when ProcessLine finds
        ' a key value on it.
        For i As Integer = 1 To RangeGroupStatus.LargestRangeSize
            Dim criteriaExists As Boolean = ProcessLine(i)
            If criteriaExists Then
                ' Progress is raised only on key rows whose number is a multiple of 100; rows
                ' without a key are neither counted nor reported.
                If i Mod 100 = 0 Then
                    RaiseEvent ProcessingRow($"Reading row: {i}")
                End If

                ' Levels are processed shallow to deep, so a parent for the current row exists
                ' before its children are attached.
                groupMetaDatas = ExcelMetaData.TransactionGroups
                Dim orderedGroupMetaDatas = From group In groupMetaDatas
                                            Order By group.Level

                For Each GroupMetaDataItem As GroupMetaData In orderedGroupMetaDatas
                    Dim group As Integer = GroupMetaDataItem.Level
                    Dim groupsize As Integer = RangeGroupStatus.GroupSizes(group)
                    'group will be -1 if the main DTO is being loaded
                    If group >= 0 Then
                        Dim newDTO As IEditableBusinessObject = Nothing
                        ' If group size <= 0 then all children loaded (need to check if already loaded)
                        'if group <> 0 then there will be a parent
                        If (RangeGroupStatus.GroupSizes(group) <= 0) And (group < maxLevel) Then


                            'Added condition that only 1 empty collection record create is done per parent
                            'Removed 'checked if it was the last collection operation, as if we strip out company specific data we may
                            ' end up not having this
                            'Haven't found of a way to find which parent record these empties belong to yet
                            'Therefore currently restricted to only creating one empty collection element per level...
                            '   this may mean companyspecifc properties sometimes will not correctly load from an empty dto 
                            '   as the propertys (it may actually be least the parent container's backing data store associated with that top level record will not be polulated)

                            ' Find highest level that was created
                            If (Not loadedNewChildforTypeAtLevelXX.Contains(group)) Then

                                DTOBaseUtils.DebugPrint($"Creating empty dto for level {group.ToString}")

                                newDTO = CreateDTO(GroupMetaDataItem.DTOType)
                                loadedNewChildforTypeAtLevelXX.Add(group)
                            End If
                            ' This line is actuall GE 0 - could just e Greater than  zero or use <> 0
                        ElseIf groupsize >= 0 Then
                            'Create a new record if there is no record with the specifid level (and if we loadedNewChildforTypeAtLevelXX this scenario cannot occur)
                            '  OR youare processing the last row (in case of multiple collections the last element needs to be a new element)
                            ' The reason why a new element must always be created at the last line is due to the x.y.z expressions
                            '  we could introduce a seperate process sequence to handle this.

                            Dim alwaysCreateNewDTO As Boolean = (group = groupMetaDatas.Count - 1 OrElse
                                                                 Not objDTOs.ContainsKey(group))

                            ' Creation is forced on the level whose number equals the group count
                            ' minus one, and on any level with no DTO yet. Other levels get a new
                            ' DTO only when one of their control ranges changes.
                            DTOBaseUtils.DebugPrint($"Getting values for level {group.ToString} row{i}")
                            ' if header dto then add to objDTOs(group -1).children(typename)
                            newDTO = GetValuesForDTO(i, alwaysCreateNewDTO, GroupMetaDataItem)


                        End If
                        If newDTO IsNot Nothing Then
                            'we dont have parent record until later
                            ' find the dto at the previous level
                            If group > 0 AndAlso objDTOs(group - 1) IsNot Nothing AndAlso objDTOs(group - 1).Children IsNot Nothing Then
                                'Note that ExcludeDTO may also handle partially complete DTOs that we want to assign to the parent object for logging purposes
                                ' for instance if we encounter a multi-dto section where 2 dtos are loaded the one with the complete data will be nested in the other DTO.
                                If (ExcludeDTO Is Nothing) OrElse ExcludeDTO.Invoke(GroupMetaDataItem.DTOType, newDTO) = False Then
                                    ' The parent at level - 1 must already be in objDTOs, because
                                    ' the dictionary indexer throws otherwise. When ExcludeDTO
                                    ' returns True the DTO is kept out of the parent, but it still
                                    ' becomes the current DTO for its level below.
                                    objDTOs(group - 1).Children.AddChild(newDTO)
                                End If

                                ' ElementAtOrDefault takes a position in the level-ordered list,
                                ' so group + 1 is the next level only when levels are numbered 0,
                                ' 1, 2 without gaps.
                                Dim groupMetaDataNext = orderedGroupMetaDatas.ElementAtOrDefault(group + 1)
                                'Delete last values with Prefix of the next groupTypeName (as we have reached the end of this dto group we need to reset the last value
                                If groupMetaDataNext IsNot Nothing Then
                                    For Each LastValueKey As String In _lastValues.Keys.ToList
                                        ' Removing the next level's last values (any key
                                        ' containing its type name) makes its first row under a
                                        ' new parent count as a change. A child DTO then starts
                                        ' even when its control value repeats the previous
                                        ' parent's.
                                        If LastValueKey.Contains(groupMetaDataNext.TypeName) Then
                                            _lastValues.Remove(LastValueKey)
                                        End If
                                    Next
                                End If
                            End If
                            ' The deepest level is never added, so its DTOs are attached to
                            ' parents but not kept as parents themselves.
                            If objDTOs.ContainsKey(group) Then
                                objDTOs(group) = newDTO
                            ElseIf group < maxLevel Then
                                objDTOs.Add(group, newDTO)
                            End If
                        End If
                    End If

                Next
                ' Counts rows that had a key value, not DTOs created.
                _recordsFound += 1
            End If
        Next

        'Return The Indicator DTO
        Return objDTOs(0)
    End Function

    ''' <summary>
    ''' Create a new dto, populate it and the following ones until there is all the associated line properties have been loaded
    ''' </summary>
    ''' <param name="objDTO"></param>
    ''' <remarks></remarks>
    Public Sub PutDTOToSheet(objDTO As Object)
        Try
            ' Fast entry is resumed in Finally, so a failed write cannot leave it suspended.
            SpreadsheetAPI.SuspendFastEntry()
            Dim indx As Integer = 1
            LastValues.Clear()
            _excelMetaDataByType.Clear()
            PutValuesForComplexType(indx, objDTO, RangeGroupStatus.LargestRangeSize, objDTO.GetType.Name)
        Finally
            SpreadsheetAPI.ResumeFastEntry()
        End Try
    End Sub

    ''' <summary>
    ''' Create a new dto, populate it and the following ones until there is all the associated line properties have been loaded
    ''' </summary>
    ''' <param name="objList"></param>
    ''' <remarks></remarks>
    Public Sub PutDTOListToSheet(objList As IList, ByRef idx As Integer)
        Dim maxline As Integer = RangeGroupStatus.LargestRangeSize
        ' lineStart is the row before idx and is used only to report how many rows the whole list
        ' would need.
        Dim lineStart As Integer = idx - 1
        If Not idx > 0 Then
            Throw New ExceleratorException("System error PutDTOListToSheet should have idx > 0")
        End If
        Try
            SpreadsheetAPI.SuspendFastEntry()
            LastValues.Clear()
            _excelMetaDataByType.Clear()
            For Each objItem As Object In objList
                ' This is checked before each item, so the items that fit are written before the
                ' error. Example: idx 3, 10 one-row items and a 10-row sheet write rows 3 to 10.
                ' The error then reports 12 rows needed against 10.
                If idx > maxline Then
                    Throw New ExceleratorDataExceedsRangeSizeException(lineStart + objList.Count, maxline)
                End If
                ' idx advances only when the item wrote no list; a list has already moved idx past
                ' its own rows.
                If PutValuesForComplexType(idx, objItem, RangeGroupStatus.LargestRangeSize, objItem.GetType.Name) Then
                    idx += 1
                End If
            Next
        Finally
            SpreadsheetAPI.ResumeFastEntry()
        End Try
    End Sub


    ''' <summary>
    ''' Create a new dto, populate it and the following ones until there is all the associated line properties have been loaded
    ''' Returns true if any data was written to the sheet
    ''' </summary>
    ''' <param name="objDTO"></param>
    ''' <param name="idx"></param>
    Public Function PutDTOToSheet(objDTO As Object, ByRef idx As Integer) As Boolean
        ' Unlike the overload above, this one neither suspends fast entry nor clears the per-type
        ' metadata cache. Only LastValues is reset, and idx is moved on only by nested lists.
        LastValues.Clear()
        Return PutValuesForComplexType(idx, objDTO, RangeGroupStatus.LargestRangeSize, objDTO.GetType.Name)
    End Function

    ''' <summary>
    ''' Populates a stringwith the parent type of the complex type and puts the 
    ''' </summary>
    ''' <param name="idx">This is the start line in the range</param>
    ''' <param name="objDTO">The DTO which holds the values for this complex type</param>
    ''' <param name="parentType">parent type + this item</param>
    ''' <returns>Indication if the next group type is not null and isarray or not part of the complex type</returns>
    ''' <remarks>returns a false if the next element in the structure is a</remarks>
    Private Function PutValuesForComplexType(ByRef idx As Integer, objDTO As Object, maxLine As Integer, parentType As String) As Boolean
        ' rtnNoNewLine is set only when a list property here had at least one element, and the
        ' function then returns False. The list items have already moved idx on, so the caller
        ' must not advance it again. Example: an order starting at idx 5 with three lines writes
        ' its own fields on row 5 and its lines on rows 5, 6 and 7. It leaves idx at 8 and returns
        ' False.
        Dim rtnNoNewLine As Boolean = False      ' This assumes that every complex type has a row in the spreadsheet which is false if at least one element in the dto is written

        Dim thisParentType As String = parentType

        ' Start creating meta data for this type 

        If Not _excelMetaDataByType.ContainsKey(thisParentType) Then

            ' The query is stored unevaluated and re-evaluated on each loop over it. The key is
            ' the dotted path, or a list item's type name.
            _excelMetaDataByType.Add(thisParentType,
                                     From excelMetaDataField As ExcelMetaDataField In ExcelMetaData
                                     Where excelMetaDataField.KeyRoot = thisParentType AndAlso
                                           RangeGroupStatus.StatusList.Contains(excelMetaDataField.PropertyName.FullName))


        End If

        Dim complexTypeMetaData As IEnumerable(Of ExcelMetaDataField) = _excelMetaDataByType(thisParentType)

        ' Go through metadatafields in the complex Type and get values
        For Each excelMetaDataField As ExcelMetaDataField In complexTypeMetaData

            ' Check that all mandatory ranges are present (we do an initial full load on first load)
            If excelMetaDataField.IsMandatory AndAlso Not RangeGroupStatus.PropertyExists(excelMetaDataField.PropertyName) Then
                Throw New ExceleratorMandatoryRangeMissing(excelMetaDataField)
            End If


            ' Sublists, array elements and plain fields are handled apart. Company fields are
            ' skipped, but unlike the load, read-only fields are written.
            If excelMetaDataField.IsSublist Then
                PutSubList(objDTO, idx, excelMetaDataField)
            ElseIf Not String.IsNullOrWhiteSpace(excelMetaDataField.ArrayBaseProperty) Then
                ' put the element of the array
                PutArrayElement(idx, objDTO, maxLine, parentType, excelMetaDataField)
            ElseIf Not excelMetaDataField.IsCompanyProperty Then
                ' Scalar fields are written before nested types and lists, so a header's values
                ' land on the starting row before any list moves idx on.
                PutProperty(objDTO, idx, excelMetaDataField.Name, excelMetaDataField)
            End If
        Next

        ' handles parent.type 
        Dim allDTOProperties As IEnumerable(Of Reflection.PropertyInfo) =
            (From x As KeyValuePair(Of String, Reflection.PropertyInfo) In _baseClassCache.GetProperties(objDTO.GetType).ToList
             Select x.Value)

        'Get Complex Type Property (2 elements required x.y) (4 If we include x.y.type)
        'Large List get child records of created record after objdto is returned

        For Each complexTypeItem As MetaDataField In From mdf In ExcelMetaData.ComplexProperties
                                                     Where mdf.KeyRoot = thisParentType
            Dim propInf As IEnumerable(Of Reflection.PropertyInfo) = allDTOProperties.Where(Function(pi) thisParentType & "." & pi.Name = complexTypeItem.Key)
            If propInf.Count <> 0 Then

                'Note that it is possible that we are putting an measured detail and a list
                'Will will call the put for the list in the parent type item
                PutValuesForComplexType(idx, propInf.Single.GetValue(objDTO, Nothing), maxLine, parentType & "." & propInf(0).Name)
            End If
        Next

        For Each listExcelMetaData As MetaDataField In From mdf In ExcelMetaData.ListProperties
                                                       Where mdf.KeyRoot = thisParentType

            ' At this point we are at a point in the metadata where we are now processing a list 
            '  either the next set of metadata is not in this list or it is another list.

            ' another list is not being returned by complextypemetadata (which seems wrong)


            If (PutListFromDTO(objDTO, idx, maxLine, listExcelMetaData.Name)) Then
                rtnNoNewLine = True
            End If
        Next
        Return Not rtnNoNewLine ' Return true if a new line was put in 
    End Function

    Private Sub PutSubList(objDTO As Object, idx As Integer, excelMeta As ExcelMetaDataField)
        Dim propertyInfo As System.Reflection.PropertyInfo = _baseClassCache.GetProperty(objDTO.GetType, excelMeta.Name)
        ' The range size, not the list length, sets how many rows are written, and rows past the
        ' end of the list are blanked.
        Dim rangeSize As Integer = RangeGroupStatus.StatusList(excelMeta.PropertyName.FullName).RangeSize
        Dim ilist As IList = CType(propertyInfo.GetValue(objDTO), IList)
        ' A Nothing list leaves the range untouched.
        If ilist IsNot Nothing Then
            For i As Integer = 1 To rangeSize
                If (ilist Is Nothing) OrElse (i > ilist.Count) Then
                    PutValue(i, excelMeta, "")
                Else
                    ' List items are 0-based and sheet rows 1-based.
                    PutValue(i, excelMeta, ilist(i - 1))
                End If
            Next
            ' The size check comes after writing, so the first rangeSize items are already on the
            ' sheet when this is raised.
            If ilist.Count > rangeSize Then
                Throw New ExceleratorSublistRangeTooSmallException(excelMeta.RangeName, ilist.Count, rangeSize)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Put the value of propertyName in the dto to idx of the excelMeta
    ''' </summary>
    Private Sub PutProperty(objDTO As Object, idx As Integer, thisPropertyName As String, excelMeta As ExcelMetaDataField)

        Dim rtnValue As Object = Nothing
        Dim propertyInfo As System.Reflection.PropertyInfo = _baseClassCache.GetProperty(objDTO.GetType, thisPropertyName)

        ' Fields with no CLR property are read from CustomValues, and a missing key writes
        ' nothing.
        If (propertyInfo Is Nothing) Then
            Dim bDto As BusinessDTO = TryCast(objDTO, BusinessDTO)
            If bDto Is Nothing Then
                Throw New ExceleratorException("Property not found for metadata item:" & excelMeta.Key)
            End If
            Dim customVals As System.collections.Generic.Dictionary(Of String, Object) = bDto.CustomValues
            If customVals.ContainsKey(thisPropertyName) Then
                rtnValue = customVals.Item(thisPropertyName)
            End If
        Else
            rtnValue = propertyInfo.GetValue(objDTO, Nothing)
            ' Header ranges are checked before writing, so a conflicting value throws before it
            ' reaches the sheet.
            CheckCanBeHeaderValueNotChanged(excelMeta, rtnValue)
        End If
        ' Nothing is not written, so whatever the cell held stays.
        If rtnValue IsNot Nothing Then
            PutValue(idx, excelMeta, rtnValue)
        End If
    End Sub

    ''' <summary>
    ''' Determine whether we can put more than one record into the spreadsheet at this point...
    ''' </summary>
    ''' <remarks></remarks>
    Private Function PutListFromDTO(ByVal objDTO As Object, ByRef idx As Integer, maxline As Integer, thisPropertyName As String) As Boolean
        Dim rtnCollectionExists As Boolean = False
        Dim propertyInfo As System.Reflection.PropertyInfo = _baseClassCache.GetProperty(objDTO.GetType, thisPropertyName)
        Dim thaCollection As ICollection
        If propertyInfo IsNot Nothing Then
            ' Call the GetValues routine to set the value into DTO - detail ranges have already been loaded
            thaCollection = CType(propertyInfo.GetValue(objDTO, Nothing), ICollection)
            If thaCollection IsNot Nothing Then
                For Each ListDTO As Object In thaCollection
                    rtnCollectionExists = True
                    ' The error reports the collection's size, not the rows needed from the start
                    ' row. Items that fitted have already been written.
                    If idx > maxline Then
                        Throw New ExceleratorDataExceedsRangeSizeException(thaCollection.Count, maxline)
                    End If
                    ' Each item is written under its own runtime type name, not the parent's
                    ' dotted path, so list item metadata must be keyed by that type name.
                    If PutValuesForComplexType(idx, ListDTO, maxline, ListDTO.GetType.Name) Then
                        idx += 1
                    End If
                Next
            End If
        End If
        Return rtnCollectionExists
    End Function

    Private Sub PutArrayElement(ByRef idx As Integer, objDTO As Object, maxLine As Integer, parentType As String, ByVal excelMeta As ExcelMetaDataField)

        Dim bldr As ArrayPropNameBuilder = New ArrayPropNameBuilder(excelMeta.PropertyName.FullName)

        ' The list property is named by the array part of the metadata name, and the field inside
        ' the element by bldr.PropertyName.
        Dim propertyInfo As System.Reflection.PropertyInfo = _baseClassCache.GetProperty(objDTO.GetType, bldr.ArrayPropertyName)
        If propertyInfo IsNot Nothing Then

            Dim listObj As Object = propertyInfo.GetValue(objDTO, Nothing)
            If listObj IsNot Nothing Then

                Dim listType As Type = propertyInfo.PropertyType

                If Not listType.IsGenericType OrElse Not (listType.GetGenericTypeDefinition Is GetType(List(Of ))) Then
                    Throw New ExceleratorException("Array attribute configured against " & _
                                                   "property that is not a list")
                End If

                'This break is only required for a list type
                Dim listItemType As Type = listType.GetGenericArguments()(0)

                If CBool(IsArrayElem(listItemType)) Then


                    For Each instanceinList As Object In CType(listObj, IEnumerable)
                        ' Only elements whose ArrayOffset equals the index in the metadata name
                        ' are written. Several with the same offset write the same cell, and the
                        ' last one remains.
                        If CType(instanceinList, IArrayElement).ArrayOffset = bldr.ArrayIndex Then
                            PutProperty(instanceinList, idx, bldr.PropertyName, excelMeta)

                        End If
                    Next
                End If
            End If
        End If
    End Sub

    Private Function IsArrayElem(listItemType As Type)

        Dim getAnUnTypedList As Boolean = False

        ' The match is on the interface's full name rather than type identity, so an IArrayElement
        ' loaded from another copy of its assembly also counts.
        For Each matchedInterface As Type In listItemType.
               GetInterfaces().
               Where(Function(getInterface1 As Type) getInterface1.FullName = GetType(IArrayElement).FullName)
            getAnUnTypedList = True
        Next
        Return getAnUnTypedList

    End Function

    ''' <summary>
    ''' This checks that the property value has not changed for a 
    ''' </summary>
    ''' <param name="excelMeta">The metadata being put on the sheet</param>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Private Sub CheckCanBeHeaderValueNotChanged(excelMeta As ExcelMetaDataField, value As Object)
        Dim propName As String = excelMeta.PropertyName.FullName
        ' A header range is one cell shared by all rows, so every DTO written in one put must
        ' carry the same value. The first value is kept in LastValues and any different later one
        ' throws.
        If RangeGroupStatus.StatusList.Contains(propName) AndAlso RangeGroupStatus.StatusList(propName).UsedAsHeader Then
            If Not LastValues.ContainsKey(propName) Then
                LastValues.Add(propName, value)
            Else
                ' The comparison uses late-bound <>, so Nothing and an empty string count as
                ' equal.
                If value <> LastValues(propName) Then
                    Throw New ExceleratorException(String.Format("Downloading to a detail range {0} in a single cell but multiple values", propName))
                End If
            End If
        End If
    End Sub

#End Region

    Public Sub ClearRange(Of T)(ByVal expression As Expression(Of Func(Of T, Object)))
        Dim propName As String = MetaData.Utils.GetFullPropertyName(expression)
        ClearRange(propName)
    End Sub

    Public Sub ClearRange(Of T)(ByVal expression As Expression(Of Func(Of T, Object)), idx As Integer)
        Dim propName As String = MetaData.Utils.GetFullPropertyName(expression)
        ClearRange(propName, idx)
    End Sub


    ''' <summary>
    ''' Clear the contents of the RIP associated with the property name
    ''' </summary>
    ''' <param name="propertyName">The Name of the Range</param>
    ''' <remarks></remarks>
    Public Sub ClearRange(ByRef propertyName As String)
        ' Any failure, including an unknown property name, becomes an ExceleratorException naming
        ' the property, and the original exception is not attached.
        Try
            Dim excelMeta As ExcelMetaDataField = ExcelMetaData.Item(propertyName)
            If Not RangeGroupStatus.PropertyExists(excelMeta.PropertyName) Then Exit Sub
            SpreadsheetIO.ClearRange(RangeNames.FullRangeName(excelMeta))
        Catch
            Throw New ExceleratorException("Error in ClearRange for range name:" & propertyName)
        End Try

    End Sub

    Public Sub ClearRange(ByRef propertyName As String, idx As Integer)

        Try
            Dim excelMeta As ExcelMetaDataField = ExcelMetaData.Item(propertyName)
            If Not RangeGroupStatus.PropertyExists(excelMeta.PropertyName) Then Exit Sub
            ' idx goes to the IO layer as given, with no header or 0-to-1 mapping.
            SpreadsheetIO.ClearRange(RangeNames.FullRangeName(excelMeta), idx)
        Catch
            Throw New ExceleratorException("Error in ClearRange for range name:" & propertyName)
        End Try

    End Sub


    Public Sub ClearAllRanges()
        ClearAllRanges(False, True, False)
    End Sub

    Public Sub ClearAllRanges(notHeader As Boolean)
        ClearAllRanges(notHeader, True, False)
    End Sub

    ''' <summary>
    ''' Iterate through ExcelMeta and ClearRange for all propertyNames
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearAllRanges(notHeader As Boolean, notSageCompany As Boolean, notHeaderDetail As Boolean)

        For Each excelMeta As ExcelMetaDataField In ExcelMetaData
            If Not RangeGroupStatus.StatusList.Contains(excelMeta.PropertyName.FullName) Then Continue For

            ' With notHeader True, only ranges of more than one row are cleared and single-cell
            ' ranges are kept. With it False, every range on the sheet is cleared.
            If notHeader Then
                'Multiline range will always have range size > 1
                If RangeGroupStatus.StatusList(excelMeta.PropertyName.FullName).RangeSize > 1 Then
                    SpreadsheetIO.ClearRange(RangeNames.FullRangeName(excelMeta))
                End If
            Else
                If Not notHeader Then
                    SpreadsheetIO.ClearRange(RangeNames.FullRangeName(excelMeta))
                End If
            End If
        Next
    End Sub

    Public Sub ClearDetailRanges()
        RangeGroupStatus.SetRangesStatus()
        For Each statusItem As RangeStatus In RangeGroupStatus.StatusList


            Dim excelMeta As ExcelMetaDataField = ExcelMetaData.Item(statusItem.PropertyName.FullName)
            ' Only detail ranges are cleared, and those holding a formula are skipped so
            ' calculated columns remain.
            If excelMeta.ExcelData.HeaderDetailIndicator = HeadDetailInd.Detail AndAlso
                Not SpreadsheetIO.IsFormula(RangeNames.FullRangeName(excelMeta)) Then

                ClearRange(excelMeta.PropertyName.FullName)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Determines if any more values are present in one of the ranges
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function InAnyRange(ByRef offset As Integer) As ExcelMetaDataField

        Dim filledCells = InAnyRangeWithStatus()
        If filledCells.Item1 Is Nothing Then
            offset = -1
            Return Nothing
        End If
        ' offset is the first reported cell's Offset, or -1 when no range has any.
        offset = filledCells.Item3(0).Item1
        Return filledCells.Item1
    End Function

    ''' <summary>
    ''' Retrieves the First Value in any range in ExcelMetaData
    ''' If values are present then it returns an excelmetadata field and the line the value is found at
    ''' else it returns a null excelmetadata field
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function InAnyRangeWithStatus() As (ExcelMetaDataField, RangeStatus, List(Of (Offset As Integer, SheetIndex As Integer)))

        Dim rtn As (ExcelMetaDataField, RangeStatus, List(Of (Offset As Integer, SheetIndex As Integer))) =
            New ValueTuple(Of ExcelMetaDataField, RangeStatus, List(Of (Offset As Integer, SheetIndex As Integer)))(Nothing, Nothing, Nothing)
        ' The first range in status-list order with reported cells is returned; all three items
        ' stay Nothing when none has any.
        For Each statusItem As RangeStatus In RangeGroupStatus.StatusList
            Dim filledCells As List(Of (Offset As Integer, SheetIndex As Integer)) = SpreadsheetIO.SelectedCellsInRange(RangeNames.FullRangeName(statusItem.PropertyName))
            If filledCells IsNot Nothing AndAlso filledCells.Count > 0 Then
                rtn.Item1 = ExcelMetaData.Item(statusItem.PropertyName.FullName)
                rtn.Item2 = statusItem
                rtn.Item3 = filledCells
                Return rtn
            End If
        Next
        Return rtn
    End Function

    Private _keyRangeMeta As ExcelMetaDataField
    Public Function GetKeyRangeMeta() As ExcelMetaDataField
        Return _keyRangeMeta
    End Function


    ''' <summary>
    ''' Returns the Key Range Name on the spreadsheet - 
    '''   sets the value if it is Nothing
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetKeyRange() As ExcelMetaDataField
        If _keyRangeMeta Is Nothing Then SetKeyRangeValue()
        Return _keyRangeMeta
    End Function

    Private _isMultipleKeyRanges As Boolean
    Private _keyStatus As RangeStatus
    Private _multiKeyStatus As New RangeStatusList
    Private _multiRangeList As New ExcelMetaData

    ''' <summary>
    ''' True when the row holds a value in the key range or in an extra key range. SetKeyRangeValue
    ''' must have run first to set _keyStatus and _keyRangeMeta; LoadSheet does this through
    ''' InitializeBeforeLoad.
    ''' </summary>
    Public Function ProcessLine(rowIndex As Integer) As Boolean
        Dim CriteriaExists As Boolean = False


        If _keyStatus IsNot Nothing AndAlso (Not _keyStatus.UsedAsHeader OrElse RangeGroupStatus.GroupSizes.Count = 2) Then
            ' With IgnoreZeroValues on a Decimal key, zero means no key. A blank also counts as no
            ' key, because GetValue(Of Double) returns 0 for it.
            If IgnoreZeroValues And _keyRangeMeta.PropertyType = PropertyType.Double Then
                ' use decimals and perform simple tests
                CriteriaExists = Not Utilities.IsZero(GetValue(Of Double)(rowIndex, _keyRangeMeta))
            Else
                Dim keyString As String = String.Empty
                GetValueAsString(rowIndex, _keyRangeMeta, keyString)
                CriteriaExists = Not String.IsNullOrWhiteSpace(keyString)
            End If

        ElseIf Not _isMultipleKeyRanges Then

            ' A header key with no extra key ranges leaves nothing to tell rows apart, so the load
            ' stops here.
            Throw New AllKeyRangesAreHeadersException("Key Range " & _ExcelMetaData.KeyRange & " is being used a a header", _ExcelMetaData.KeyRange)
        End If

        If Not CriteriaExists Then
            If _isMultipleKeyRanges OrElse _keyStatus IsNot Nothing Then
                'check group of keyrange for one key is not being used as a header
                If _keyStatus IsNot Nothing AndAlso _keyStatus.UsedAsHeader Then
                    ' if keyRange is only one key range then use the key range
                    If rowIndex = 1 Then '  -> This causes a problem if the key range is a member of a collection of keys
                        ' A header key marks only row 1 as having a key; other rows depend on the
                        ' extra key ranges below.
                        If IgnoreZeroValues AndAlso _keyRangeMeta.PropertyType = PropertyType.Double Then
                            ' use decimals and perform simple tests
                            CriteriaExists = Not Utilities.IsZero(GetValue(Of Double)(rowIndex, _keyRangeMeta))
                        Else
                            Dim keyString As String = String.Empty
                            GetValueAsString(rowIndex, _keyRangeMeta, keyString)
                            CriteriaExists = Not String.IsNullOrWhiteSpace(keyString)

                        End If
                        Return CriteriaExists
                    End If
                End If

                ' Extra key ranges are tried in stored order, header ones are skipped, and the
                ' first with a value on this row decides.
                For Each excelMeta As ExcelMetaDataField In _multiRangeList
                    If Not _multiKeyStatus(excelMeta.PropertyName.FullName).UsedAsHeader Then
                        If IgnoreZeroValues AndAlso excelMeta.PropertyType = PropertyType.Double Then
                            ' use decimals and perform simple tests
                            CriteriaExists = Not Utilities.IsZero(GetValue(Of Double)(rowIndex, excelMeta))
                        Else
                            Dim keyString As String = String.Empty
                            GetValueAsString(rowIndex, excelMeta, keyString)
                            CriteriaExists = Not String.IsNullOrWhiteSpace(keyString)
                        End If
                        If CriteriaExists Then Return CriteriaExists
                    End If

                Next

            End If
        End If
        Return CriteriaExists
    End Function

    ''' <summary>
    ''' Populates _keyRangeMeta with the key range metadata item 
    ''' if we find a value 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetKeyRangeValue()
        ' Both lists are rebuilt on every call.
        _multiKeyStatus.Clear()
        _multiRangeList.Clear()

        Dim firstKeyFound As Boolean = False
        _keyStatus = Nothing

        ' There are two modes. Without per-level key ranges, KeyRange and ExtraKeyRanges are used;
        ' with them, keys are taken per group level.
        If _ExcelMetaData.NewExtraKeyRanges.Count = 0 Then

            ' Check At least on key range has been specified
            If String.IsNullOrWhiteSpace(_ExcelMetaData.KeyRange) Then
                'Check main key range has been set
                If _ExcelMetaData.ExtraKeyRanges.Count = 0 Then
                    Throw New KeyRangeNotSetExException()
                End If
                ' Without a main key range, _keyStatus stays Nothing and the extra key ranges
                ' alone find the rows.
            Else
                '' Check that keys exist 
                If Not RangeGroupStatus.StatusList.Contains(_ExcelMetaData.KeyRange) Then
                    Dim keyRange As ExcelMetaDataField = _ExcelMetaData.Item(_ExcelMetaData.KeyRange)
                    Throw New KeyRangeMissingExException(String.Format("{0}({1})",
                                                                        keyRange.RangeName, keyRange.ExcelData.Description))
                End If
                ' set keystatus to the status found (i.e. the first one)
                _keyStatus = RangeGroupStatus.StatusList(_ExcelMetaData.KeyRange)
                _keyRangeMeta = _ExcelMetaData.Item(_ExcelMetaData.KeyRange)
                firstKeyFound = (_keyStatus IsNot Nothing)
            End If

            ' End of default source of key ranges

            ' Process extra ranges if present 
            _isMultipleKeyRanges = (_ExcelMetaData.ExtraKeyRanges.Count > 0)

            ' Extra key ranges absent from the sheet are skipped without error.
            For Each extraKeyRange As String In From xtr In _ExcelMetaData.ExtraKeyRanges
                If RangeGroupStatus.StatusList.Contains(extraKeyRange) Then
                    Dim multiStatus As RangeStatus = RangeGroupStatus.StatusList.Item(extraKeyRange)
                    _multiKeyStatus.Add(multiStatus)
                    'Create a list of meta data - useful when looking up
                    _multiRangeList.Add(_ExcelMetaData.Item(extraKeyRange))
                    ' Only set firstKey Found to true if we have a second key 
                    If Not multiStatus.UsedAsHeader Then
                        firstKeyFound = True

                    End If

                End If
            Next

            If Not firstKeyFound Then
                Throw New ExceleratorException("All key ranges are headers")
            End If
        Else
            'Get highest level used to populat e key values..
            For Each groupItem As GroupMetaData In From metadatagroup In ExcelMetaData.TransactionGroups Order By metadatagroup.Level Descending
                ' Levels are walked deepest first and levels with no rows are skipped. The first
                ' non-header key found becomes _keyStatus and _keyRangeMeta, so the deepest
                ' populated level drives ProcessLine.
                If RangeGroupStatus.GroupSizes(groupItem.Level) > 0 AndAlso _ExcelMetaData.NewExtraKeyRanges.ContainsKey(groupItem.TypeName) Then
                    For Each keyRangeName As String In _ExcelMetaData.NewExtraKeyRanges(groupItem.TypeName)
                        If RangeGroupStatus.StatusList.Contains(keyRangeName) Then
                            Dim multiStatus As RangeStatus = RangeGroupStatus.StatusList.Item(keyRangeName)
                            ' In this mode header key ranges are never used to detect rows.
                            If Not multiStatus.UsedAsHeader Then
                                _multiKeyStatus.Add(multiStatus)
                                If _keyStatus Is Nothing Then
                                    _keyStatus = multiStatus
                                    _keyRangeMeta = _ExcelMetaData.Item(keyRangeName)
                                End If

                                'Create a list of meta data - useful when looking up
                                _multiRangeList.Add(_ExcelMetaData.Item(keyRangeName))
                                If _multiRangeList.Count > 1 Then
                                    _isMultipleKeyRanges = True
                                End If

                            End If
                        End If
                    Next
                End If
            Next
            If _keyStatus Is Nothing Then
                Throw New ExceleratorException("No key range (for any level) found on the sheet")
            End If
        End If
    End Sub

#Region " MultiReads (to support G/S)"
    Public Function GetRowCount(Of T)(expression As System.Linq.Expressions.Expression(Of Func(Of T, Object))) As Integer
        'Get the property(i.e. this returns Asset.Code)
        Return GetRowCount(ExcelMetaData.Item(expression).PropertyName)

    End Function

    Public Function GetRowCount(propertyName As String) As Integer
        'Then pass this to the spreadsheet io method to get the value.
        Return SpreadsheetIO.GetRowCount(RangeNames.FullRangeName(propertyName))
    End Function

    Public Function GetRowCount(propertyName As PropertyName) As Integer
        'Then pass this to the spreadsheet io method to get the value.
        Return SpreadsheetIO.GetRowCount(RangeNames.FullRangeName(propertyName))
    End Function

#End Region

    Public Sub New()
    End Sub

    Public Sub New(excelMetaData As ExcelMetaData)
        _ExcelMetaData = excelMetaData
    End Sub

    Private Sub RaisePuttingDataEvent()

    End Sub

#Region " Get Values in Range "
    ''' <summary>
    ''' Gets all the values in the range up to the last value in the activated cells
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="expression"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetRangeValues(Of T)(expression As System.Linq.Expressions.Expression(Of Func(Of T, Object))) As List(Of String)

        Return GetRangeValues(Utils.GetFullPropertyName(expression))
    End Function


    ''' <summary>
    ''' Gets the number of values in the range 
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="expression"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetRangeExtent(Of T)(expression As System.Linq.Expressions.Expression(Of Func(Of T, Object))) As Integer

        Return GetRangeExtent(Utils.GetFullPropertyName(expression))
    End Function

    ''' <summary>
    ''' Gets the indexes and values of the selected ranges in the ranges
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="expression">The range to be sampled</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetRangeValuesForActiveCells(Of T)(expression As System.Linq.Expressions.Expression(Of Func(Of T, Object)),
                                                       minSelection As Integer) As List(Of ValueTuple(Of
            Integer, String))
        Dim propName As String = Utils.GetFullPropertyName(expression)

        Return GetRangeValuesForActiveCells(propName, minSelection)
    End Function

    Public Function GetRangeValuesForActiveCells(rangeName As String, minSelection As Integer) As List(Of ValueTuple(Of
        Integer, String))
        Dim excelMeta As ExcelMetaDataField = ExcelMetaData.Item(rangeName)

        Dim rv As List(Of ValueTuple(Of Integer, Object)) =
            SpreadsheetIO.GetSelectionRangeValues(RangeNames.FullRangeName(excelMeta.PropertyName.FullName),
                                                  minSelection)

        ' This returns Nothing when the sheet reports no cells, but an empty list when every
        ' reported cell was blank.
        If rv IsNot Nothing AndAlso rv.Count > 0 Then
            Dim rtn As New List(Of ValueTuple(Of Integer, String))
            For Each r As ValueTuple(Of Integer, Object) In rv
                ' Blank or whitespace values are dropped, and the rest keep their reported
                ' offsets.
                If r.Item2 IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(r.Item2) Then rtn.Add(New ValueTuple(Of Integer, String)(r.Item1, r.Item2.ToString()))
            Next
            Return rtn
        End If
        Return Nothing
    End Function


    Public Function GetRangeExtent(rangeName As String) As Integer

        Dim values As Object(,) = SpreadsheetIO.GetRangeValues(RangeNames.FullRangeName(rangeName))

        ' The array's lower bound is taken as the first row and subtracted at the end. With a
        ' 1-based array, a last value in row 4 gives 4, and no value gives 0.
        Dim startOffset As Integer = values.GetLowerBound(1)
        Dim lastValueIndex As Integer = startOffset - 1
        Dim firstCol As Integer = values.GetLowerBound(1)
        For i As Integer = startOffset To values.GetUpperBound(0)
            If values(i, firstCol) IsNot Nothing Then lastValueIndex = i
        Next
        Return lastValueIndex + 1 - values.GetLowerBound(1)
    End Function

    ''' <summary>
    ''' Gets the row number of the last value in a range (so that we can 
    '''   indicate no values in that range have been entered)
    ''' </summary>
    Public Function GetLastValueInRange(Of T)(ByVal expression As Expression(Of Func(Of T, Object)), ByRef lastValue As Object) As Integer

        Return GetLastValueInRange(Utils.GetFullPropertyName(expression), lastValue, -1)
    End Function

    ''' <summary>
    ''' Gets the row number of the last value in a range filtering for the max Offset so 
    '''   that the search will not return after rows that are too deep
    ''' </summary>
    Public Function GetLastValueInRange(Of T)(ByVal expression As Expression(Of Func(Of T, Object)),
                                              ByRef lastValue As Object,
                                              belowOffset As Integer) As Integer

        Return GetLastValueInRange(Utils.GetFullPropertyName(expression), lastValue, belowOffset)

    End Function

    Private Function GetLastValueInRange(propName As String,
                                         ByRef lastValue As Object,
                                         belowOffset As Integer) As Integer

        ' A range absent from the sheet gives -1 and a Nothing lastValue.
        If Not RangeGroupStatus.PropertyExists(propName) Then
            lastValue = Nothing
            Return -1
        End If
        Dim status As RangeStatus = RangeGroupStatus.StatusList(propName)

        Dim rangeAssocatedName As String = ExcelMetaData.Item(propName).RangeName
        '  Get the value of the last index used
        '  Get The index of the last value
        If status.RangeSize = 1 Then
            lastValue = GetValue(1, propName)
            Return If(String.IsNullOrWhiteSpace(lastValue), 0, 1)
        End If

        Dim values As Object(,) = SpreadsheetIO.GetRangeValues(RangeNames.FullRangeName(rangeAssocatedName))
        If values Is Nothing Then
            Return 0
        End If

        Dim startOffset As Integer = values.GetLowerBound(1)
        Dim lastValueIndex As Integer = startOffset - 1
        Dim firstCol As Integer = values.GetLowerBound(1)

        Dim loadMax As Integer = values.GetUpperBound(0)
        ' belowOffset caps the last array row scanned, and a negative value scans everything;
        ' belowOffset 5 on a 1-based array stops at row 5.
        Dim loopMax As Integer = If(belowOffset >= 0, Math.Min(loadMax, belowOffset), loadMax)
        lastValue = Nothing

        For currentRow As Integer = startOffset To loopMax
            Dim currentValue As Object = values(currentRow, firstCol)
            ' lastValue is the raw cell object, unconverted.
            If currentValue IsNot Nothing Then
                lastValueIndex = currentRow
                lastValue = currentValue
            End If
        Next
        ' Add one because sheet refers to 1 based index, subtract offset 1 because range could have started from bigger row
        Return lastValueIndex + 1 - values.GetLowerBound(1)
    End Function

    ''' <summary>
    ''' Gets all the values in the range up to the last value in the activated cells
    ''' </summary>
    Public Function GetRangeValues(ByVal rangeName As String) As List(Of String)
        Dim values As Object(,) = SpreadsheetIO.GetRangeValues(RangeNames.FullRangeName(rangeName))
        Dim offset = values.GetLowerBound(1)

        Dim rtn As New List(Of String)
        Dim lastValueIndex As Integer = offset - 1

        Dim firstCol As Integer = values.GetLowerBound(1)

        For i As Integer = offset To values.GetUpperBound(0)
            Dim currentValue As Object = values(i, firstCol)
            If currentValue IsNot Nothing Then
                ' Gaps before a value are padded with empty strings and trailing blanks are
                ' dropped, so values in rows 1 and 3 give "a", "" and "c".
                While lastValueIndex < i - 1
                    rtn.Add(String.Empty)
                    lastValueIndex += 1
                End While
                rtn.Add(currentValue.ToString)
                lastValueIndex = i
            End If
        Next
        Return rtn
    End Function

#End Region

    ''' <summary>
    ''' Public property maps are cached per type, so reflection runs once per type for the life of
    ''' this object.
    ''' </summary>
    Private Class PropertyCache

        Private _typePropInfo As New Dictionary(Of Type, Dictionary(Of String, Reflection.PropertyInfo))

        Public Function GetProperty(objType As Type, propName As String) As Reflection.PropertyInfo
            Dim propInf As Reflection.PropertyInfo = Nothing
            GetProperties(objType).TryGetValue(propName, propInf)
            Return propInf
        End Function

        Public Function GetProperties(objType As Type) As Dictionary(Of String, Reflection.PropertyInfo)
            Dim props As Dictionary(Of String, Reflection.PropertyInfo) = Nothing
            ' The key is the Type, so same-named types of other namespaces are kept apart.
            If Not _typePropInfo.TryGetValue(objType, props) Then
                ' ToDictionary throws ArgumentException when two public properties share a name,
                ' as overloaded Item indexers do.
                props = objType.GetProperties().ToDictionary(Function(propInf) propInf.Name)
                _typePropInfo.Add(objType, props)
            End If
            Return props
        End Function
    End Class
End Class
End Namespace
