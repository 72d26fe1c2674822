namespace Lorvavex.GuarDataWS.Dtos
{
    /// <summary>The answer of a service call: whether it failed, and its message.</summary>
    public class CLS_GuarDataResult
    {
        public bool HasError { get; set; }
        public string Message { get; set; }
    }
}
