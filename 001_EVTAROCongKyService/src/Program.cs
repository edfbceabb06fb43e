/*
 * Runs the signing service as a Windows Forms application: once the window is shown it loads the
 * user's certificates, asks for the signing certificate and hosts a single CKSService over
 * BasicHttpBinding. Each service call is sent onto the UI thread by UiThreadInvoker, and a
 * one-second Forms timer on that same thread signs the PDFs queued in Common.listPDF, so service
 * calls and PDF signing take turns on one thread. The host is closed once the message loop ends.
 */
using System;
using System.Configuration;
using System.IO;
using System.Security.Cryptography.X509Certificates;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.ServiceModel.Description;
using System.ServiceModel.Dispatcher;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using EVTARO.CKSServiceInterface;
using PdfSharp.Pdf;
using PdfSharp.Pdf.IO;
using PdfSharp.Pdf.Signatures;

namespace EVTARO.CongKyService
{
    public static class Program
    {
        /// <summary>
        /// The main window: the log, the certificate picked from the store, and the service at the
        /// address of the config file.
        /// </summary>
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Form form = new Form();
            form.Text = "EVTARO CongKyService";
            form.Width = 700;
            Common.objText = new TextBox();
            Common.objText.Multiline = true;
            Common.objText.ReadOnly = true;
            Common.objText.ScrollBars = ScrollBars.Vertical;
            Common.objText.Dock = DockStyle.Fill;
            form.Controls.Add(Common.objText);
            // The Shown handler assigns host so that Main can close it after Application.Run
            // returns; it stays null if Start never ran.
            ServiceHost host = null;
            // Shown fires inside the message loop, so form.Handle exists to own the certificate
            // dialog and SynchronizationContext.Current is the Forms context that Start captures.
            form.Shown += delegate
            {
                X509Store store = new X509Store(StoreName.My, StoreLocation.CurrentUser);
                store.Open(OpenFlags.ReadOnly);
                foreach (X509Certificate2 cert in store.Certificates)
                    Common.listCer[cert.Subject] = cert;
                store.Close();
                // Common.Cert can be null when no certificate is chosen; the status line below
                // allows for that.
                Common.Cert = GarbeVik.clsSign.GetCertificate(form.Handle, "Danh sách chứng thư số", "Chọn chứng thư số để ký");
                CKSService service = new CKSService();
                ClientConnect client = new ClientConnect();
                // AppSettings gives null for a missing key.
                client.NameClient = ConfigurationManager.AppSettings["NameClient"];
                service.SetCurrentClient(client);
                string address = ConfigurationManager.AppSettings["Address"];
                host = Start(service, address);
                Common.objText.Text = "Chứng thư số: " + (Common.Cert == null ? "" : Common.Cert.Subject) + Environment.NewLine + "Địa chỉ: " + address;
            };
            Application.Run(form);
            if (host != null) host.Close();
        }

        /// <summary>
        /// Hosts the one service instance at address and starts the timer that signs the queued
        /// PDF files. Called on the UI thread, so that the calls run there.
        /// </summary>
        public static ServiceHost Start(CKSService service, string address)
        {
            // A host built around an existing instance needs InstanceContextMode.Single, hence the
            // change to the ServiceBehaviorAttribute that ServiceHost adds to every description.
            ServiceHost host = new ServiceHost(service, new Uri(address));
            host.Description.Behaviors.Find<ServiceBehaviorAttribute>().InstanceContextMode = InstanceContextMode.Single;
            BasicHttpBinding binding = new BasicHttpBinding();
            // Raised limits let large files, which are sent as base64 byte arrays, pass the
            // binding.
            binding.MaxReceivedMessageSize = int.MaxValue;
            binding.ReaderQuotas = XmlDictionaryReaderQuotas.Max;
            ServiceEndpoint endpoint = host.AddServiceEndpoint(typeof(ICKSService), binding, "");
            // The captured context belongs to the calling thread, so Start has to run on a thread
            // with a Forms message loop, as Main and the test fixture both do.
            foreach (OperationDescription operation in endpoint.Contract.Operations)
                operation.Behaviors.Add(new UiThreadInvoker(SynchronizationContext.Current, null));
            host.Open();
            // A Forms timer ticks on the UI thread, so SignPDFs never runs at the same time as a
            // service call.
            System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer();
            timer.Interval = 1000;
            timer.Tick += delegate { SignPDFs(); };
            timer.Start();
            return host;
        }

