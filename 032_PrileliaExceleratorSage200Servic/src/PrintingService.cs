/*
 * Prints reports by handing them to a separate printing executable over a local TCP socket.
 * PrintReport makes sure that process is running, restarting it on the first call or when the
 * configured port changes, then blocks while SocketClient sends the serialized request and waits
 * for the reply. Both directions use a 4-byte length prefix in the machine's byte order, followed
 * by the payload. The port field is shared: StartPrintingProcess sets it and SocketClient connects
 * to it, so the process is started before any connection. A reply of "true" or "false" is the
 * result, and any other text is raised as an exception message.
 */
using Autofac.Events;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;

using log4net;

using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types;
using Prilelia.DTO.Base;

namespace Prilelia.Excelerator.Sage200.Services
{
    public class PrintingService : IPrintingService
    {
        private const string PrintingProjectName = "Prilelia.Excelerator.Sage200.Printing";
        private const string PrintingProjectExecutableName = "Prilelia.Excelerator.Sage200.Printing.exe";
        /// <summary>
        /// Stays false until the first PrintReport, so the first print always restarts any printing
        /// process that is already running.
        /// </summary>
        private bool initialized = false;
        /// <summary>
        /// The port the process was last started with; PrintReport compares it with the configured
        /// port to spot a change.
        /// </summary>
        private int port;
        private ICompanyNameProvider _companyNameProvider;
        private IExConfiguration _exConfiguration;
        private IEventPublisher _eventPublisher;
        private static readonly ILog logger = LogManager.GetLogger("Logger");

        public PrintingService(ICompanyNameProvider companyNameProvider, IExConfiguration exConfiguration, IEventPublisher eventPublisher)
        {
            _companyNameProvider = companyNameProvider;
            _exConfiguration = exConfiguration;
            _eventPublisher = eventPublisher;
        }

        /// <summary>
        /// Process lookup uses the name without ".exe". If none is running, a new one starts with
        /// the port as its only argument; if some are running, they are killed and replaced only
        /// when reInitialize is true. The one-second sleep is the only wait for the new process to
        /// start listening before the client connects.
        /// </summary>
        private void StartPrintingProcess(bool reInitialize)
        {
            // Start Printing Process
            port = _exConfiguration.GetExceleratorSettings().PrintingProcessPort;
            string path = AppDomain.CurrentDomain.BaseDirectory;
            Process[] pname = Process.GetProcessesByName(PrintingProjectName);
            if (pname.Length == 0)
            {
                Process printingProcess = Process.Start(Path.Combine(path, PrintingProjectExecutableName), port.ToString());
                Thread.Sleep(1000);
            }
            else
            {
                if (reInitialize)
                {
                    foreach (Process printingProcess in pname)
                    {
                        printingProcess.Kill();
                        printingProcess.WaitForExit();
                        printingProcess.Dispose();
                    }
                    Process printingProcess1 = Process.Start(Path.Combine(path, PrintingProjectExecutableName), port.ToString());
                    Thread.Sleep(1000);
                }
            }
        }

        private async Task<string> SocketClient(PrintingProcessParameter printParameters)
        {
            IPHostEntry ipHostInfo = await Dns.GetHostEntryAsync("localhost");
            // Only the first address resolved for localhost is used, and the socket below takes
            // that address's family.
            IPAddress ipAddress = ipHostInfo.AddressList[0];
            IPEndPoint ipEndPoint = new IPEndPoint(ipAddress, port);

            using (Socket client = new Socket(ipEndPoint.AddressFamily,
                SocketType.Stream, ProtocolType.Tcp))
            {
                var guid = Guid.NewGuid();
                logger.Info($"{guid}: Connecting client to server");
                await client.ConnectAsync(ipEndPoint); //will connect on port 
                logger.Info($"{guid}: client connected to server");
                byte[] message = HelperMethods.SerializeToByteArrayUsingNewtonSoftWithUTF8(printParameters);
                await SendMessage(client, message);

                Console.WriteLine($"Socket client sent message: {message}");

                var buffer = await ReceiveMessage(client);
                string response = Encoding.UTF8.GetString(buffer);
                client.Shutdown(SocketShutdown.Both);

                return response;
            }
        }

