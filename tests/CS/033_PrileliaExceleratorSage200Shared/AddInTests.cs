using System.Linq;
using AddinExpress.MSO;
using Prilelia.Excelerator.Types.Exceptions;
using Prilelia.Excelerator.UI.Helpers;
using Xunit;

namespace Prilelia.Tests.Sage200Shared
{
    // The add-in as Excel starts it: its ribbon, and the calls VBA makes.
    [Collection(AddIn.Collection)]
    public class AddInTests
    {
        private static string[] Captions(ADXRibbonGroup group) => group.Controls.Select(x => x.Caption).ToArray();

        [Fact]
        public void TheRibbonHasTheProductButtonsAndAGroupForEachModuleInTheSavedOrder()
        {
            using (var addIn = new AddIn("Orders", "Customers"))
            {
                Assert.Equal("Sage 200 Excelerators", addIn.Tab.Caption);
                var groups = addIn.Tab.Controls.OfType<ADXRibbonGroup>().ToList();
                // The saved order first; the other shipped modules follow it.
                Assert.Equal(new[] { "Sage 200 Excelerators", "Orders", "Customers" }, groups.Take(3).Select(x => x.Caption));
                Assert.Contains("NL Journals", groups.Skip(3).Select(x => x.Caption));

                // Before logging in only Login shows; the modules' groups wait for the logon.
                var product = groups[0];
                Assert.Equal(new[] { "Login", "Logout", "", "Info", "Help", "Settings", "CRM Settings" }, Captions(product));
                Assert.Equal(new[] { "Login", "Info", "Help", "Settings", "CRM Settings" }, product.Controls.Where(x => x.Visible).Select(x => x.Caption));
                Assert.All(groups.Skip(1), x => Assert.False(x.Visible));

                // The customers module's buttons are the ones its definition file lists.
                Assert.Equal(new[] { "Download", "Validate", "Save", "Delete", "Print", "Clear", "Check Ranges", "Fast Entry", "Design", "Options", "License" },
                    Captions(addIn.Group("Customers")));
            }
        }

        [Fact]
        public void DesignGetsTheBrowseMarkerHandlerAndABrowseLetsGoOfFastEntry()
        {
            using (var addIn = new AddIn())
            {
                var ribbon = addIn.Loader.ModuleRibbonLoader;
                var orders = ribbon.AssemblyLoader.CreateObject(addIn.Loader.AssemblyDefinitionsDAO.GetData().FindIndex(x => x.Caption == "Orders"));

                // The designer as the Design button makes it for its pane (WPF), told of the workbook's browse marker.
                new DesignerViewModelFactory(orders.SpreadsheetAPI, orders.RangeGroupStatusCache, ribbon.BrowseMarkerChangeHandler,
                    ribbon.ExConfiguration, () => orders.ValidateRangesNoUI().ToList(), orders.BrowseComponentName, ribbon.EventPublisher, null);

                // While a browse is open its module's fast entry can't be used.
                orders.SwitchFastEntryHandler(true);
                Assert.False(addIn.Group("Orders").Controls.Single(x => x.Caption == "Fast Entry").Enabled);
                orders.SwitchFastEntryHandler(false);
                Assert.True(addIn.Group("Orders").Controls.Single(x => x.Caption == "Fast Entry").Enabled);
            }
        }

        [Fact]
        public void VbaRunsAModuleMethodAndGetsItsErrorsAsComErrorMessages()
        {
            using (var addIn = new AddIn())
            {
                addIn.AddRange("OrderDTO.Reference", "$A$2:$A$7");
                addIn.AddRange("OrderLineDTO.ItemCode", "$C$2:$C$7");
                addIn.AddRange("OrderDTO.UpdateStatus", "$E$2:$E$7");
                addIn.AddRange("OrderDTO.ValidationFailureReason", "$F$2:$F$7");
                addIn.Sheet.Range["A2"].Value = "O1";
                addIn.Sheet.Range["C2"].Value = "ITEM1";
                addIn.Sheet.Range["A3"].Value = "BAD2";
                addIn.Sheet.Range["C3"].Value = "ITEM2";
                var factory = typeof(OrdersFactory).FullName;

                // VBA runs the module without its dialogs.
                addIn.Module.InvokeExceleratorMethod(factory, "set_NonInteractiveMode", true);
                var errors = addIn.Module.InvokeSaveMethod(factory, "SaveBatch");

                var error = Assert.Single(errors.Cast<TelvoTia.COMErrorMessage>());
                Assert.Equal(("BadOrder", "Order BAD2 refused"), (error.MessageID, error.Description));
                Assert.Equal("Assembly type No.Such.Factory not found",
                    Assert.Throws<ExceleratorException>(() => addIn.Module.InvokeValidationMethod("No.Such.Factory", "ValidateBatch")).Message);
            }
        }
    }
}
