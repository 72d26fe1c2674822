// Stand-in for the maker's framework: the module of process-wide globals (LORVAVEX.PROCNASA.GLOBAL).
using LORVAVEX.PROCNASA.BusinessLayer;
using LORVAVEX.PROCNASA.Classes;

namespace LORVAVEX.PROCNASA
{
    /// <summary>A Visual Basic module: callers reach its members unqualified once they import LORVAVEX.PROCNASA.GLOBAL.</summary>
    [Microsoft.VisualBasic.CompilerServices.StandardModule]
    public static class GLOBAL
    {
        public static CLS_Config99 CONFIG;
        public static CLS_ConfigCorp CONFIG_CORP;
        public static CLS_USUARIO gUsuario;
        public static string SateliteProductName;
        public static string SateliteProductVersion;
    }
}
