// Stand-in for the maker's framework: the signed-in user.
namespace LORVAVEX.PROCNASA.Classes
{
    public class CLS_USUARIO
    {
        public string Login { get; set; }
        public string Iniciales { get; set; }
    }
}
