/*
 * Drives PrintingService against a TcpListener on a free loopback port, with the test acting as
 * the peer. Answer accepts one connection, reads a request framed as a 4-byte length followed by
 * UTF-8 bytes, and replies in the same framing. If no file exists under the printing program's
 * name in the base directory, the constructor writes one as a shell script that exits at once and
 * marks it executable. Service points the settings at the listener's port and wires in a fixed
 * company name and an event publisher that records what it receives. The tests then check the JSON
 * request, the returned or thrown result, and the last progress event.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using Autofac.Events;
using Newtonsoft.Json.Linq;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Services;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Interfaces;
using Xunit;

namespace Prilelia.Tests.Sage200
{
    // The printing service (032) starting the printing program and handing it the print request
    // over loopback TCP. The program (028) is not built: a do-nothing program under its name
    // stands for it, and the test listens on the configured port in its place.
    [Collection(Sage200Sheet.Collection)]
    public class PrintingServiceTests
    {
        /// <summary>
        /// Only the port is served; every other member throws NotSupportedException, so any
        /// unexpected call fails the test.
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

        private class Company : ICompanyNameProvider
        {
            /// <summary>
            /// "Demo" is the value the request's Company field is checked against.
            /// </summary>
            public string GetSelectedCompany() => "Demo";
            public string GetCurrentCompanyName() => "Demo";
            public Prilelia.API.Types.Models.CompanyDetailDTO MenuSelectedCompany => null;
        }

        private class Events : IEventPublisher
        {
            /// <summary>
            /// Events are kept in publish order; tests inspect the last one to see that progress
            /// was hidden.
            /// </summary>
            public readonly List<object> Published = new List<object>();
            public void Publish(object @event) => Published.Add(@event);
        }

        /// <summary>
        /// xUnit builds a new instance for each test, so these start fresh every time; Service
        /// changes the port on _settings.
        /// </summary>
        private readonly Settings _settings = new Settings();
        private readonly Events _events = new Events();

        public PrintingServiceTests()
        {
            var program = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Prilelia.Excelerator.Sage200.Printing.exe");
            if (!File.Exists(program))
            {
                // The two-line script exits with status 0; WaitForExit makes sure chmod has
                // finished before any test starts the file. An existing file is left as it is.
                File.WriteAllText(program, "#!/bin/sh\nexit 0\n");
                Process.Start(new ProcessStartInfo("chmod", "+x \"" + program + "\"") { UseShellExecute = false }).WaitForExit();
            }
        }

        /// <summary>
        /// This is the first address that localhost resolves to, which may be IPv4 or IPv6
        /// depending on the host.
        /// </summary>
        private static IPAddress Localhost => Dns.GetHostEntry("localhost").AddressList[0];

        // The printing program's side: reads one length-prefixed request and sends the reply.
        private static async Task<string> Answer(TcpListener listener, string reply)
        {
            using (var client = await listener.AcceptTcpClientAsync())
            {
                // A 10-second receive timeout makes a blocking Read throw rather than hang if the
                // service never sends.
                client.ReceiveTimeout = 10000;
                var stream = client.GetStream();
                // The first 4 bytes are read as an Int32 length in machine byte order, then
                // exactly that many bytes are decoded as UTF-8.
                var request = Encoding.UTF8.GetString(Read(stream, BitConverter.ToInt32(Read(stream, 4), 0)));
                // The prefix is the string's character count, which equals its UTF-8 byte count
                // for the ASCII replies these tests send.
                stream.Write(BitConverter.GetBytes(reply.Length), 0, 4);
                var message = Encoding.UTF8.GetBytes(reply);
                stream.Write(message, 0, message.Length);
                return request;
            }
        }

        private static byte[] Read(Stream stream, int count)
        {
            var buffer = new byte[count];
            // Read may return fewer bytes than asked, so the loop repeats until count is reached
            // or Read returns 0 at end of stream, leaving any unread tail as zeros; got starts at
            // 1 so the loop is entered.
            for (int read = 0, got = 1; read < count && got > 0; read += got) got = stream.Read(buffer, read, count - read);
            return buffer;
        }

        private PrintingService Service(int port)
        {
            _settings.Port = port;
            // The port must be set before construction because the service receives this same
            // settings object.
            return new PrintingService(new Company(), _settings, _events);
        }

        [Fact]
        public async Task PrintReport_SendsCompanyModuleLayoutAndObject_AndReturnsTheProgramsAnswer()
        {
            // Port 0 lets the operating system choose a free port, which is read back from
            // LocalEndpoint.
            var listener = new TcpListener(Localhost, 0);
            listener.Start();
            try
            {
                // Answer is started before PrintReport so that an accept is already pending;
                // PrintReport runs synchronously and blocks until the reply arrives.
                var answered = Answer(listener, "True");

                var printed = Service(((IPEndPoint)listener.LocalEndpoint).Port)
                    .PrintReport(ModuleTypeEnum.PLInvoice, new List<string> { "INV1", "INV2" }, "#Invoice");

                Assert.True(printed);
                var request = JObject.Parse(await answered);
                Assert.Equal("Demo", (string)request["Company"]);
                Assert.Equal((int)ModuleTypeEnum.PLInvoice, (int)request["ModuleType"]);
                Assert.Equal("#Invoice", (string)request["Layout"]);
                // For ModuleTypeEnum.PLInvoice the service sends the operation "PrintPLInvoice".
                Assert.Equal("PrintPLInvoice", (string)request["Operation"]);
                Assert.Equal(new[] { "INV1", "INV2" }, request["PrintObject"].Select(x => (string)x));
                // After the answer, the last published event is a progress event with HideProgress
                // set.
                Assert.True(((ShowProgressEvent)_events.Published.Last()).HideProgress);
            }
            finally
            {
                listener.Stop();
            }
        }

        [Fact]
        public async Task PrintReport_OfARequestOverNineThousandNineHundredAndNinetyNineBytes_ReachesTheProgramWhole()
        {
            var listener = new TcpListener(Localhost, 0);
            listener.Start();
            try
            {
                var answered = Answer(listener, "True");
                // The 2000 references, INV1 to INV2000, add up to over 12,000 characters before
                // JSON quotes and commas, so the request is well past 9,999 bytes.
                var invoices = Enumerable.Range(1, 2000).Select(i => "INV" + i).ToList();

                var printed = Service(((IPEndPoint)listener.LocalEndpoint).Port)
                    .PrintReport(ModuleTypeEnum.PLInvoice, invoices, "#Invoice");

                Assert.True(printed);
                // Every reference arrives in order, so the request was read whole and not cut at
                // some length.
                Assert.Equal(invoices, JObject.Parse(await answered)["PrintObject"].Select(x => (string)x));
            }
            finally
            {
                listener.Stop();
            }
        }

        [Fact]
        public async Task PrintReport_WhenTheProgramAnswersWithAnError_ThrowsItsMessage()
        {
            var listener = new TcpListener(Localhost, 0);
            listener.Start();
            try
            {
                // This reply is not "True"; the service turns it into an Exception carrying the
                // reply text.
                var answered = Answer(listener, "Layout not found");

                var error = Assert.Throws<Exception>(() => Service(((IPEndPoint)listener.LocalEndpoint).Port)
                    .PrintReport(ModuleTypeEnum.PLInvoice, "INV1", "#Missing"));

                Assert.Equal("Layout not found", error.Message);
                // Awaiting the listener side makes sure it finished and surfaces any exception it
                // raised.
                await answered;
            }
            finally
            {
                listener.Stop();
            }
        }

        [Fact]
        public void PrintReport_WhenNothingListensOnThePort_ThrowsAndHidesTheProgress()
        {
            // A free port is taken and its listener stopped, so nothing listens there when the
            // service connects.
            var listener = new TcpListener(Localhost, 0);
            listener.Start();
            var port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();

            var error = Assert.Throws<Exception>(() => Service(port).PrintReport(ModuleTypeEnum.PLInvoice, "INV1"));

            // The connection failure comes back as the inner exception of a plain Exception, and
            // progress is still hidden afterwards.
            Assert.NotNull(error.InnerException);
            Assert.True(((ShowProgressEvent)_events.Published.Last()).HideProgress);
        }
    }
}
