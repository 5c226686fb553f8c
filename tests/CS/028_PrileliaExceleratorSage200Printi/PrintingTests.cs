/*
 * Runs the printing program two ways. PrintingServiceTests lets the add-in's PrintingService start
 * the program itself. It uses stub settings carrying the fixture's port, a fixed company name and
 * a publisher that drops events, prints the NL journal day book for account 1200, then asks the
 * program to close. PrintingProgramTests share one program that StartedProgram launches on the
 * fixture's port, and send requests straight through PrintingProgram.Send. Each test checks the
 * reply text and then the report, which Report removes once read.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Net.Sockets;
using System.Threading;
using Autofac.Events;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Services;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Server.Types;
using Xunit;

namespace Prilelia.Tests.Sage200Printing
{
    // The add-in's printing service (032) starting the printing program (028) and printing
    // through it: the NL journals day book of the accounts asked for.
    [Collection(PrintingProgram.Collection)]
    public class PrintingServiceTests : IDisposable
    {
        /// <summary>
        /// The service reads the port from GetExceleratorSettings; every other member throws
        /// NotSupportedException, so any other use fails the test.
        /// </summary>
        private class Settings : IExConfiguration
        {
            public int Port;
            public ExceleratorSettingsDTO GetExceleratorSettings() => new ExceleratorSettingsDTO { PrintingProcessPort = Port };
            public void SaveExceleratorSettings(ExceleratorSettingsDTO exSettings) => throw new NotSupportedException();
            public ExtendedRangeAttributesDTO GetDesignerSettings() => throw new NotSupportedException();
            public void SaveDesignerSettings(ExtendedRangeAttributesDTO exRangeAttributes) => throw new NotSupportedException();
            public string GetModuleDefinitionLoadPath() => throw new NotSupportedException();
            public void SaveApplicationSettings(ExtendedRangeAttributesDTO exRangeAttributes) => throw new NotSupportedException();
            public ISpreadsheetIOConfiguration GetSpreadsheetIOSettings() => throw new NotSupportedException();
            public void SaveSpreadsheetIOSettings(ISpreadsheetIOConfiguration exRangeAttributes) => throw new NotSupportedException();
        }

        /// <summary>
        /// Both lookups return the company name held in the fixture's data file; no menu company is
        /// selected.
        /// </summary>
        private class Company : ICompanyNameProvider
        {
            public string GetSelectedCompany() => PrintingProgram.Company;
            public string GetCurrentCompanyName() => PrintingProgram.Company;
            public Prilelia.API.Types.Models.CompanyDetailDTO MenuSelectedCompany => null;
        }

        /// <summary>
        /// Publish drops every event.
        /// </summary>
        private class Events : IEventPublisher
        {
            public void Publish(object @event)
            {
            }
        }

        /// <summary>
        /// xUnit creates a new class instance per test, so each test gets its own folder, port and
        /// environment, disposed after it.
        /// </summary>
        private readonly PrintingProgram _program = new PrintingProgram();

        public void Dispose() => _program.Dispose();

        [Fact]
        public void PrintReport_StartsTheProgram_WhichPrintsTheDayBookOfTheAccountsAsked_AndEndsWhenAsked()
        {
            var service = new PrintingService(new Company(), new Settings { Port = _program.Port }, new Events());
            // DocumentNos names account 1200; the report should hold only that account's journal
            // line.
            var dayBook = new CommonPrintObject { DocumentNos = new List<string> { "1200" }, Layout = "NL Transactions.report" };
            try
            {
                bool printed;
                try
                {
                    // A connection failure shows up as an exception whose base exception is a
                    // SocketException; only that case is retried.
                    printed = service.PrintReport(ModuleTypeEnum.NLJournal, dayBook);
                }
                catch (Exception ex) when (ex.GetBaseException() is SocketException)
                {
                    // The service waits one second for the program it started; a busy machine
                    // may take longer. Asked again, it starts another copy, which cannot take the
                    // port and stays idle until the display ends.
                    Assert.True(SpinWait.SpinUntil(() => _program.Listening, 30000));
                    // The second request finds the first copy listening and prints through it.
                    printed = service.PrintReport(ModuleTypeEnum.NLJournal, dayBook);
                }

                Assert.True(printed);

                // The 7100 line belongs to the same journal, so its absence shows the report was
                // narrowed to account 1200.
                var report = _program.Report();
                Assert.Contains("ACCOUNT_NUMBER = 1200", report);
                Assert.Contains("Narrative=Accrual", report);
                Assert.Contains("AccountNumber=1200", report);
                Assert.DoesNotContain("AccountNumber=7100", report);
            }
            finally
            {
                // Runs even when an assertion fails, so the program does not outlive the test that
                // started it.
                _program.Send(new PrintingProcessParameter { CloseProcess = true });
            }

            // Waits up to 30 seconds for the port to refuse connections, which shows the program
            // has ended.
            Assert.True(SpinWait.SpinUntil(() => !_program.Listening, 30000));
        }
    }

    // The printing program started by hand on a port, as the README shows, taking the requests
    // the printing service sends, each on a connection of its own.
    public sealed class StartedProgram : IDisposable
    {
        /// <summary>
        /// A fixture of its own, so the environment and registry are set before the process starts
        /// and inherits them.
        /// </summary>
        public readonly PrintingProgram Program = new PrintingProgram();
        private readonly Process _process;

        public StartedProgram()
        {
            // The port is the only argument; with UseShellExecute false the executable is started
            // directly from this process.
            _process = Process.Start(new ProcessStartInfo(PrintingProgram.Program, Program.Port.ToString()) { UseShellExecute = false });
            // If the program is not listening within 30 seconds, the fixture fails with
            // TimeoutException.
            if (!SpinWait.SpinUntil(() => Program.Listening, 30000)) throw new TimeoutException("The printing program does not listen.");
        }

        public void Dispose()
        {
            // Close, wait up to 30 seconds and kill if needed, then dispose the fixture, so the
            // folder is deleted only after the process has gone.
            Program.Send(new PrintingProcessParameter { CloseProcess = true });
            if (!_process.WaitForExit(30000)) _process.Kill();
            _process.Dispose();
            Program.Dispose();
        }
    }

    [Collection(PrintingProgram.Collection)]
    public class PrintingProgramTests : IClassFixture<StartedProgram>
    {
        private readonly PrintingProgram _program;

        /// <summary>
        /// xUnit passes the class fixture, so one running program serves every test in the class.
        /// </summary>
        public PrintingProgramTests(StartedProgram started)
        {
            _program = started.Program;
        }

        // A request as PrintingService makes it for a module's print.
        private string Print(ModuleTypeEnum module, string layout, params string[] documents) =>
            _program.Send(new PrintingProcessParameter
            {
                Company = PrintingProgram.Company,
                ModuleType = module,
                PrintObject = new CommonPrintObject { DocumentNos = new List<string>(documents), Layout = layout }
            });

        [Fact]
        public void SalesInvoicePrintWritesTheReportOfTheCustomerAsked()
        {
            // A successful print answers the text "True". The reported name omits the leading # of
            // the requested layout.
            Assert.Equal("True", Print(ModuleTypeEnum.SLInvoice, "#Statement.report", "ABB001"));

            var report = _program.Report();
            Assert.Contains("Report: Statement.report", report);
            Assert.Contains("Key_SLCustomerAccounts_CustomerAccountNumber = ABB001", report);
            Assert.Contains("Reference=ABB001", report);
            Assert.DoesNotContain("Reference=BRO001", report);
        }

        [Fact]
        public void CustomerPrintWritesTheDetailsOfTheCustomerAsked()
        {
            Assert.Equal("True", Print(ModuleTypeEnum.Customers, "Customer Details.report", "BRO001"));

            var report = _program.Report();
            Assert.Contains("Report: Customer Details.report", report);
            Assert.Contains("Reference=BRO001", report);
            Assert.DoesNotContain("Reference=ABB001", report);
        }

        // The printing service sends the request as UTF-8.
        [Fact]
        public void ALayoutNamedBeyondAsciiIsPrintedUnderItsOwnName()
        {
            Assert.Equal("True", Print(ModuleTypeEnum.Customers, "Kunden\u00fcbersicht.report", "BRO001"));
            Assert.Contains("Report: Kunden\u00fcbersicht.report", _program.Report());
        }

        [Fact]
        public void ADocumentThatDoesNotExistComesBackAsTheErrorText()
        {
            // A document that does not exist is answered with error text in place of "True" or
            // "False".
            Assert.Equal("Invalid item NOSUCH", Print(ModuleTypeEnum.Customers, "Customer Details.report", "NOSUCH"));
        }

        // The printing service throws a reply that is not True or False as the error.
        [Fact]
        public void APrintForACompanyNoSageCompanyIsNamedComesBackAsTheErrorAndPrintsNothing()
        {
            var reply = _program.Send(new PrintingProcessParameter
            {
                Company = "Nobody Ltd",
                ModuleType = ModuleTypeEnum.Customers,
                PrintObject = new CommonPrintObject { DocumentNos = new List<string> { "BRO001" }, Layout = "Customer Details.report" }
            });

            Assert.Equal("No Sage company found with the company name 'Nobody Ltd'", reply);
            // A reports folder that is missing or empty both count as nothing printed.
            Assert.False(Directory.Exists(_program.Reports) && Directory.GetFiles(_program.Reports).Length > 0);
        }

        [Fact]
        public void AKindOfDocumentTheProgramDoesNotPrintIsAnsweredFalse()
        {
            // CustomerDeliveryAddress is a module the program does not print, and it answers
            // "False" without writing a report.
            Assert.Equal("False", Print(ModuleTypeEnum.CustomerDeliveryAddress, "Customer Details.report", "BRO001"));
            Assert.False(Directory.Exists(_program.Reports) && Directory.GetFiles(_program.Reports).Length > 0);
        }
    }
}
