// Stand-in for the maker's framework: file attachments, user permissions over the satellites, the assemblies installed
// in a project, and the suite's loading overlay.
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using LORVAVEX.PROCNASA.Classes;
using LORVAVEX.PROCNASA.DataAccess;

namespace LORVAVEX.PROCNASA.BusinessLayer
{
    public class CLS_FileAttachInfo
    {
        public int Id { get; set; }
        public int IdSec { get; set; }
        public string ProgramSec { get; set; }
        public string FileName { get; set; }
        public DateTime AttachDate { get; set; }
        public string ContentType { get; set; }
        public byte[] FileData { get; set; }
    }

    /// <summary>Files attached to the suite's records (table dbARCHIVOS).</summary>
    public class CLS_FileAttach
    {
        public string ConnectionString { get; set; }

        public CLS_FileAttachInfo GetFileAttach(int id, bool withData)
        {
            DataTable table = Db.Table(ConnectionString, "SELECT * FROM dbARCHIVOS WHERE ID = @p0", id);
            if (table.Rows.Count == 0) return null;
            DataRow r = table.Rows[0];
            return new CLS_FileAttachInfo
            {
                Id = Db.Int(r["ID"]), IdSec = Db.Int(r["ID_SEC"]), ProgramSec = Db.Str(r["PROGRAMA_SEC"]), FileName = Db.Str(r["NOMBRE"]),
                AttachDate = Convert.ToDateTime(r["FECHA"]), ContentType = Db.Str(r["TIPO"]), FileData = withData ? (byte[])r["DATOS"] : null
            };
        }

        public int Save(CLS_FileAttachInfo file)
        {
            file.Id = Db.NextId(ConnectionString, "dbARCHIVOS", "ID");
            Db.Exec(ConnectionString, "INSERT INTO dbARCHIVOS (ID, ID_SEC, PROGRAMA_SEC, NOMBRE, FECHA, TIPO, DATOS) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
                file.Id, file.IdSec, file.ProgramSec, file.FileName, file.AttachDate, file.ContentType, file.FileData);
            return file.Id;
        }
    }
}

namespace LORVAVEX.PROCNASA.Classes
{
    /// <summary>The user's permissions over a satellite, by position.</summary>
    public class CLS_PERMISOS
    {
        private readonly bool[] values;
        public CLS_PERMISOS(bool[] values) { this.values = values; }
        public bool this[int index] => index < values.Length && values[index];
    }
}

namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
{
    /// <summary>
    /// The signed-in user's permissions (table dbPERMISOS). AuditaNET: 0 Clientes, 1 Proveedores, 2 Recibos de Nómina.
    /// Guardata: 0 cancel, 1 validate against the SAT, 2 Clientes, 3 Proveedores, 4 Recibos de Nómina.
    /// </summary>
    public class CLS_PermissionBAL
    {
        private static CLS_PERMISOS Permissions(string program)
        {
            DataTable table = Db.Table(null, "SELECT POSICION, VALOR FROM dbPERMISOS WHERE USUARIO = @p0 AND PROGRAMA = @p1", PROCNASA.GLOBAL.gUsuario.Login, program);
            if (table.Rows.Count == 0) return null;
            var values = new bool[table.Rows.Cast<DataRow>().Max(r => Db.Int(r["POSICION"])) + 1];
            foreach (DataRow row in table.Rows) values[Db.Int(row["POSICION"])] = Db.Bool(row["VALOR"]);
            return new CLS_PERMISOS(values);
        }

        public CLS_PERMISOS GetUserPermissionsOverAuditaNet() => Permissions("AuditaNET");
        public CLS_PERMISOS GetUserPermissionsOverGuardata() => Permissions("Guardata");
    }
}

namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
{
    public static class CLS_AppExtAssemblyBookConfig
    {
        /// <summary>The extension assemblies installed in the project (table dbASSEMBLIES).</summary>
        public static IEnumerable<string> GetInstalledAssemblies(PROCNASA.BusinessLayer.CLS_Config99 config) =>
            Db.Table(config.SystemConnectionString, "SELECT NOMBRE FROM dbASSEMBLIES").Rows.Cast<DataRow>().Select(r => Db.Str(r["NOMBRE"])).ToList();
    }
}

namespace LORVAVEX.PROCNASA.Controls
{
    /// <summary>The suite's loading overlay.</summary>
    public class CTRL_LoadingSplash : UserControl { }
}
