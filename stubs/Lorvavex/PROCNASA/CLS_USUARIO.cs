// Stand-in for the maker's framework: the users of a project (table USUARIOS of the system database).
using System.Data;
using LORVAVEX.PROCNASA.DataAccess;

namespace LORVAVEX.PROCNASA.Classes
{
    public class CLS_USUARIO
    {
        public string Login { get; set; }
        public string Nombre { get; set; }
        public string Iniciales { get; set; }

        /// <summary>True when the user exists with that password.</summary>
        public static bool ExistUsuario_(string login, string password) =>
            Db.Int(Db.Scalar(null, "SELECT COUNT(*) FROM USUARIOS WHERE LOGIN = @p0 AND PASSWORD = @p1", login, password)) > 0;

        public static CLS_USUARIO GetUsuaurioByLogin_(string login)
        {
            DataTable table = Db.Table(null, "SELECT LOGIN, NOMBRE, INICIALES FROM USUARIOS WHERE LOGIN = @p0", login);
            if (table.Rows.Count == 0) return null;
            DataRow row = table.Rows[0];
            return new CLS_USUARIO { Login = Db.Str(row["LOGIN"]), Nombre = Db.Str(row["NOMBRE"]), Iniciales = Db.Str(row["INICIALES"]) };
        }
    }
}
