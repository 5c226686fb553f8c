' Builds a G/L code for a project transaction from an integration definition. GenerateGLCode loads
' the definition, starts from Mask1 and walks Mask1..Mask9 in order. For each component it gathers
' up to two detail values with GetItemCodes, looks up the matching part G/L code and writes it
' into the X positions of that component's mask. Both DAO properties must be set before calling.
' The result is stored on the detail only when every component lookup succeeds.
Imports Prilelia.IxleVo.Finance.Common.Data.PR
Imports Prilelia.IxleVo.Finance.Common.Exceptions
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.PR

Namespace Validation.PR
  ''' <summary>
  ''' WPF Page : n/a ; DTO : n/a ; VALIDATORTYPE : PRGLIntegration
  ''' </summary>
  Public Class PRGLIntegration
    Private _PRIntDDAO As IPRIntDDAO
    Private _PRIntGDAO As IPRIntGDAO

    Property PRIntDDAO As IPRIntDDAO
      Get
        Return _PRIntDDAO
      End Get
      Set(value As IPRIntDDAO)
        _PRIntDDAO = value
      End Set
    End Property

    Property PRIntGDAO As IPRIntGDAO
      Get
        Return _PRIntGDAO
      End Get
      Set(value As IPRIntGDAO)
        _PRIntGDAO = value
      End Set
    End Property

    ''' <summary>
    ''' Generate G/L Code
    ''' </summary>
    ''' <param name="integrationCode">Integration Code</param>
    ''' <param name="prDetail">Transaction</param>
    ''' <returns>True/False (code is populated)</returns>
    ''' <remarks></remarks>
    Public Function GenerateGLCode(ByVal integrationCode As String, ByVal prDetail As IPRCodeDetails) As Boolean

      ' Only code(0) and code(1) are filled and passed to the detail lookup.
      Dim code(2) As String
      Dim iCompNo As Integer
      Dim sCode As String
      Dim prIntDetail As PRIntDDTo
      Dim prIntgTo As PRIntGDTo

      ' Get the Integration Definition
      prIntgTo = PRIntGDAO.GetData(integrationCode)
      If prIntgTo Is Nothing Then
        ' An unknown integration code is an exception, unlike a missing component detail, which
        ' returns False.
        Throw New ProjectIntegrationException($"Integration code {integrationCode} not found")
      End If

      ' Initialize Generated Code to the G/L Code 
      sCode = prIntgTo.Mask1

      ' Check if there Is a default code With no components.
      If NoComponents(prIntgTo) Then
        ' When no component field names a component number, Mask1 itself is the finished G/L code.
        prDetail.GeneratedGLCode = prIntgTo.Mask1
        Return True
      End If

      Dim sMask As String = prIntgTo.Mask1

      ' Components are numbered 1 to 9 to match Mask1..Mask9 and the numbers stored in the
      ' definition's component fields.
      For iCompNo = 1 To 9
        Select Case iCompNo
          Case 1
            sMask = prIntgTo.Mask1
          Case 2
            sMask = prIntgTo.Mask2
          Case 3
            sMask = prIntgTo.Mask3
          Case 4
            sMask = prIntgTo.Mask4
          Case 5
            sMask = prIntgTo.Mask5
          Case 6
            sMask = prIntgTo.Mask6
          Case 7
            sMask = prIntgTo.Mask7
          Case 8
            sMask = prIntgTo.Mask8
          Case 9
            sMask = prIntgTo.Mask9
        End Select

        ' The first blank mask ends the walk, so later masks are ignored even if filled.
        If String.IsNullOrWhiteSpace(sMask) Then Exit For

        GetItemCodes(code, iCompNo, prIntgTo, prDetail)

        'Changed to, as mask1 - will only be active if all are to be inserted at that point.
        prIntDetail = PRIntDDAO.GetData(integrationCode, iCompNo, code(0), code(1))

        ' A missing detail row for any component returns False before GeneratedGLCode is assigned.
        If prIntDetail Is Nothing Then
          Return False
        End If

        ' A detail row with no PartGlCode leaves the code unchanged for this component.
        If prIntDetail.PartGlCode IsNot Nothing Then
          sCode = InsertIntoMask(sCode, sMask, prIntDetail.PartGlCode)
        End If

        sMask = ""

      Next iCompNo

      prDetail.GeneratedGLCode = sCode

      Return True

    End Function

    Private Function NoComponents(ByVal prIntg As PRIntGDTo) As Boolean

      With prIntg
        ' True only if all nine component fields are blank or whitespace.
        Return String.IsNullOrWhiteSpace(.ProjType) And
        String.IsNullOrWhiteSpace(.ProjCode) And
        String.IsNullOrWhiteSpace(.ProjAnalysis) And
        String.IsNullOrWhiteSpace(.ProjStatus) And
        String.IsNullOrWhiteSpace(.ProjCostCentre) And
        String.IsNullOrWhiteSpace(.ExpGroup) And
        String.IsNullOrWhiteSpace(.ExpType) And
        String.IsNullOrWhiteSpace(.ExpCode) And
        String.IsNullOrWhiteSpace(.ExpAnalysis)
      End With

    End Function

    '<summary>
    '########## Set glCode to the segment of the PR code for integration
    '</summary>
    Private Function InsertIntoMask(glCode As String, integrationMask As String, glCodeSegment As String) As String

      Dim maskLen As Integer = integrationMask.Length
      Dim stringBuilder As String = ""
      Dim nGlSegNo As Integer = 0

      ' Output has the mask's length. For example, glCode "5000-00" with mask "5000-XX" and
      ' segment "4-2" gives "5000-42". glCode must be at least as long as the mask, and the
      ' segment must hold enough characters, or Substring throws.
      For nMaskPosition = 0 To maskLen - 1
        Dim mask As String = integrationMask.Substring(nMaskPosition, 1)
        Dim gl As String = glCode.Substring(nMaskPosition, 1)

        If mask = "X" Then
          Dim segChar As String
          Do
            ' Separators "-" and "*" in the segment are skipped, so each X takes the next real
            ' character.
            segChar = glCodeSegment.Substring(nGlSegNo, 1)
            nGlSegNo += 1
          Loop While segChar = "-" Or segChar = "*"

          stringBuilder &= segChar
        Else
          stringBuilder &= gl
        End If
      Next

      glCode = stringBuilder
      Return glCode

    End Function

    '<summary>
    '########## Get Item Codes
    '<param name="iCompNo">Component Number</param>
    '<param name="code">Code</param>
    '<returns>T/F</returns>
    'Get Item Codes
    '</summary>
    Private Function GetItemCodes(ByRef code() As String, iCompNo As Integer, prIntg As PRIntGDTo, prDetail As IPRCodeDetails) As Boolean
      Dim rtn As Boolean
      Dim i As Integer = 0
      ' The slots are cleared so that values from the previous component never reach the lookup.
      code(0) = ""
      code(1) = ""

      With prIntg

        ' A field matches when it holds this component number as text. The first match fills
        ' code(0) and any later match overwrites code(1), so the check order fixes which value
        ' goes where.
        If prIntg.ProjType = iCompNo.ToString Then
          code(i) = prDetail.PrProjectDTO.ProjectType
          i = 1
        End If

        If .ProjCode = iCompNo.ToString Then
          code(i) = prDetail.ProjectCode
          i = 1
        End If

        If .ProjAnalysis = iCompNo.ToString Then
          code(i) = prDetail.PrProjectDTO.IntegrationAnal1
          i = 1
        End If

        If .ProjStatus = iCompNo.ToString Then
          code(i) = prDetail.PrProjectDTO.ProjectStatus
          i = 1
        End If

        If .ProjCostCentre = iCompNo.ToString Then
          code(i) = prDetail.PrProjectDTO.CostCentre
          i = 1
        End If

        If .ExpGroup = iCompNo.ToString Then
          code(i) = prDetail.PRExpRevDTO.ExpenseGroup
          i = 1
        End If

        If .ExpType = iCompNo.ToString Then
          code(i) = prDetail.ExpenseType
          i = 1
        End If

        If .ExpCode = iCompNo.ToString Then
          code(i) = prDetail.ExpRevCode
          i = 1
        End If

        If .ExpAnalysis = iCompNo.ToString Then
          code(i) = prDetail.PRExpRevDTO.IntAnalysis1
          i = 1
        End If

      End With

      If i = 1 Then
        rtn = True
      Else
        rtn = False

      End If

      GetItemCodes = rtn

    End Function
  End Class
End Namespace