        /// <summary>
        /// Signs each waiting PDF of Common.listPDF with Common.Cert (an invisible signature).
        /// </summary>
        static void SignPDFs()
        {
            // Iterating over a copy keeps the loop valid if listPDF is changed while an entry is
            // being signed.
            foreach (clsPDFSign pdfSign in Common.listPDF.ToArray())
            {
                // Processed entries, successful or not, stay in the list until they are fetched
                // and are skipped here.
                if (pdfSign.isSigned) continue;
                try
                {
                    PdfDocument document = PdfReader.Open(new MemoryStream(pdfSign.data), PdfDocumentOpenMode.Modify);
                    // Signs with SHA-256 and default options, which place no visible signature on
                    // a page.
                    DigitalSignatureHandler.ForDocument(document, new PdfSharpDefaultSigner(Common.Cert, PdfMessageDigestType.SHA256, null), new DigitalSignatureOptions());
                    MemoryStream signed = new MemoryStream();
                    document.Save(signed);
                    // The signed bytes replace the original ones, so a later fetch returns the
                    // signed file.
                    pdfSign.data = signed.ToArray();
                    pdfSign.isSuccess = true;
                }
                catch (Exception ex)
                {
                    pdfSign.commentFail = ex.Message;
                }
                // Set after failures too, so a file that cannot be signed is reported once instead
                // of being retried on every tick.
                pdfSign.isSigned = true;
            }
        }
    }

    /// <summary>
    /// Runs each call of the service on the UI thread, whose synchronization context it is given,
    /// as UseSynchronizationContext does on Windows (Mono's WCF runs calls on its own threads).
    /// </summary>
    class UiThreadInvoker : IOperationBehavior, IOperationInvoker
    {
        SynchronizationContext context;
        IOperationInvoker invoker;

        public UiThreadInvoker(SynchronizationContext context, IOperationInvoker invoker)
        {
            this.context = context;
            this.invoker = invoker;
        }

        public void ApplyDispatchBehavior(OperationDescription operationDescription, DispatchOperation dispatchOperation)
        {
            // The instance added in Start has no inner invoker and serves only as the behavior;
            // here it creates, for each operation, a wrapper around the invoker WCF supplies.
            dispatchOperation.Invoker = new UiThreadInvoker(context, dispatchOperation.Invoker);
        }

        public object Invoke(object instance, object[] inputs, out object[] outputs)
        {
            object result = null;
            object[] outs = null;
            // Send blocks the WCF thread until the UI thread has run the call, so results and out
            // values are ready when it returns.
            context.Send(delegate { result = invoker.Invoke(instance, inputs, out outs); }, null);
            outputs = outs;
            return result;
        }

        public object[] AllocateInputs() { return invoker.AllocateInputs(); }
        /// <summary>
        /// True makes WCF use Invoke only, so InvokeBegin and InvokeEnd are never reached.
        /// </summary>
        public bool IsSynchronous { get { return true; } }
        public IAsyncResult InvokeBegin(object instance, object[] inputs, AsyncCallback callback, object state) { throw new NotSupportedException(); }
        public object InvokeEnd(object instance, out object[] outputs, IAsyncResult result) { throw new NotSupportedException(); }
        public void Validate(OperationDescription operationDescription) { }
        public void AddBindingParameters(OperationDescription operationDescription, BindingParameterCollection bindingParameters) { }
        public void ApplyClientBehavior(OperationDescription operationDescription, ClientOperation clientOperation) { }
    }
}