        private static async Task<byte[]> ReceiveMessage(Socket client)
        {
            // The length prefix is the length as a 4-byte integer in the machine's byte order.
            byte[] buffer = await ReceiveBytes(client, 4);
            // For example, on a little-endian machine the prefix bytes 0A 00 00 00 give a length
            // of 10. If fewer than 4 bytes arrive, ToInt32 throws.
            int messageLength = BitConverter.ToInt32(buffer, 0);
            buffer = await ReceiveBytes(client, messageLength);
            return buffer;
        }

        private static async Task SendMessage(Socket client, byte[] message)
        {
            // Mirrors ReceiveMessage: the length goes out as a 4-byte integer.
            byte[] messageLengthIn4Bytes = BitConverter.GetBytes(message.Length);
            // The length goes out in a separate send ahead of the payload; the reader relies only
            // on the prefix, not on send boundaries.
            await client.SendAsync(new ArraySegment<byte>(messageLengthIn4Bytes), SocketFlags.None);
            await client.SendAsync(new ArraySegment<byte>(message), SocketFlags.None);
        }

        /// <summary>
        /// One ReceiveAsync may return fewer bytes than asked, so each pass asks only for the rest:
        /// for 10 bytes, a first read of 6 leads to a 4-byte buffer. A zero-byte read means the
        /// peer closed, and the bytes collected so far are returned short.
        /// </summary>
        private static async Task<byte[]> ReceiveBytes(Socket handler, int receiveBytes)
        {
            List<byte> result = new List<byte>();
            int received = 0;
            do
            {
                byte[] buffer = new byte[receiveBytes - received];
                int count = await handler.ReceiveAsync(new ArraySegment<byte>(buffer), SocketFlags.None);
                if (count == 0)
                {
                    break;
                }
                received += count;
                result.AddRange(buffer.ToList().Take(count));
            } while (received < receiveBytes);
            return result.ToArray();
        }

        public bool PrintReport(ModuleTypeEnum moduleType, object printObject, string layoutOut = "")
        {
            var oldCursor = Cursor.Current;
            try
            {
                _eventPublisher.Publish(new ShowProgressEvent("Printing report"));
                Cursor.Current = Cursors.WaitCursor;

                // This local shadows the field, which still holds the port from the last start.
                int port = _exConfiguration.GetExceleratorSettings().PrintingProcessPort;
                if (port != this.port || !initialized)
                {
                    this.initialized = true;
                    StartPrintingProcess(reInitialize: true);
                }
                else
                {
                    StartPrintingProcess(reInitialize: false);
                }


                PrintingProcessParameter printParameters = new PrintingProcessParameter
                {
                    Company = _companyNameProvider.GetCurrentCompanyName(),
                    ModuleType = moduleType,
                    PrintObject = printObject,
                    Layout = layoutOut
                };

                string result = "";
                // The awaits run on a thread-pool thread while the caller's thread blocks on Wait.
                // A failure arrives wrapped in an AggregateException.
                Task.Run(async () => { result = await SocketClient(printParameters); }).Wait();

                // TryParse ignores case. Any reply that is not a boolean, such as an error text,
                // becomes the exception message.
                if (Boolean.TryParse(result, out var returnResult))
                {
                    return returnResult; // All good.
                }
                else
                {
                    throw new Exception(result);
                }
            }
            catch (Exception ex)
            {
                // Every failure, including the one thrown above, is logged and rethrown wrapped,
                // with its message kept.
                logger.Error(ex.Message, ex);
                throw new Exception(ex.Message, ex);
            }
            finally
            {
                // The previous cursor is restored and a ShowProgressEvent with no arguments is
                // published, whether printing succeeded or failed.
                Cursor.Current = oldCursor;
                _eventPublisher.Publish(new ShowProgressEvent());
            }
        }
    }
}
