/*
 * SheetPrint fills the print base's hooks with fields a test sets: the layout choice, the items
 * selected or present on the sheet, the item picker and whether printing throws. It records each
 * print in Printed. The tests call the base PrintItems through a User publisher that answers
 * confirmations and records every published event. This shows which steps ran: confirming or
 * picking, choosing a layout, printing, then an alert, or an application error when printing
 * throws.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autofac.Events;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Excelerator.Types.Events;
using Xunit;

namespace Prilelia.Tests.Sage200
{
    // A module's print on 019's base: the layout and item pickers are windows, so the user's
    // choices are given; what it prints is handed to the server, recorded here.
    public class SheetPrint : ItemPrint
    {
        public SheetPrint(IEventPublisher eventPublisher) : base(eventPublisher)
        {
        }

        /// <summary>
        /// False stands for the layout picker being closed; the cancel test expects nothing to
        /// print then.
        /// </summary>
        public bool LayoutChosen = true;
        public string Layout;
        public bool Report;
        public List<string> Selected = new List<string>();
        public List<string> OnSheet = new List<string>();
        /// <summary>
        /// By default the picker accepts every value offered, unchanged.
        /// </summary>
        public Func<List<string>, bool, (bool, List<string>)> Picker = (values, _) => (true, values);
        /// <summary>
        /// When set, PrintItems throws it; the failure test expects the base to publish it as an
        /// AppExceptionEvent.
        /// </summary>
        public Exception Failure;
        public readonly List<(List<string> Items, string Layout)> Printed = new List<(List<string> Items, string Layout)>();

        protected override (bool displayBrowse, string selectedLayout) LayoutBrowse() => (LayoutChosen, Layout);

        protected override List<string> GetItemsSelectedOnSheet() => Selected;

        protected override List<string> GetAllValuesOnSheet() => OnSheet;

        protected override (bool browseItems, List<string> selectedItems) BrowseSelection(List<string> sheetValues, bool isSelectedOnSheet) =>
            Picker(sheetValues, isSelectedOnSheet);

        protected override bool PrintItems(List<string> selectedItems, string useLayoutName)
        {
            if (Failure != null) throw Failure;
            Printed.Add((selectedItems, useLayoutName));
            return true;
        }

        /// <summary>
        /// Used when a report has no layout chosen; the report test expects it without the "#"
        /// mark.
        /// </summary>
        protected override string DefaultLayout => "Standard";

        protected override bool IsReport => Report;
    }

    public class ItemPrintTests
    {
        private class User : IEventPublisher
        {
            public bool Answer = true;
            public readonly List<object> Published = new List<object>();

            public void Publish(object @event)
            {
                // Only confirmation events are answered, but every event is recorded.
                if (@event is DisplayConfirmationEvent confirmation) confirmation.Result = Answer;
                Published.Add(@event);
            }
        }

        /// <summary>
        /// xUnit makes a new class instance for each test, so each test starts with a fresh User.
        /// </summary>
        private readonly User _user = new User();

        [Fact]
        public void OneDocumentOnTheSheet_IsConfirmedAndPrintedWithTheMarkedLayout()
        {
            // One item on the sheet and nothing selected: the test expects a confirmation rather
            // than the picker, and a chosen layout printed as "#Invoice".
            var print = new SheetPrint(_user) { OnSheet = { "C01" }, Layout = "Invoice" };

            print.PrintItems();

            Assert.Equal(("C01", "#Invoice"), (print.Printed.Single().Items.Single(), print.Printed.Single().Layout));
            Assert.Single(_user.Published.OfType<DisplayConfirmationEvent>());
            Assert.Equal("Report Generated.", _user.Published.OfType<AlertEvent>().Single().Message);
        }

        [Fact]
        public void AReportWithNoLayoutChosen_PrintsWithTheDefaultLayoutUnmarked()
        {
            // Layout stays null, so the report prints with DefaultLayout.
            var print = new SheetPrint(_user) { OnSheet = { "C01" }, Report = true };

            print.PrintItems();

            Assert.Equal("Standard", print.Printed.Single().Layout);
        }

        [Fact]
        public void ItemsSelectedOnTheSheet_GoThroughThePicker_AndOnlyThosePickedArePrinted()
        {
            var asked = new List<(List<string>, bool)>();
            // Because Selected is not empty, the picker gets the selected items with the flag
            // true. C09, which is only on the sheet, is never offered, and no confirmation is
            // published.
            var print = new SheetPrint(_user)
            {
                Selected = { "C01", "C02", "C03" },
                OnSheet = { "C09" },
                Picker = (values, selectedOnSheet) => { asked.Add((values, selectedOnSheet)); return (true, new List<string> { "C02" }); }
            };

            print.PrintItems();

            Assert.Equal(new[] { "C01", "C02", "C03" }, asked.Single().Item1);
            Assert.True(asked.Single().Item2);
            Assert.Equal(new[] { "C02" }, print.Printed.Single().Items);
            Assert.Empty(_user.Published.OfType<DisplayConfirmationEvent>());
        }

        [Fact]
        public void WhenTheUserCancelsAStep_NothingIsPrinted()
        {
            var declined = new SheetPrint(_user) { OnSheet = { "C01" } };
            // Answer is changed before PrintItems, and the same publisher serves all three prints,
            // so the alert check covers all of them.
            _user.Answer = false;
            declined.PrintItems();

            // The picker closes with false and a null list.
            var pickerClosed = new SheetPrint(_user) { OnSheet = { "C01", "C02" }, Picker = (values, _) => (false, null) };
            pickerClosed.PrintItems();

            var noLayout = new SheetPrint(_user) { OnSheet = { "C01" }, LayoutChosen = false };
            noLayout.PrintItems();

            Assert.Empty(declined.Printed.Concat(pickerClosed.Printed).Concat(noLayout.Printed));
            Assert.Empty(_user.Published.OfType<AlertEvent>());
        }

        [Fact]
        public void AnEmptySheet_SaysThereIsNothingToPrint()
        {
            // Nothing is on the sheet and nothing is selected.
            var print = new SheetPrint(_user);

            print.PrintItems();

            Assert.Empty(print.Printed);
            Assert.Equal("Please download data(s) to print.", _user.Published.OfType<AlertEvent>().Single().Message);
        }

        [Fact]
        public void AFailureToPrint_IsReportedAsAnApplicationError()
        {
            var print = new SheetPrint(_user) { OnSheet = { "C01" }, Failure = new InvalidOperationException("Printer offline") };

            print.PrintItems();

            Assert.Equal("Printer offline", _user.Published.OfType<AppExceptionEvent>().Single().Exception.Message);
        }
    }
}
