using System;

namespace Lorvavex.GuarDataWS.Exceptions
{
    /// <summary>An import failure the service answers as a result with HasError, not as a SOAP fault.</summary>
    public class GuarDataWSException : Exception
    {
        public GuarDataWSException(string message) : base(message) { }
    }
}
