/*
 * Starts the web service through run.sh on a fixed loopback port, waits until its WSDL answers,
 * and lets xUnit tests post SOAP 1.1 calls to it. ServiceTests takes HostedService as a class
 * fixture, so xUnit starts the host before the class's first test and disposes it after the last,
 * which stops nginx through its pid file. Call returns the body of error responses as well, so the
 * tests assert on fault and message text.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Text;
using System.Threading;
using Xunit;

namespace LorvavexGuarDataWS.Tests
{
    /// <summary>The service as run.sh guardataws hosts it (mono-fastcgi-server4 behind nginx), on a loopback port of its own.</summary>
    public sealed class HostedService : IDisposable
    {
        public const int Port = 8190;
        public readonly string Url = $"http://127.0.0.1:{Port}/GuarDataService.asmx";
        private readonly Process host;
        private readonly string nginxPid;

        public HostedService()
        {
            string root = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(root, "run.sh"))) root = Path.GetDirectoryName(root.TrimEnd('/'));
            // Pid file of the nginx started by run.sh; Dispose reads it to stop the service.
            nginxPid = Path.Combine(root, "006_LorvavexGuarDataWS", "src", "bin", "site", "run", "nginx.pid");
            // The process handle is the outer bash, and the script's output is discarded, so a
            // failed start shows only as the timeout below.
            host = Process.Start(new ProcessStartInfo("bash", $"-c \"bash run.sh guardataws {Port} > /dev/null 2>&1\"") { WorkingDirectory = root, UseShellExecute = false });
            // The WSDL request is the readiness probe: up to 120 tries one second apart, roughly
            // two minutes, before giving up.
            for (int i = 0; i < 120; i++)
            {
                try
                {
                    using (var client = new WebClient()) client.DownloadString(Url + "?WSDL");
                    return;
                }
                catch (WebException)
                {
                    Thread.Sleep(1000);
                }
            }
            throw new TimeoutException("El servicio no respondió.");
        }

        /// <summary>Posts a SOAP 1.1 call with the AuthSoapHd header (none when userName is null); returns the response text.</summary>
        public string Call(string method, string body, string userName, string password)
        {
            // Credentials are inserted without XML escaping, so they must not contain markup
            // characters; a null userName drops the whole header.
            string header = userName == null ? "" :
                $"<soap:Header><AuthSoapHd xmlns=\"http://tempuri.org/\"><UserName>{userName}</UserName><Password>{password}</Password></AuthSoapHd></soap:Header>";
            string envelope = "<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">" +
                $"{header}<soap:Body><{method} xmlns=\"http://tempuri.org/\">{body}</{method}></soap:Body></soap:Envelope>";
            using (var client = new WebClient { Encoding = Encoding.UTF8 })
            {
                client.Headers[HttpRequestHeader.ContentType] = "text/xml; charset=utf-8";
                client.Headers["SOAPAction"] = $"\"http://tempuri.org/{method}\"";
                try
                {
                    return client.UploadString(Url, envelope);
                }
                catch (WebException ex) when (ex.Response != null)
                {
                    using (var reader = new StreamReader(ex.Response.GetResponseStream())) return reader.ReadToEnd();
                }
            }
        }

        /// <summary>Stops nginx; run.sh then stops the FastCGI server as it ends.</summary>
        public void Dispose()
        {
            // Throws if nginx never wrote its pid file.
            Process.Start("kill", $"-TERM {File.ReadAllText(nginxPid).Trim()}").WaitForExit();
            // Waits at most ten seconds and leaves the script running if it has not ended.
            host.WaitForExit(10000);
        }
    }

    public class ServiceTests : IClassFixture<HostedService>
    {
        private const string User = "guardata", Password = "guardata-local";
        private readonly HostedService service;

        public ServiceTests(HostedService service) { this.service = service; }

        /// <summary>
        /// Password is always the right one, so only user varies authentication.
        /// </summary>
        private string SetCFDI(string rfc, string xml, string user = User) =>
            service.Call("SetCFDI", $"<rfcEmpresa>{rfc}</rfcEmpresa><xml>{xml}</xml><status>true</status><uuid>40404040-FFFF-4FFF-8FFF-000000000006</uuid>", user, Password);

        [Fact]
        public void TestConnectionChecksTheHeaderAgainstWebConfig()
        {
            Assert.Contains("<HasError>false</HasError><Message>Conexión exitosa.</Message>", service.Call("TestConnection", "", User, Password));
            // Both a wrong password and a missing header are rejected.
            Assert.Contains("<HasError>true</HasError><Message>Usuario y/o contraseña inválidos</Message>", service.Call("TestConnection", "", User, "otra"));
            Assert.Contains("Usuario y/o contraseña inválidos", service.Call("TestConnection", "", null, null));
            Assert.Contains("name=\"AuthSoapHd\"", new WebClient().DownloadString(service.Url + "?WSDL"));
        }

        [Fact]
        public void SetCFDIChecksItsInputAndStopsAtTheLicenceService()
        {
            string xml = Convert.ToBase64String(File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Cfdi", "Factura40.xml")));
            Assert.Contains("Usuario y/o contraseña inválidos", SetCFDI("EDE010101AB1", xml, "otro"));
            // A whitespace-only RFC counts as missing.
            Assert.Contains("<Message>Es necesario enviar RFC empresa</Message>", SetCFDI(" ", xml));
            Assert.Contains("<Message>Es necesario enviar XML válido</Message>", SetCFDI("EDE010101AB1", "no es base64"));
            // A lowercase RFC comes back upper-cased in the message.
            Assert.Contains("<Message>El RFC XAXX010101000 no se encuentra configurado por favor de contactar a su proveedor.</Message>", SetCFDI("xaxx010101000", xml));
            // A configured RFC passes every check and reaches the licence service, which answers
            // here with a SOAP fault.
            string refused = SetCFDI("EDE010101AB1", xml);
            Assert.Contains("<soap:Fault>", refused);
            Assert.Contains("El servicio de licencias no está disponible.", refused);
        }
    }
}
