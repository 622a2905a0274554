// STAND-IN for the SOAP update service that PPC-6800 Hacks asks (001_ppc6800hacks/src/com/welrirel/www/
// Updates.vb: operations PPC6800Hacks and ThreaderWM6Pro, document/literal, namespace http://tempuri.org/,
// at its default endpoint). Each operation compares the version asked about with the latest version of
// that product listed in data/updates.txt and answers "Current Version" or the newer version.
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Xml.Linq;

namespace Stubs.Server
{
    public class Ppc6800UpdatesService : IService
    {
        const string Host = "www.welrirel.example", EndpointPath = "/ppc/updates.asmx";
        static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/", Tns = "http://tempuri.org/";

        public bool Handle(HttpListenerContext c)
        {
            if (c.Request.Url.Host != Host || c.Request.Url.AbsolutePath != EndpointPath) return false;
            var call = XDocument.Parse(StubServer.ReadBody(c.Request)).Descendants(Soap + "Body").Elements().First();
            string op = call.Name.LocalName, asked = (string)call.Element(Tns + "version") ?? "";
            string latest = Latest(op);
            StubServer.Log("updates: " + op + " asked " + asked + ", latest " + latest);
            if (latest == null)
            {
                Reply(c, 500, new XElement(Soap + "Fault", new XElement("faultcode", "soap:Client"),
                    new XElement("faultstring", "Unknown operation " + op)));
                return true;
            }
            string answer = Compare(asked, latest) >= 0 ? "Current Version" : latest;
            Reply(c, 200, new XElement(Tns + (op + "Response"), new XElement(Tns + (op + "Result"), answer)));
            return true;
        }

        /// <summary>The latest version listed for the operation ("name=version" lines, # comments), or null.</summary>
        static string Latest(string op)
        {
            return File.ReadAllLines(Path.Combine(StubServer.DataDirectory, "updates.txt"))
                .Select(l => l.Split('=')).Where(p => p.Length == 2 && !p[0].StartsWith("#") && p[0].Trim() == op)
                .Select(p => p[1].Trim()).FirstOrDefault();
        }

        /// <summary>Versions compare as decimal numbers ("1.05" &lt; "1.1").</summary>
        static int Compare(string a, string b)
        {
            return decimal.Parse(a, CultureInfo.InvariantCulture).CompareTo(decimal.Parse(b, CultureInfo.InvariantCulture));
        }

        static void Reply(HttpListenerContext c, int status, XElement body)
        {
            var doc = new XDocument(new XElement(Soap + "Envelope", new XAttribute(XNamespace.Xmlns + "soap", Soap),
                new XElement(Soap + "Body", body)));
            StubServer.Reply(c, status, "text/xml; charset=utf-8", doc.ToString(SaveOptions.DisableFormatting));
        }
    }
}
