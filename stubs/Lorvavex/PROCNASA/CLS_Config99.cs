// Stand-in for the maker's framework: the system configuration (connection strings of a project).
namespace LORVAVEX.PROCNASA.BusinessLayer
{
    public class CLS_Config99
    {
        public string SystemConnectionString { get; set; }
    }

    /// <summary>The corporate configuration.</summary>
    public class CLS_ConfigCorp
    {
        public string DbConsoftDataBase { get; set; }
    }
}
