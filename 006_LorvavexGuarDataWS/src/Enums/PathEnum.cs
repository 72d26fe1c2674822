namespace Lorvavex.GuarDataWS.Enums
{
    /// <summary>The values of a company's entry in Config.xml.</summary>
    public enum PathEnum
    {
        PROCESSED,
        ERROR,
        PROJECT_ID
    }
}
