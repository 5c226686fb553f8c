Option Explicit On
Option Strict On

Imports Prilelia.IxleVo.Common.Core
Imports Prilelia.IxleVo.Finance.Common

''' <summary>
''' Implementation of IPONLAcc interface to retrieve calculated nominal codes for purchase order transactions
''' </summary>
Public Class PONLAcc
    Inherits SageBusinessObject
    Implements IPONLAcc

    ''' <summary>
    ''' Must be set before GetNLCode while InsertPOAnal is True. Otherwise InsertPOAnalCodes throws
    ''' NullReferenceException.
    ''' </summary>
    Private _codeStructureProvider As ICodeStructureProvider
    Public Property CodeStructureProvider() As ICodeStructureProvider
        Set(ByVal value As ICodeStructureProvider)
            _codeStructureProvider = value
        End Set
        Get
            Return _codeStructureProvider
        End Get
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' CostCentre stays empty with this constructor, so the cost centre element of the template is
    ''' left as it is.
    ''' </summary>
    Public Sub New(ByVal analysis1 As String, ByVal analysis2 As String, ByVal analysis3 As String, ByVal category As String)
        'Instantiate with parameters
        _analysis1 = analysis1
        _analysis2 = analysis2
        _analysis3 = analysis3
        _category = category
    End Sub

    ''' <summary>
    ''' Code fields default to empty strings, not Nothing, so String.IsNullOrWhiteSpace checks see
    ''' blanks.
    ''' </summary>
    Private _analysis1 As String = String.Empty
    Public Property Analysis1() As String Implements IPONLAcc.Analysis1
        Get
            Return _analysis1
        End Get
        Set(ByVal value As String)
            _analysis1 = value
        End Set
    End Property

    Private _analysis2 As String = String.Empty
    Public Property Analysis2() As String Implements IPONLAcc.Analysis2
        Get
            Return _analysis2
        End Get
        Set(ByVal value As String)
            _analysis2 = value
        End Set
    End Property

    Private _analysis3 As String = String.Empty
    Public Property Analysis3() As String Implements IPONLAcc.Analysis3
        Get
            Return _analysis3
        End Get
        Set(ByVal value As String)
            _analysis3 = value
        End Set
    End Property

    Private _category As String = String.Empty
    Public Property Category() As String Implements IPONLAcc.Category
        Get
            Return _category
        End Get
        Set(ByVal value As String)
            _category = value
        End Set
    End Property

    Private _costCentre As String = String.Empty
    Public Property CostCentre() As String Implements IPONLAcc.CostCentre
        Get
            Return _costCentre
        End Get
        Set(ByVal value As String)
            _costCentre = value
        End Set
    End Property

    Public Sub New(ByVal analysis1 As String, ByVal analysis2 As String, ByVal analysis3 As String, ByVal category As String, ByVal costCentre As String)
        'Instantiate with parameters
        _analysis1 = analysis1
        _analysis2 = analysis2
        _analysis3 = analysis3
        _category = category
        _costCentre = costCentre
    End Sub

    Private _allowDefaultSystemKey As Boolean
    Public Property AllowDefaultSystemKey() As Boolean
        Get
            Return _allowDefaultSystemKey
        End Get
        Set(ByVal value As Boolean)
            _allowDefaultSystemKey = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True. Setting it False makes GetNLCode return the configured template untouched.
    ''' </summary>
    Private _insertPOAnal As Boolean = True
    Public Property InsertPOAnal() As Boolean Implements IPONLAcc.InsertPOAnal
        Get
            Return _insertPOAnal
        End Get
        Set(ByVal Value As Boolean)
            _insertPOAnal = Value
        End Set
    End Property

    ''' <summary>
    ''' Retrieves strings from table PONLACC for P/O nominal account strings
    ''' </summary>
    ''' <returns>The P/O nominal account with the transaction's P/O analysis codes inserted</returns>
    Public Function GetNLCode(ByVal analysis1 As String, ByVal analysis2 As String, ByVal analysis3 As String, ByVal category As String, ByVal costCentre As String) As Object Implements IPONLAcc.GetNLCode
        ' Overwrites the stored codes, so later parameterless GetNLCode calls reuse these values.
        _analysis1 = analysis1
        _analysis2 = analysis2
        _analysis3 = analysis3
        _category = category
        _costCentre = costCentre
        Return GetNLCode()
    End Function

    ''' <summary>
    ''' Retrieves strings from table PONLACC for P/O nominal account strings
    ''' </summary>
    ''' <returns>The P/O nominal account with the transaction's P/O analysis codes inserted</returns>
    ''' <remarks>The analysis and category properties must be set before calling</remarks>
    Public Function GetNLCode() As String Implements IPONLAcc.GetNLCode
        ' The template must be chosen first, because the category decides which template is used.
        Dim accountCode As String = GetTemplateCode()

        If InsertPOAnal Then
            accountCode = InsertPOAnalCodes(accountCode)
        End If

        Return accountCode

    End Function
    ''' <summary>
    ''' Gets the P/O account template code from the system configuration
    ''' </summary>
    ''' <returns>The account template code, eg P/O*****A***N-*********</returns>
    Protected Overridable Function GetTemplateCode() As String


        ' General template, used as the fallback. For example, Category " 01 " reads key
        ' "PONLACC01" and falls back to this value.
        Dim defCode As String = SageConfig.GetString("PONLACC")
        Dim poAccCode As String
        ' A blank or whitespace-only Category always uses the general template.
        If Not String.IsNullOrWhiteSpace(Category) Then
            poAccCode = SageConfig.GetString("PONLACC" & Category.Trim(), defCode)
        Else
            poAccCode = defCode
        End If

        Return poAccCode
    End Function
    ''' <summary>
    ''' Inserts the P/O Nominal analysis codes into the template
    ''' </summary>
    ''' <param name="templateCode">Template code eg P/O*****A***N-*********</param>
    ''' <returns>P/O code, eg POMIM09999AMY9999999X9999999</returns>
    Protected Overridable Function InsertPOAnalCodes(ByVal templateCode As String) As String
        'Create instance of CodeStructure
        Dim postingCodeStructure As StructuredCode = CodeStructureProvider.GetPostingCode

        'Insert P/O nominal analysis codes into template!

        Dim accountCode As String = templateCode
        If Not String.IsNullOrWhiteSpace(CostCentre) Then
            ' The cost centre always goes into element 0, and only when it is not blank.
            accountCode = postingCodeStructure.ReplaceElement(templateCode, 0, CostCentre, True)
        End If

        ' POANAL1 to POANAL3 hold 1-based element positions, and ReplaceElement takes 0-based
        ' indexes: POANAL1 = 3 replaces element 2. These run after the cost centre, so a position
        ' of 1 writes over it. Analysis codes are inserted even when empty.
        accountCode = postingCodeStructure.ReplaceElement(accountCode, SageConfig.GetShort("POANAL1") - 1, Analysis1, True)
        accountCode = postingCodeStructure.ReplaceElement(accountCode, SageConfig.GetShort("POANAL2") - 1, Analysis2, True)
        accountCode = postingCodeStructure.ReplaceElement(accountCode, SageConfig.GetShort("POANAL3") - 1, Analysis3, True)

        'Now validate!
        Dim validPONlAcc As String = accountCode.Replace("-", "")
        postingCodeStructure.AllowInsertOfDashes = True
        postingCodeStructure.ValidateCode(validPONlAcc, True)
        Return validPONlAcc
    End Function

End Class
