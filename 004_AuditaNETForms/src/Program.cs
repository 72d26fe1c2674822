using System;
using System.Windows.Forms;
using AlraDex.BusinessLayer;
using LORVAVEX.PROCNASA.BusinessLayer;
using LORVAVEX.PROCNASA.Classes;
using LORVAVEX.PROCNASA.DataAccess;
using static LORVAVEX.PROCNASA.GLOBAL;

namespace AuditaNET.Forms
{
    /// <summary>
    /// SyraVan.exe &lt;user&gt; &lt;password&gt; &lt;OPTION&gt; [0], as the suite's menu starts it (ChkSyraVan's options):
    /// loads the configuration of the program's folder, signs the user in and performs the option.
    /// </summary>
    public static class Program
    {
        // As on .NET, an exception that a screen's handler leaves is shown, and the screen stays open. Under Mono this
        // handler also holds for the wait form's thread, which the runtime aborts at the exit: that abort passes unshown.
        static Program() => Application.ThreadException += (s, e) =>
        {
            if (!(e.Exception is System.Threading.ThreadAbortException))
                MessageBox.Show(e.Exception.Message, "SyraVan", MessageBoxButtons.OK, MessageBoxIcon.Error);
        };

        [STAThread]
        public static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            try
            {
                if (args.Length < 2) throw new Exception("No se extablecieron los datos de usuario.");
                if (args.Length < 3) throw new Exception("No se ha especificado la opción a ejecutar");

                CONFIG = new CLS_Config99("LORVAVEX", AppDomain.CurrentDomain.BaseDirectory);
                CONFIG.Read();
                CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString;
                CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString;
                CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString;
                CONFIG_CORP = new CLS_ConfigCorp("ConsoftCorp", AppDomain.CurrentDomain.BaseDirectory);
                CONFIG_CORP.Read();

                if (!SqlHelper.VerifyDatabaseConnection(CONFIG.SystemConnectionString))
                    throw new Exception($"No fue posible conectarse con los datos de conexión: {CONFIG.ProjectName}");
                if (!CLS_USUARIO.ExistUsuario_(args[0], args[1]))
                    throw new Exception("El usuario especificado no existe, favor de verificar los datos.");
                gUsuario = CLS_USUARIO.GetUsuaurioByLogin_(args[0]);

                switch (args[2].Trim().ToUpper())
                {
                    case "CHK":
                        new ChkSyraVan().ExecuteAssemblyBookStructure();
                        MessageBox.Show("Proceso de verificación terminado correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        break;
                    case "ANABD":
                        Application.Run(new xANC110212 { CurrentSatellite = Satellite(args) });
                        break;
                    case "ANAB1":
                        Application.Run(new xANC110112());
                        break;
                    default:
                        MessageBox.Show("SyraVan.exe Opción seleccionada no existe.", "", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        break;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "SyraVan", MessageBoxButtons.OK, MessageBoxIcon.Error);
                Environment.ExitCode = 1;
            }
        }

        /// <summary>A trailing "0" is the Guardata satellite; none is AuditaNET.</summary>
        public static xANC110112.SatelliteType Satellite(string[] args) =>
            args.Length > 3 && args[3].Trim() == "0" ? xANC110112.SatelliteType.Guardata : xANC110112.SatelliteType.AuditaNET;
    }
}
