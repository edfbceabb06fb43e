/*
 * Sets up the shared service and its HTTP client for the tests, on a free loopback port. The
 * constructor starts a dedicated STA thread with a message loop, waits for that thread's Load
 * handler to host the service, and only then builds the client channel. OnUi and Dispose run their
 * work on that same thread through the window.
 */
using System;
using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography.X509Certificates;
using System.ServiceModel;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using EVTARO.CKSServiceInterface;
using EVTARO.CongKyService;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// The program's state as its main window sets it, with the test certificate in place of the
/// picked one, and the service hosted by Program.Start on a UI thread with a message loop; Client
/// calls it over BasicHttpBinding.
/// </summary>
public class ServiceFixture : IDisposable
{
    public const string NameClient = "Khách hàng thử";
    public readonly X509Certificate2 Cert;
    public readonly ICKSService Client;
    public Form Window;
    public Thread UiThread;
    ServiceHost host;

    public ServiceFixture()
    {
        X509Store store = new X509Store(StoreName.My, StoreLocation.CurrentUser);
        store.Open(OpenFlags.ReadOnly);
        // Indexing the first match throws if the test certificate is missing from the user's
        // store.
        Cert = store.Certificates.Find(X509FindType.FindBySubjectName, "GarbeVik Test", false)[0];
        store.Close();
        // Port 0 makes the system choose a free port; the listener is stopped again so that the
        // host can bind that port.
        TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        string address = "http://localhost:" + ((IPEndPoint)listener.LocalEndpoint).Port + "/CKSService";
        listener.Stop();

        ManualResetEvent ready = new ManualResetEvent(false);
        UiThread = new Thread(() =>
        {
            Window = new Form();
            Common.objText = new TextBox();
            Window.Controls.Add(Common.objText);
            // Load runs inside Application.Run, so Program.Start captures the Forms
            // synchronization context there.
            Window.Load += delegate
            {
                Common.Cert = Cert;
                Common.listCer[Cert.Subject] = Cert;
                CKSService service = new CKSService();
                service.SetCurrentClient(new ClientConnect { NameClient = NameClient });
                host = Program.Start(service, address);
                ready.Set();
            };
            Application.Run(Window);
        });
        // Windows Forms needs a single-threaded apartment, set before the thread starts.
        UiThread.SetApartmentState(ApartmentState.STA);
        UiThread.Start();
        // Blocks until the host is open, so no test calls the service before it listens.
        ready.WaitOne();
        BasicHttpBinding binding = new BasicHttpBinding { MaxReceivedMessageSize = int.MaxValue, ReaderQuotas = XmlDictionaryReaderQuotas.Max };
        Client = new ChannelFactory<ICKSService>(binding, address).CreateChannel();
    }

    public T OnUi<T>(Func<T> f)
    {
        // Window.Invoke runs f on the UI thread and returns its boxed result, cast back here.
        return (T)Window.Invoke(f);
    }

    public void Dispose()
    {
        // Closing the only window ends Application.Run on the UI thread, which lets Join return.
        Window.Invoke(new Action(() => { host.Close(); Window.Close(); }));
        UiThread.Join();
    }
}
