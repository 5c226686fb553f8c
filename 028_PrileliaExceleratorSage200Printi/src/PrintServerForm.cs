/*
 * Runs a hidden Windows Forms process that serves print requests for Sage 200 documents over a
 * local TCP port given as its only argument. The constructor checks that argument and starts
 * SocketServer on a pool thread. SocketServer accepts one client at a time and reads
 * length-prefixed UTF-8 JSON frames through ReceiveMessage and ReceiveBytes. It picks one Print
 * method by operation name, runs it on the form's thread through RunOnUIThread, and answers each
 * frame through SendMessage. Each Print method builds or reuses an Autofac container for its
 * module, reconnects to Sage through ConnectToS200 (which replaces the shared _application),
 * resets the module's cache manager and calls the module API.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using System.Windows.Forms;
using Autofac;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.Invoicing;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Server.Types;
using log4net;

namespace Prilelia.Excelerator.Sage200.Printing
{
    public class PrintServerForm : Form
    {
        /// <summary>
        /// Holds one Autofac container per module type. A container is built the first time that
        /// module prints and reused by later jobs of the same type. It is written only by the Print
        /// methods, which SocketServer calls one at a time through RunOnUIThread.
        /// </summary>
        private readonly Dictionary<ModuleTypeEnum, IContainer> _containers = new Dictionary<ModuleTypeEnum, IContainer>();
        /// <summary>
        /// Holds the Sage session. ConnectToS200 replaces it at the start of each print, so between
        /// jobs it holds the company chosen by the most recent job.
        /// </summary>
        private Sage.Accounting.Application _application;
        private System.ComponentModel.IContainer components;
        private static readonly ILog logger = LogManager.GetLogger("Logger");

        /// <summary>
        /// Needs exactly one argument that parses as an int. For example, {"5000"} serves on port
        /// 5000. {"abc"}, no arguments, or two arguments each throw; the exception is logged and
        /// rethrown, and the server is never started.
        /// </summary>
        public PrintServerForm(string[] args)
        {
            InitializeComponent();

            try
            {
                var assemblyResolver = new Prilelia.Sage200.Server.Core.AssemblyResolver();
                int port;
                if (args != null && args.Length == 1)
                {
                    if (!int.TryParse(args[0], out port))
                    {
                        throw new Exception("Printing Process Port value should be numeric");
                    }
                }
                else
                {
                    throw new Exception("Printing Process Port should be provided as 1st argument and should be the only argument");
                }

                // The task is not awaited, so the constructor returns while the server is still
                // resolving localhost. Failures inside SocketServer surface only through its own
                // catch and log.
                Task.Run(() => SocketServer(port));

                // With no border, no taskbar entry and the zero size set on Load, the window stays
                // out of sight. It still has a handle and a message loop for Invoke calls from
                // RunOnUIThread.
                FormBorderStyle = FormBorderStyle.None;
                ShowInTaskbar = false;

                Load += PrintServerForm_Load;
            }
            catch (Exception ex)
            {
                // Logged here, then rethrown unchanged so whoever creates the form gets the same
                // exception.
                logger.Error(ex.Message, ex);
                throw;
            }
        }

        private void PrintServerForm_Load(object sender, EventArgs e)
        {
            // Runs after InitializeComponent has set an 800x450 client size, so it overrides that
            // size with zero.
            this.Size = new Size(0, 0);
        }


        /// <summary>
        /// Serves one connection at a time, reading length-prefixed JSON requests from it until the
        /// client goes away (then the next one is accepted) or one asks to close. Each request gets
        /// a text reply: True or False, or the message of the error the print threw. Any other
        /// exception ends the loop and is logged; the method still returns true.
        /// </summary>
        private async Task<bool> SocketServer(int port)
        {
            // Any exception from the lookup, bind, accept, a read or a send leaves both loops at
            // once and lands in the catch at the end.
            try
            {

                IPHostEntry host;
                Socket handler;

                var localhost = "localhost";

                logger.Error($"companyIPAddress set to {localhost}");

                // The server listens on the first address the lookup lists, in its address family,
                // which is the address the printing service (032) connects to.
                host = await Dns.GetHostEntryAsync(localhost);
                handler = new Socket(host.AddressList[0].AddressFamily, SocketType.Stream, ProtocolType.Tcp);

                // The port from the command line is paired with the looked-up address. The socket
                // below binds only to that one address.
                var endPoint = new IPEndPoint(host.AddressList[0], port);

                if (handler != null)
                {
                    logger.Info("Printing Process Started on Port " + port);
                    handler.Bind(endPoint);
                    // Up to 100 pending connections can queue. Only one client is served at a
                    // time, so the others wait until the current client disconnects.
                    handler.Listen(100);
                    // The printing service connects anew for each print.
                    while (true)
                    {
                        var client = await handler.AcceptAsync();

                        // Returning false ends the server. The constructor never reads this
                        // result, because it discards the task.
                        if (client == null)
                        {
                            logger.Info("Printing process, but no client connected");
                            return false;
                        }

                        // Handles one request per pass on the same connection, so a client may
                        // send several jobs before closing.
                        while (true)
                        {
                            // A null result means the peer closed the connection partway through a
                            // header or a body. The socket is disposed, and the outer loop goes
                            // back to accepting.
                            var messageBytes = await ReceiveMessage(client);
                            if (messageBytes == null)
                            {
                                client.Dispose();
                                break;
                            }

                            // The payload is decoded as UTF-8, the encoding the printing service
                            // (032) sends it in.
                            var message = Encoding.UTF8.GetString(messageBytes);
                            // The JSON text "null" gives a null parameter. Then nothing prints,
                            // and the reply is "False". Text that is not valid JSON throws here,
                            // outside the per-job try, so it reaches the outer catch and ends the
                            // server.
                            var printingProcessParameter = Newtonsoft.Json.JsonConvert.DeserializeObject<PrintingProcessParameter>(message);

                            // Only a CloseProcess of exactly true shuts down. False or missing
                            // values fall through to printing.
                            if (printingProcessParameter != null && printingProcessParameter.CloseProcess == true)
                            {
                                try
                                {
                                    client.Disconnect(true);
                                    client.Dispose();
                                    handler.Disconnect(true);
                                    handler.Dispose();
                                }
                                catch
                                {
                                    //do nothing
                                }

                                // The program ends even when closing the sockets threw.
                                Application.Exit();
                                // Application.Exit asks the form's message loop to end. Returning
                                // here ends the server task without sending a reply to this frame.
                                return true;
                            }


                            // These defaults decide the reply when nothing sets them. An operation
                            // name that matches no case leaves result false, so the reply is
                            // "False".
                            var result = false;
                            string error = null;

                            // This unbraced if covers the whole try/catch below. A null parameter
                            // skips both, and the defaults are sent.
                            if (printingProcessParameter != null)
                            try
                            {
                                // Message is itself a JSON string, so it is decoded a second time.
                                // First it becomes CommonPrintObject, to read Type, DocumentNos
                                // and Layout. A Message of "null" makes this object null, and the
                                // else below replies "True" without printing.
                                var commonPrintObject =
                                    Newtonsoft.Json.JsonConvert.DeserializeObject<CommonPrintObject>(
                                        printingProcessParameter.Message);
                                if (commonPrintObject != null)
                                    switch (commonPrintObject.Type ?? printingProcessParameter.Operation)
                                    {
                                        case "PrintCBPayments":
                                            // Each print is awaited before the loop reads the next
                                            // frame, so jobs from a client run strictly one after
                                            // another. A print's exception comes back through the
                                            // await into the catch below.
                                            result = await RunOnUIThread(() => PrintCBPayments(printingProcessParameter.Company, commonPrintObject.DocumentNos, commonPrintObject.Layout));
                                            break;
                                        case "PrintCBReceipts":
                                            // Receipts and payments resolve the same
                                            // ICBReceiptsAPI. They differ only in the bindings
                                            // module registered in their separate containers.
                                            result = await RunOnUIThread(() => PrintCBReceipts(printingProcessParameter.Company, commonPrintObject.DocumentNos, commonPrintObject.Layout));
                                            break;
                                        case "PrintCustomers":
                                            result = await RunOnUIThread(() => PrintCustomers(printingProcessParameter.Company, commonPrintObject.DocumentNos, commonPrintObject.Layout));
                                            break;
                                        case "PrintNLJournals":
                                            result = await RunOnUIThread(() => PrintNLJournals(printingProcessParameter.Company, commonPrintObject.DocumentNos, commonPrintObject.Layout));
                                            break;
                                        case "PrintPLInvoice":
                                            result = await RunOnUIThread(() => PrintPLInvoice(printingProcessParameter.Company, commonPrintObject.DocumentNos, commonPrintObject.Layout));
                                            break;
                                        case "PrintPriceBands":
                                            result = await RunOnUIThread(() => PrintPriceBands(printingProcessParameter.Company, commonPrintObject.DocumentNos, commonPrintObject.Layout));
                                            break;
                                        case "PrintPurchaseLedgerAllocation":
                                            result = await RunOnUIThread(() => PrintPurchaseLedgerAllocation(printingProcessParameter.Company, commonPrintObject.DocumentNos, commonPrintObject.Layout));
                                            break;
                                        case "PrintPurchaseOrder":
                                            result = await RunOnUIThread(() => PrintPurchaseOrder(printingProcessParameter.Company, commonPrintObject.DocumentNos, commonPrintObject.Layout));
                                            break;
                                        case "PrintPurchaseReturn":
                                            result = await RunOnUIThread(() => PrintPurchaseReturn(printingProcessParameter.Company, commonPrintObject.DocumentNos, commonPrintObject.Layout));
                                            break;
                                        case "PrintSalesLedgerAllocation":
                                            result = await RunOnUIThread(() => PrintSalesLedgerAllocation(printingProcessParameter.Company, commonPrintObject.DocumentNos, commonPrintObject.Layout));
                                            break;
                                        case "PrintSalesOrder":
                                            result = await RunOnUIThread(() => PrintSalesOrder(printingProcessParameter.Company, commonPrintObject.DocumentNos, commonPrintObject.Layout));
                                            break;
                                        case "PrintSalesQuotation":
                                            result = await RunOnUIThread(() => PrintSalesQuotation(printingProcessParameter.Company, commonPrintObject.DocumentNos, commonPrintObject.Layout));
                                            break;
                                        case "PrintSalesReturn":
                                            result = await RunOnUIThread(() => PrintSalesReturn(printingProcessParameter.Company, commonPrintObject.DocumentNos, commonPrintObject.Layout));
                                            break;
                                        case "PrintSLInvoice":
                                            result = await RunOnUIThread(() => PrintSLInvoice(printingProcessParameter.Company, commonPrintObject.DocumentNos, commonPrintObject.Layout));
                                            break;
                                        case "PrintStocks":
                                            result = await RunOnUIThread(() => PrintStocks(printingProcessParameter.Company, commonPrintObject.DocumentNos, commonPrintObject.Layout));
                                            break;
                                        case "PrintSuppliers":
                                            result = await RunOnUIThread(() => PrintSuppliers(printingProcessParameter.Company, commonPrintObject.DocumentNos, commonPrintObject.Layout));
                                            break;
                                        // Invoicing takes no layout and no document list from
                                        // CommonPrintObject. The whole Message is decoded again
                                        // into the invoicing DTO.
                                        case "PrintInvoicing":
                                            {
                                                // The same Message text is read as a second type.
                                                // The fields it shares with CommonPrintObject must
                                                // suit both.
                                                var printDocumentDTO =
                                                    Newtonsoft.Json.JsonConvert.DeserializeObject<PrintDocumentsDTO>(printingProcessParameter.Message);
                                                result = await RunOnUIThread(() => PrintInvoicing(printingProcessParameter.Company, printDocumentDTO));
                                                break;
                                            }
                                        // Stock transfers take their layout from the outer
                                        // parameter's Layout, not from CommonPrintObject.Layout as
                                        // the list-based cases do.
                                        case "PrintStockTransfer":
                                            {
                                                // The criteria object is decoded from the same
                                                // Message and passed whole to the stock-transfer
                                                // API.
                                                var stockTransferPrintingCriteria =
                                                    Newtonsoft.Json.JsonConvert.DeserializeObject<StockTransferPrintingCriteria>(printingProcessParameter.Message);
                                                result = await RunOnUIThread(() => PrintStockTransfers(printingProcessParameter.Company, stockTransferPrintingCriteria, printingProcessParameter.Layout));
                                                break;
                                            }
                                    }
                                else result = true;
                            }
                            catch (Exception ex)
                            {
                                // Invoke hands back the print's own exception under .NET, wrapped
                                // under Mono.
                                logger.Error(ex.Message, ex);
                                // GetBaseException walks InnerException down to the innermost
                                // exception, so the reply carries the root message whichever form
                                // the exception arrives in.
                                error = ex.GetBaseException().Message;
                            }

                            // A reply goes back for every job, failed or not, so the client can always
                            // wait for exactly one reply.
                            await SendMessage(client, Encoding.UTF8.GetBytes(error ?? result.ToString()));

                            // Logged after each reply, including replies that carry an error
                            // message.
                            logger.Info("Print job completed");
                        }
                    }
                }
                else
                {
                    logger.Info("Printing Process No handler on Port " + port);
                }


            }
            catch (Exception ex)
            {
                logger.Error(ex.Message, ex);
            }

            return true;
        }

        /// <summary>
        /// Frame format: the body length as a four-byte integer, then the body. Null when the
        /// client has gone away.
        /// </summary>
        private static async Task<byte[]> ReceiveMessage(Socket client)
        {
            // The header is exactly four bytes. A null result at this point means a clean close
            // between requests.
            var messageBytes = await ReceiveBytes(client, 4);
            if (messageBytes == null)
                return null;

            // BitConverter reads in the machine's byte order; on little-endian hardware, bytes 10
            // 00 00 00 give a body length of 16. SendMessage writes the header with the same call,
            // so replies use the same order.
            var messageLength = BitConverter.ToInt32(messageBytes, 0);

            // The do-while in ReceiveBytes runs at least once, so even a length of zero still
            // issues one receive before returning.
            messageBytes = await ReceiveBytes(client, messageLength);

            return messageBytes;
        }

        /// <summary>
        /// Writes the length as a four-byte integer, then the body.
        /// </summary>
        private static async Task SendMessage(Socket client, byte[] message)
        {
            // Fixed four-byte header to match ReceiveMessage.
            var messageLength = BitConverter.GetBytes(message.Length);

            // The header is sent as its own write before the body. The reader sees them as one
            // byte stream and splits them again by the length.
            await client.SendAsync(new ArraySegment<byte>(messageLength), SocketFlags.None);
            await client.SendAsync(new ArraySegment<byte>(message), SocketFlags.None);
        }

        /// <summary>
        /// Keeps receiving until exactly receiveBytes bytes have arrived, since one receive may
        /// return only part of the data; null when the client closes the connection first.
        /// </summary>
        private static async Task<byte[]> ReceiveBytes(Socket handler, int receiveBytes)
        {
            // Collects each receive's filled bytes in order, so the array returned matches the
            // stream.
            List<byte> result = new List<byte>();

            // Counts the bytes gathered so far. The loop ends once this count reaches
            // receiveBytes.
            int i = 0;
            do
            {
                // Each buffer is sized to the bytes still missing, so a receive can never consume
                // bytes of the next frame. For example, if 10 are wanted and the first receive
                // returns 6, the next buffer holds 4.
                byte[] buffer = new byte[receiveBytes - i];

                var beforerCount = i;
                var afterCount = await handler.ReceiveAsync(new ArraySegment<byte>(buffer), SocketFlags.None);
                // A receive returning 0 means the peer shut down its side. Bytes already gathered
                // are dropped, and the caller treats null as a disconnect.
                if (afterCount == 0)
                    return null;

                i = beforerCount + afterCount;

                // Only the first afterCount bytes of the buffer were written by the receive, so
                // the rest of the buffer is left out.
                result.AddRange(buffer.ToList().Take(afterCount));

            } while (i < receiveBytes);

            return result.ToArray();

        }




        /// <summary>
        /// Runs a print on the form's thread and returns its bool. Each call first waits 100 ms
        /// before the print starts.
        /// </summary>
        private async Task<bool> RunOnUIThread(Func<bool> func)
        {
            await Task.Delay(100);

            // Called from the socket task, this is true once the form's handle exists. Invoke then
            // blocks that task until the delegate has run on the UI thread. If InvokeRequired is
            // false, the delegate runs on the calling thread instead.
            if (this.InvokeRequired)
            {
                // Invoke returns the delegate's result boxed as object, and Convert.ToBoolean
                // turns it back into a bool. An exception thrown by the print propagates out of
                // Invoke to the awaiting caller.
                return Convert.ToBoolean(this.Invoke(new Func<bool>(() => func.Invoke())));
            }
            else
            {
                return func.Invoke();
            }
        }


        /// <summary>
        /// Opens a new Sage session on each call and makes the single company whose name matches
        /// companyName the active company. Each Print method calls this before resolving its API.
        /// </summary>
        private void ConnectToS200(string companyName)
        {
            try
            {
                _application = null;
                _application = new Sage.Accounting.Application();
                _application.Connect();

                // Null on either side compares as an empty string, so a null companyName matches a
                // company whose name is null or empty. The match is exact and case-sensitive. The
                // query is deferred and enumerated again by each Count and by the foreach.
                var companies = _application.Companies.Cast<Sage.Accounting.Company>().Where(company1 => (company1.Name ?? "") == (companyName ?? ""));

                // Exactly one match is required. Two companies with the same name throw this
                // error, and none throws the next one, so the active company is never left
                // ambiguous.
                if (companies.Count() > 1)
                {
                    throw new Exception($"More than 1 Sage company found with the company name '{companyName}'");
                }
                if (companies.Count() == 0)
                {
                    throw new Exception($"No Sage company found with the company name '{companyName}'");
                }

                // By this point the query holds exactly one company. The loop sets it as active,
                // and the break stops after that first match.
                foreach (var company in companies)
                {
                    _application.ActiveCompany = company;
                    logger.Info("Company set:" + company.Name);
                    break;
                }

                var sb = new StringBuilder();
                sb.Append("Successfully logged on to " + _application.ActiveCompany.Name);
            }
            catch (Exception exception)
            {
                // Errors are logged and rethrown, so the job prints nothing and its reply is the error.
                logger.Error(exception.Message, exception);
                throw;
            }
        }

        /// <summary>
        /// Every Print method follows the same steps: get or build the module's container, connect
        /// to the named company, reset the cache, then resolve and call the module API. The API's
        /// bool becomes result and is sent as "True" or "False".
        /// </summary>
        private bool PrintPurchaseOrder(string companyName, List<string> documentNos, string useLayout)
        {
            // The enum value keys the container cache, so each print method uses its own key.
            ModuleTypeEnum currentModuleType = ModuleTypeEnum.PurchaseOrders;
            IContainer container;
            // On a miss, the container is built from the module's bindings and cached. Later
            // purchase-order jobs reuse it without rebuilding.
            if (!_containers.TryGetValue(currentModuleType, out container))
            {
                var builder = new ContainerBuilder();
                builder.RegisterModule(new ObjectBindings<Prilelia.Sage200.PurchaseOrder.Server.PurchaseOrderStandardObjectBindings>());
                container = builder.Build();
                _containers.Add(currentModuleType, container);
            }

            // The connection comes after the container is cached, so a failed connection still
            // leaves the container in place for the next job.
            ConnectToS200(companyName);

            // The module's cache manager is reset after the company is connected and before the
            // API is resolved, on each job.
            container.Resolve<ICacheManager>().Reset();
            var purchaseOrderAPI = container.Resolve<Prilelia.Sage200.Finance.Types.PurchaseOrder.IPurchaseOrderAPI>();
            return purchaseOrderAPI.PrintOrders(documentNos, useLayout);
        }

        /// <summary>
        /// The list in this parameter is CommonPrintObject.DocumentNos. It is passed to
        /// PrintCashBook together with the job's layout.
        /// </summary>
        private bool PrintCBReceipts(string companyName, List<string> banks, string useLayout)
        {
            ModuleTypeEnum currentModuleType = ModuleTypeEnum.CBReceipts;
            IContainer container;
            if (!_containers.TryGetValue(currentModuleType, out container))
            {
                var builder = new ContainerBuilder();
                builder.RegisterModule(new ObjectBindings<Prilelia.Sage200.CBReceipts.Server.CBReceiptsStandardObjectBindings>());
                container = builder.Build();
                _containers.Add(currentModuleType, container);
            }

            ConnectToS200(companyName);

            container.Resolve<ICacheManager>().Reset();
            var cashBookAPI = container.Resolve<Prilelia.Sage200.Finance.Types.CashBook.ICBReceiptsAPI>();
            return cashBookAPI.PrintCashBook(banks, useLayout);
        }

        /// <summary>
        /// Uses the payments bindings under its own CBPayments key. The ICBReceiptsAPI it resolves
        /// therefore comes from the payments container, not the receipts one.
        /// </summary>
        private bool PrintCBPayments(string companyName, List<string> banks, string useLayout)
        {
            ModuleTypeEnum currentModuleType = ModuleTypeEnum.CBPayments;
            IContainer container;
            if (!_containers.TryGetValue(currentModuleType, out container))
            {
                var builder = new ContainerBuilder();
                builder.RegisterModule(new ObjectBindings<Prilelia.Sage200.CBReceipts.Server.CBPaymentsStandardObjectBindings>());
                container = builder.Build();
                _containers.Add(currentModuleType, container);
            }

            ConnectToS200(companyName);

            container.Resolve<ICacheManager>().Reset();
            var cashBookAPI = container.Resolve<Prilelia.Sage200.Finance.Types.CashBook.ICBReceiptsAPI>();
            return cashBookAPI.PrintCashBook(banks, useLayout);
        }

        /// <summary>
        /// Same steps as the other list-based prints, with the customer bindings and
        /// ICustomerAPI.PrintItems.
        /// </summary>
        private bool PrintCustomers(string companyName, List<string> items, string useLayout)
        {
            ModuleTypeEnum currentModuleType = ModuleTypeEnum.Customers;
            IContainer container;
            if (!_containers.TryGetValue(currentModuleType, out container))
            {
                var builder = new ContainerBuilder();
                builder.RegisterModule(new ObjectBindings<Prilelia.Sage200.Customers.Server.StandardObjectBindings>());
                container = builder.Build();
                _containers.Add(currentModuleType, container);
            }

            ConnectToS200(companyName);

            container.Resolve<ICacheManager>().Reset();
            var customerAPI = container.Resolve<Prilelia.Sage200.Finance.Types.SalesLedger.ICustomerAPI>();
            return customerAPI.PrintItems(items, useLayout);
        }

        /// <summary>
        /// The accountNos list is the job's DocumentNos, passed unchanged to the nominal journal
        /// API.
        /// </summary>
        private bool PrintNLJournals(string companyName, List<string> accountNos, string useLayout)
        {
            ModuleTypeEnum currentModuleType = ModuleTypeEnum.NLJournal;
            IContainer container;
            if (!_containers.TryGetValue(currentModuleType, out container))
            {
                var builder = new ContainerBuilder();
                builder.RegisterModule(new ObjectBindings<Prilelia.Sage200.NLJournals.Server.StandardObjectBindings>());
                container = builder.Build();
                _containers.Add(currentModuleType, container);
            }

            ConnectToS200(companyName);

            container.Resolve<ICacheManager>().Reset();
            var nlJournalAPI = container.Resolve<Prilelia.Sage200.Finance.Types.NominalLedger.INLJournalAPI>();
            return nlJournalAPI.PrintItems(accountNos, useLayout);
        }

        /// <summary>
        /// Takes the decoded invoicing DTO instead of a list and a layout. PrintDocument receives
        /// it as it is, including null if Message decoded to null.
        /// </summary>
        private bool PrintInvoicing(string companyName, PrintDocumentsDTO documents)
        {
            ModuleTypeEnum currentModuleType = ModuleTypeEnum.Invoicing;
            IContainer container;
            if (!_containers.TryGetValue(currentModuleType, out container))
            {
                var builder = new ContainerBuilder();
                builder.RegisterModule(new ObjectBindings<Prilelia.Sage200.Invoicing.Server.InvoicingStandardObjectBindings>());
                container = builder.Build();
                _containers.Add(currentModuleType, container);
            }

            ConnectToS200(companyName);

            container.Resolve<ICacheManager>().Reset();
            var invoicingAPI = container.Resolve<Prilelia.Sage200.Finance.Types.IInvoicingAPI>();
            return invoicingAPI.PrintDocument(documents);
        }

        /// <summary>
        /// Purchase ledger invoices follow the shared steps with their own bindings and
        /// IPLInvoiceAPI.
        /// </summary>
        private bool PrintPLInvoice(string companyName, List<string> items, string useLayout)
        {
            ModuleTypeEnum currentModuleType = ModuleTypeEnum.PLInvoice;
            IContainer container;
            if (!_containers.TryGetValue(currentModuleType, out container))
            {
                var builder = new ContainerBuilder();
                builder.RegisterModule(new ObjectBindings<Prilelia.Sage200.PLInvoice.Server.StandardObjectBindings>());
                container = builder.Build();
                _containers.Add(currentModuleType, container);
            }

            ConnectToS200(companyName);

            container.Resolve<ICacheManager>().Reset();
            var plInvoiceAPI = container.Resolve<Prilelia.Sage200.Finance.Types.IPLInvoiceAPI>();
            return plInvoiceAPI.PrintItems(items, useLayout);
        }

        /// <summary>
        /// Sales ledger invoices resolve ISalesInvoiceAPI from the SLInvoices bindings and print
        /// the listed items.
        /// </summary>
        private bool PrintSLInvoice(string companyName, List<string> items, string useLayout)
        {
            ModuleTypeEnum currentModuleType = ModuleTypeEnum.SLInvoice;
            IContainer container;
            if (!_containers.TryGetValue(currentModuleType, out container))
            {
                var builder = new ContainerBuilder();
                builder.RegisterModule(new ObjectBindings<Prilelia.Sage200.SLInvoices.Server.StandardObjectBindings>());
                container = builder.Build();
                _containers.Add(currentModuleType, container);
            }

            ConnectToS200(companyName);

            container.Resolve<ICacheManager>().Reset();
            var slInvoiceAPI = container.Resolve<Prilelia.Sage200.Finance.Types.ISalesInvoiceAPI>();
            return slInvoiceAPI.PrintItems(items, useLayout);
        }

        /// <summary>
        /// The bankCodes parameter receives the job's DocumentNos list, whatever the codes in it
        /// refer to.
        /// </summary>
        private bool PrintPriceBands(string companyName, List<string> bankCodes, string useLayout)
        {
            ModuleTypeEnum currentModuleType = ModuleTypeEnum.PriceBands;
            IContainer container;
            if (!_containers.TryGetValue(currentModuleType, out container))
            {
                var builder = new ContainerBuilder();
                builder.RegisterModule(new ObjectBindings<Prilelia.Sage200.PriceBands.Server.StandardPriceBandsObjectBindings>());
                container = builder.Build();
                _containers.Add(currentModuleType, container);
            }

            ConnectToS200(companyName);

            container.Resolve<ICacheManager>().Reset();
            var priceBandsAPI = container.Resolve<Prilelia.Sage200.Finance.Types.PriceBands.IPriceBandsAPI>();
            return priceBandsAPI.Print(bankCodes, useLayout);
        }

        /// <summary>
        /// Its own PurchaseLedgerAllocation key keeps this container apart from the sales-ledger
        /// allocation one.
        /// </summary>
        private bool PrintPurchaseLedgerAllocation(string companyName, List<string> bankCodes, string useLayout)
        {
            ModuleTypeEnum currentModuleType = ModuleTypeEnum.PurchaseLedgerAllocation;
            IContainer container;
            if (!_containers.TryGetValue(currentModuleType, out container))
            {
                var builder = new ContainerBuilder();
                builder.RegisterModule(new ObjectBindings<Prilelia.Sage200.PurchaseLedgerAllocation.Server.StandardObjectBindings>());
                container = builder.Build();
                _containers.Add(currentModuleType, container);
            }

            ConnectToS200(companyName);

            container.Resolve<ICacheManager>().Reset();
            var purchaseLedgerAllocationAPI = container.Resolve<Prilelia.Sage200.Finance.Types.PurchaseLedger.Allocation.IPurchaseLedgerAllocationAPI>();
            return purchaseLedgerAllocationAPI.Print(bankCodes, useLayout);
        }

        /// <summary>
        /// Mirrors the purchase-ledger allocation print with the sales-ledger allocation bindings
        /// and API.
        /// </summary>
        private bool PrintSalesLedgerAllocation(string companyName, List<string> bankCodes, string useLayout)
        {
            ModuleTypeEnum currentModuleType = ModuleTypeEnum.SalesLedgerAllocation;
            IContainer container;
            if (!_containers.TryGetValue(currentModuleType, out container))
            {
                var builder = new ContainerBuilder();
                builder.RegisterModule(new ObjectBindings<Prilelia.Sage200.SalesLedgerAllocation.Server.SalesLedgerAllocationStandardObjectBindings>());
                container = builder.Build();
                _containers.Add(currentModuleType, container);
            }

            ConnectToS200(companyName);

            container.Resolve<ICacheManager>().Reset();
            var salesLedgerAllocationAPI = container.Resolve<Prilelia.Sage200.Finance.Types.SalesLedger.Allocation.ISalesLedgerAllocationAPI>();
            return salesLedgerAllocationAPI.Print(bankCodes, useLayout);
        }

        /// <summary>
        /// The bindings come from the purchase order server namespace, but the container is cached
        /// under its own PurchaseReturns key, apart from purchase orders.
        /// </summary>
        private bool PrintPurchaseReturn(string companyName, List<string> documentNos, string useLayout)
        {
            ModuleTypeEnum currentModuleType = ModuleTypeEnum.PurchaseReturns;
            IContainer container;
            if (!_containers.TryGetValue(currentModuleType, out container))
            {
                var builder = new ContainerBuilder();
                builder.RegisterModule(new ObjectBindings<Prilelia.Sage200.PurchaseOrder.Server.PurchaseReturnsStandardObjectBindings>());
                container = builder.Build();
                _containers.Add(currentModuleType, container);
            }

            ConnectToS200(companyName);

            container.Resolve<ICacheManager>().Reset();
            var purchaseReturnsAPI = container.Resolve<Prilelia.Sage200.Finance.Types.IPurchaseReturnsAPI>();
            return purchaseReturnsAPI.PrintOrders(documentNos, useLayout);
        }

        /// <summary>
        /// Sales orders, quotations and returns all use bindings from the sales order server
        /// namespace, each in a separate container.
        /// </summary>
        private bool PrintSalesOrder(string companyName, List<string> documentNos, string useLayout)
        {
            ModuleTypeEnum currentModuleType = ModuleTypeEnum.SalesOrder;
            IContainer container;
            if (!_containers.TryGetValue(currentModuleType, out container))
            {
                var builder = new ContainerBuilder();
                builder.RegisterModule(new ObjectBindings<Prilelia.Sage200.SalesOrder.Server.SalesOrderStandardObjectBindings>());
                container = builder.Build();
                _containers.Add(currentModuleType, container);
            }

            ConnectToS200(companyName);

            container.Resolve<ICacheManager>().Reset();
            var salesOrder = container.Resolve<Prilelia.Sage200.Finance.Types.SalesOrder.ISalesOrderAPI>();
            return salesOrder.PrintItems(documentNos, useLayout);
        }

        /// <summary>
        /// Quotations use their own bindings and ISalesQuotationAPI, cached under the
        /// SalesQuotation key.
        /// </summary>
        private bool PrintSalesQuotation(string companyName, List<string> documentNos, string useLayout)
        {
            ModuleTypeEnum currentModuleType = ModuleTypeEnum.SalesQuotation;
            IContainer container;
            if (!_containers.TryGetValue(currentModuleType, out container))
            {
                var builder = new ContainerBuilder();
                builder.RegisterModule(new ObjectBindings<Prilelia.Sage200.SalesOrder.Server.SalesQuotationStandardObjectBindings>());
                container = builder.Build();
                _containers.Add(currentModuleType, container);
            }

            ConnectToS200(companyName);

            container.Resolve<ICacheManager>().Reset();
            var salesQuotationAPI = container.Resolve<Prilelia.Sage200.Finance.Types.ISalesQuotationAPI>();
            return salesQuotationAPI.PrintItems(documentNos, useLayout);
        }

        /// <summary>
        /// Returns use the ReturnStandardObjectBindings module and print through
        /// ISalesReturnsAPI.PrintItems.
        /// </summary>
        private bool PrintSalesReturn(string companyName, List<string> documentNos, string useLayout)
        {
            ModuleTypeEnum currentModuleType = ModuleTypeEnum.SalesReturns;

            IContainer container;
            if (!_containers.TryGetValue(currentModuleType, out container))
            {
                var builder = new ContainerBuilder();
                builder.RegisterModule(new ObjectBindings<Prilelia.Sage200.SalesOrder.Server.ReturnStandardObjectBindings>());
                container = builder.Build();
                _containers.Add(currentModuleType, container);
            }

            ConnectToS200(companyName);

            container.Resolve<ICacheManager>().Reset();
            var salesReturnsAPI = container.Resolve<Prilelia.Sage200.Finance.Types.ISalesReturnsAPI>();
            return salesReturnsAPI.PrintItems(documentNos, useLayout);
        }



        /// <summary>
        /// Stock items follow the shared steps with the stock bindings and IStockAPI.
        /// </summary>
        private bool PrintStocks(string companyName, List<string> items, string useLayout)
        {
            ModuleTypeEnum currentModuleType = ModuleTypeEnum.Stocks;
            IContainer container;
            if (!_containers.TryGetValue(currentModuleType, out container))
            {
                var builder = new ContainerBuilder();
                builder.RegisterModule(new ObjectBindings<Prilelia.Sage200.Stock.Server.StandardObjectBindings>());
                container = builder.Build();
                _containers.Add(currentModuleType, container);
            }

            ConnectToS200(companyName);

            container.Resolve<ICacheManager>().Reset();
            var stockAPI = container.Resolve<Prilelia.Sage200.Finance.Types.IStockAPI>();
            return stockAPI.PrintItems(items, useLayout);
        }

        /// <summary>
        /// Receives a criteria object in place of a list. useLayout here is the outer parameter's
        /// Layout passed in by SocketServer.
        /// </summary>
        private bool PrintStockTransfers(string companyName, StockTransferPrintingCriteria printingCriteria, string useLayout)
        {
            ModuleTypeEnum currentModuleType = ModuleTypeEnum.StockTransfers;
            IContainer container;
            if (!_containers.TryGetValue(currentModuleType, out container))
            {
                var builder = new ContainerBuilder();
                builder.RegisterModule(new ObjectBindings<Prilelia.Sage200.StockTransfers.Server.StockTransfersStandardObjectBindings>());
                container = builder.Build();
                _containers.Add(currentModuleType, container);
            }

            ConnectToS200(companyName);

            container.Resolve<ICacheManager>().Reset();
            var stockTransfersAPI = container.Resolve<Prilelia.Sage200.Finance.Types.IStockTransfersAPI>();
            return stockTransfersAPI.PrintItems(printingCriteria, useLayout);
        }

        /// <summary>
        /// Suppliers resolve ISupplierAPI from the supplier bindings, and the listed items are
        /// printed with the job's layout.
        /// </summary>
        private bool PrintSuppliers(string companyName, List<string> items, string useLayout)
        {
            ModuleTypeEnum currentModuleType = ModuleTypeEnum.Suppliers;
            IContainer container;
            if (!_containers.TryGetValue(currentModuleType, out container))
            {
                var builder = new ContainerBuilder();
                builder.RegisterModule(new ObjectBindings<Prilelia.Sage200.Supplier.Server.StandardObjectBindings>());
                container = builder.Build();
                _containers.Add(currentModuleType, container);
            }

            ConnectToS200(companyName);

            container.Resolve<ICacheManager>().Reset();
            var stockAPI = container.Resolve<Prilelia.Sage200.Finance.Types.ISupplierAPI>();
            return stockAPI.PrintItems(items, useLayout);
        }

        /// <summary>
        /// With disposing true, this disposes the designer's components container; base.Dispose
        /// then releases the window itself.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(800, 450);
            this.Text = "Form1";
        }

        #endregion

    }
}
