/*
 * Sets up what the printing program reads from its surroundings and talks to it over TCP. The
 * constructor copies the embedded demo company, gives it one posted journal, and writes it to a
 * fresh temp folder. It points two environment variables at that file and a Reports subfolder,
 * sets the client install location in the current user's registry if none is there, and picks a
 * free loopback port. Send frames each request as a 4-byte length followed by UTF-8 JSON and reads
 * a reply framed the same way. Dispose restores the variables, removes the registry tree it
 * created and deletes the folder.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using Microsoft.Win32;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Prilelia.Sage200.Server.Types;
using Xunit;

namespace Prilelia.Tests.Sage200Printing
{
    [CollectionDefinition(PrintingProgram.Collection)]
    public class PrintingProgramCollection
    {
    }

    // The printing program's surroundings, which it takes from the add-in that starts it: the
    // demo company (with a posted journal, lines on 1200 and 7100) in a data file of its own, a
    // report folder of its own and the Sage 200 client folder in the registry; a free port.
    public sealed class PrintingProgram : IDisposable
    {
        public const string Collection = "Sage 200 printing program";
        public const string Company = "Prilelia Demo Ltd";
        private const string SageKey = @"SOFTWARE\Sage\MMS";
        /// <summary>
        /// A new GUID-named folder per instance, so fixtures never read each other's company file
        /// or reports.
        /// </summary>
        private readonly string _folder = Path.Combine(Path.GetTempPath(), "Sage200Printing" + Guid.NewGuid().ToString("N"));
        private readonly string[] _environment = { "SAGE200_DATA_FILE", "SAGE200_REPORT_FOLDER" };
        /// <summary>
        /// Values the variables had before construction, in the same positions as _environment;
        /// Dispose writes them back, where null removes a variable.
        /// </summary>
        private readonly string[] _saved;
        /// <summary>
        /// True only when the constructor wrote ClientInstallLocation itself.
        /// </summary>
        private readonly bool _sageKeyCreated;

        public static string Program => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Prilelia.Excelerator.Sage200.Printing.exe");
        public string Reports => Path.Combine(_folder, "Reports");
        public readonly int Port;

        public PrintingProgram()
        {
            JObject data;
            using (var stream = typeof(Sage.Accounting.Application).Assembly.GetManifestResourceStream("Sage200.DemoCompany.json"))
            using (var reader = new StreamReader(stream))
                data = JObject.Parse(reader.ReadToEnd());
            // Replaces posted nominal transactions with one journal, reference 1, of two balancing
            // lines: -250 on 1200 and +250 on 7100. The day book test expects only the 1200 line.
            data["Companies"][0]["Tables"]["NLPostedNominalTran"] = new JArray(
                new JObject { ["#"] = 1, ["UniqueReferenceNumber"] = 1, ["Reference"] = "1", ["Narrative"] = "Accrual", ["AccountNumber"] = "1200", ["GoodsValueInBaseCurrency"] = -250 },
                new JObject { ["#"] = 2, ["UniqueReferenceNumber"] = 1, ["Reference"] = "1", ["Narrative"] = "Accrual", ["AccountNumber"] = "7100", ["GoodsValueInBaseCurrency"] = 250 });
            Directory.CreateDirectory(_folder);
            File.WriteAllText(Path.Combine(_folder, "company.json"), data.ToString());

            // The program takes these from the process that starts it.
            _saved = _environment.Select(Environment.GetEnvironmentVariable).ToArray();
            // A child process inherits these variables, so they have to be set before the program
            // is started.
            Environment.SetEnvironmentVariable(_environment[0], Path.Combine(_folder, "company.json"));
            Environment.SetEnvironmentVariable(_environment[1], Reports);
            using (var key = Registry.CurrentUser.CreateSubKey(SageKey))
            {
                // An existing install location is left as it is, and _sageKeyCreated stays false,
                // so Dispose leaves the registry alone.
                if (key.GetValue("ClientInstallLocation") == null)
                {
                    key.SetValue("ClientInstallLocation", AppDomain.CurrentDomain.BaseDirectory);
                    _sageKeyCreated = true;
                }
            }

            // Binding to port 0 makes the system choose a free port; the listener stops at once so
            // the printing program can bind that port.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            Port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
        }

        // One request as the printing service sends it, on a connection of its own; the reply,
        // or null for the close request, which gets none.
        public string Send(PrintingProcessParameter request)
        {
            // A 60-second receive timeout bounds the wait for a reply.
            using (var client = new TcpClient { ReceiveTimeout = 60000 })
            {
                client.Connect(IPAddress.Loopback, Port);
                var stream = client.GetStream();
                var message = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(request));
                // The length prefix is the Int32's four bytes in the machine's byte order,
                // followed by the JSON bytes.
                stream.Write(BitConverter.GetBytes(message.Length), 0, 4);
                stream.Write(message, 0, message.Length);
                // No reply follows a close request, so reading would only wait out the timeout.
                if (request.CloseProcess == true) return null;
                // Reads the 4-byte length, then exactly that many bytes, and decodes them as
                // UTF-8.
                return Encoding.UTF8.GetString(Read(stream, BitConverter.ToInt32(Read(stream, 4), 0)));
            }
        }

        /// <summary>
        /// Stream.Read may return fewer bytes than asked, so this loops until count bytes are in. A
        /// read of 0 means the program closed early and becomes an IOException.
        /// </summary>
        private static byte[] Read(Stream stream, int count)
        {
            var buffer = new byte[count];
            for (var read = 0; read < count;)
            {
                var n = stream.Read(buffer, read, count - read);
                if (n == 0) throw new IOException("The printing program closed the connection.");
                read += n;
            }
            return buffer;
        }

        // The one report the request wrote, taken away.
        public string Report()
        {
            // Single throws unless the request wrote exactly one report. Deleting it leaves the
            // folder empty for the next test.
            var file = Directory.GetFiles(Reports).Single();
            var text = File.ReadAllText(file);
            File.Delete(file);
            return text;
        }

        /// <summary>
        /// True when a loopback connect to Port succeeds; the connection is closed at once. Used to
        /// wait for the program to start and to end.
        /// </summary>
        public bool Listening
        {
            get
            {
                try
                {
                    using (var client = new TcpClient())
                    {
                        client.Connect(IPAddress.Loopback, Port);
                        return true;
                    }
                }
                catch (SocketException)
                {
                    return false;
                }
            }
        }

        public void Dispose()
        {
            for (var i = 0; i < _environment.Length; i++) Environment.SetEnvironmentVariable(_environment[i], _saved[i]);
            // Removes the whole SOFTWARE\Sage tree under the current user, only when this instance
            // wrote the install location.
            if (_sageKeyCreated) Registry.CurrentUser.DeleteSubKeyTree(@"SOFTWARE\Sage");
            if (Directory.Exists(_folder)) Directory.Delete(_folder, true);
        }
    }
}
