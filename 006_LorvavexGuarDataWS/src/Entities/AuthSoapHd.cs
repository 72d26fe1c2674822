using System.Web.Services.Protocols;

namespace Lorvavex.GuarDataWS.Entities
{
    /// <summary>The SOAP header with the caller's credentials (Web.config's UserName and Password).</summary>
    public class AuthSoapHd : SoapHeader
    {
        public string UserName { get; set; }
        public string Password { get; set; }
    }
}
