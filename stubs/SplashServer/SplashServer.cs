// STAND-IN: the vendor's web services that Splash calls (Server.vb: ResourceService and LicenceService,
// SOAP 1.1) can't be reached. This small server answers the same operations on a loopback address:
//   Resources.asmx       GetAvailablePackages returns the package list kept in <folder>/packages.xml
//                        (the XML of a List(Of WorksheetList)); GetPackageChunk returns bytes of
//                        <folder>/<name>.<extension>.
//   licenceservice.asmx  always refuses: Initialise allows no key, GetAll lists nothing, Store refuses.
// Start:  mono SplashServer.exe <folder> [prefix]   (prefix default http://127.0.0.1:8731/)
// and point Splash at it with TechURL = <prefix>tech/ (customize.xml beside Splash.exe, or the
// registry value TechURL under HKCU\Software\Splash!).
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using System.Xml.Linq;

namespace SplashServer
{
    public class SplashServer : IDisposable
    {
        static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/";
        const string ResourcesNamespace = "http://galbedex.com/";
        const string ResourcesDataNamespace = "http://vendor.example/";
        const string LicenceNamespace = "http://com.galbedex/";
        const string LicenceDataNamespace = "http://services.vendor.example/";
        public const string Refusal = "Refused: this licence server accepts no licences";

        readonly HttpListener m_listener = new HttpListener();
        readonly string m_folder;
        Thread m_thread;

        public SplashServer(string folder, string prefix)
        {
            m_folder = Path.GetFullPath(folder);
            m_listener.Prefixes.Add(prefix);
        }

        public void Start()
        {
            m_listener.Start();
            m_thread = new Thread(Listen) { IsBackground = true };
            m_thread.Start();
        }

        public void Dispose()
        {
            m_listener.Close();
        }

        static void Main(string[] args)
        {
            if (args.Length < 1) { Console.Error.WriteLine("usage: SplashServer <folder> [prefix]"); return; }
            using (var server = new SplashServer(args[0], args.Length > 1 ? args[1] : "http://127.0.0.1:8731/"))
            {
                server.Start();
                Console.WriteLine("Serving " + args[0] + "; press Enter to stop");
                Console.ReadLine();
            }
        }

        void Listen()
        {
            while (m_listener.IsListening)
            {
                HttpListenerContext context;
                try { context = m_listener.GetContext(); }
                catch (Exception) { return; }
                try { Answer(context); }
                catch (Exception ex) { Reply(context, 500, Fault(ex.Message)); }
            }
        }

        void Answer(HttpListenerContext context)
        {
            XDocument request;
            using (var reader = new StreamReader(context.Request.InputStream, Encoding.UTF8))
                request = XDocument.Parse(reader.ReadToEnd());
            XElement operation = request.Root.Element(Soap + "Body").Elements().First();
            string path = context.Request.Url.AbsolutePath.ToLowerInvariant();
            XElement result;
            if (path.EndsWith("/resources.asmx"))
                result = Resources(operation);
            else if (path.EndsWith("/licenceservice.asmx"))
                result = Licences(operation);
            else
                throw new InvalidOperationException("No service at " + path);
            Reply(context, 200, new XElement(Soap + "Envelope", new XElement(Soap + "Body", result)));
        }

        static string Value(XElement operation, string name)
        {
            XElement element = operation.Elements().FirstOrDefault(x => x.Name.LocalName == name);
            if (element == null) throw new InvalidOperationException("Missing " + name);
            return element.Value;
        }

        XElement Resources(XElement operation)
        {
            XNamespace ns = ResourcesNamespace, data = ResourcesDataNamespace;
            switch (operation.Name.LocalName)
            {
                case "GetAvailablePackages":
                    string list = Path.Combine(m_folder, "packages.xml");
                    string xml = File.Exists(list) ? File.ReadAllText(list) : "<?xml version=\"1.0\"?><ArrayOfWorksheetList />";
                    return new XElement(ns + "GetAvailablePackagesResponse", new XElement(data + "GetAvailablePackagesResult", xml));
                case "GetPackageChunk":
                    string name = Value(operation, "strFilename") + "." + Value(operation, "strExtension");
                    if (name != Path.GetFileName(name)) throw new InvalidOperationException("Invalid file name " + name);
                    int start = int.Parse(Value(operation, "intStart"));
                    int length = int.Parse(Value(operation, "intLength"));
                    byte[] chunk;
                    using (var stream = File.OpenRead(Path.Combine(m_folder, name)))
                    {
                        stream.Position = start;
                        chunk = new byte[Math.Max(0, Math.Min(length, stream.Length - start))];
                        int done = 0;
                        while (done < chunk.Length) done += stream.Read(chunk, done, chunk.Length - done);
                    }
                    return new XElement(ns + "GetPackageChunkResponse", new XElement(data + "GetPackageChunkResult", Convert.ToBase64String(chunk)));
                default:
                    throw new InvalidOperationException("Unknown operation " + operation.Name.LocalName);
            }
        }

        static XElement Licences(XElement operation)
        {
            XNamespace ns = LicenceNamespace, data = LicenceDataNamespace;
            string name = operation.Name.LocalName;
            string answer;
            switch (name)
            {
                case "Initialise": answer = ""; break;      // no private key may be used
                case "GetAll": answer = ""; break;
                case "Store": answer = Refusal; break;
                default: throw new InvalidOperationException("Unknown operation " + name);
            }
            return new XElement(ns + (name + "Response"), new XElement(data + (name + "Result"), answer));
        }

        static XElement Fault(string message)
        {
            return new XElement(Soap + "Envelope", new XElement(Soap + "Body",
                new XElement(Soap + "Fault", new XElement("faultcode", "soap:Server"), new XElement("faultstring", message))));
        }

        static void Reply(HttpListenerContext context, int status, XElement envelope)
        {
            byte[] body = Encoding.UTF8.GetBytes(envelope.ToString(SaveOptions.DisableFormatting));
            context.Response.StatusCode = status;
            context.Response.ContentType = "text/xml; charset=utf-8";
            context.Response.ContentLength64 = body.Length;
            context.Response.OutputStream.Write(body, 0, body.Length);
            context.Response.Close();
        }
    }
}
