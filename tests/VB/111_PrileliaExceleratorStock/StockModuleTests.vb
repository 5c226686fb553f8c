Imports Xunit

Namespace IxleVoMasterModules

    ''' <summary>The stock factory as the module definition names it, with its objects in reach.</summary>
    Public Class StockFactory
        Inherits Prilelia.Excelerator.Stock.ExceleratorFactory
        Public Function GetObject(Of T)(name As String) As T
            ' The object is looked up by name in the factory's ApplicationContext. DirectCast
            ' throws if it is not a T.
            Return DirectCast(ApplicationContext.GetObject(name), T)
        End Function
    End Class

    Public Class StockSheet
        Inherits MasterSheet
        Public Sub New()
            MyBase.New(("StockDTO.Warehouse", "A"), ("StockDTO.Product", "B"), ("StockDTO.Description", "C"))
            ' Text ranges, as the add-in formats a string range it adds: "01" stays "01", not 1.
            Sheet.Range("A2:C6").NumberFormat = "@"
        End Sub

        Public Function StockModule(Optional licensed As Boolean = False) As Prilelia.Excelerator.Stock.Excelerator
            Dim factory As New StockFactory()
            Dim excelerator = Create(factory)
            If licensed Then factory.GetObject(Of Prilelia.IxleVo.Stock.StockAPI)("StockAPI").LicenceCheck = New LicensedCheck()
            Return CType(excelerator, Prilelia.Excelerator.Stock.Excelerator)
        End Function
    End Class

    ''' <summary>The stock module (111) as its factory and objects join it, over 136 on the demo company.</summary>
    <Collection("IxleVo standard")>
    Public Class StockModuleTests
        Implements IClassFixture(Of StockSheet)

        Private ReadOnly _sheet As StockSheet

        Public Sub New(sheet As StockSheet)
            ' The fixture gives every test in the class one shared StockSheet and Excel instance.
            ' Clearing in the constructor empties the rows and what the user was shown before each
            ' test.
            _sheet = sheet
            _sheet.Clear()
        End Sub

        <Fact>
        Public Sub TheSheetsItemsAreSaved()
            Dim excelerator = _sheet.StockModule(licensed:=True)
            _sheet.Row(2, "01", "WIDGET", "Blue widget")
            _sheet.Row(3, "01", "GADGET", "Green gadget")

            excelerator.SaveBatch()

            ' Assert.True with the user's messages shows why a save failed, which Assert.Equal
            ' would not.
            Assert.True("Blue widget".Equals(_sheet.Scalar("select description from stockm where warehouse = '01' and product = 'WIDGET'")), _sheet.User.ToString())
            Assert.Equal("Green gadget", _sheet.Scalar("select description from stockm where warehouse = '01' and product = 'GADGET'"))

            ' Amended again (low contention, the default), its rows are found and updated, not inserted twice.
            _sheet.Row(2, "01", "WIDGET", "Navy widget")
            excelerator.SaveBatch()
            Assert.True("Navy widget".Equals(_sheet.Scalar("select description from stockm where warehouse = '01' and product = 'WIDGET'")), _sheet.User.ToString())
        End Sub

        <Fact>
        Public Sub ABlankDescriptionFailsItsRow()
            _sheet.Row(2, "01", "WIDGET", "Red widget")
            _sheet.Row(3, "01", "GADGET", " ")
            _sheet.StockModule(licensed:=True).SaveBatch()
            ' The GADGET row with the blank description is the one reported, under SourceId 2.
            Assert.Contains(_sheet.User.Errors, Function(e) e.SourceId = 2 AndAlso e.MessageId = "CommonValidatorException.InvalidDescription")
            ' The blank is not written: the row keeps the description "Gadget".
            Assert.Equal("Gadget", _sheet.Scalar("select description from stockm where warehouse = '01' and product = 'GADGET'"))
        End Sub

        <Fact>
        Public Sub AnUnlicensedSaveStopsAtTheLicence()
            _sheet.Row(2, "01", "GADGET", "Violet gadget")
            Assert.Throws(Of Prilelia.API.Framework.Exceptions.PrileliaLicenceException)(Sub() _sheet.StockModule().SaveBatch())
            ' The refused save leaves "Violet gadget" unwritten.
            Assert.NotEqual("Violet gadget", _sheet.Scalar("select description from stockm where warehouse = '01' and product = 'GADGET'"))
        End Sub
    End Class
End Namespace
