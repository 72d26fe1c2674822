/*
 * Each test runs the plug-in's structure check, ChkSyraVan.ExecuteAssemblyBookStructure, against a
 * project database of its own and then reads the system database back to check the menu and ribbon
 * rows it left. The constructor points the process-wide CONFIG at a new folder and signs in a user
 * through GLOBAL. That lookup is the first open of the database file, so SqlHelper creates the
 * file and seeds it. Because CONFIG and gUsuario are shared statics, the assembly attribute turns
 * off parallel tests. Dispose closes the wait form and deletes the folder.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using AlraDex.BusinessLayer;
using LORVAVEX.PROCNASA.BusinessLayer;
using LORVAVEX.PROCNASA.Classes;
using LORVAVEX.PROCNASA.DataAccess;
using Xunit;
using static LORVAVEX.PROCNASA.GLOBAL;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace AlraDexBusinessLayer.Tests
{
    /// <summary>The plug-in's structure check on a fresh project database, with the user signed in.</summary>
    public class ChkSyraVanTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for every test, so each fact gets its own folder and
        /// database file.
        /// </summary>
        private readonly string folder = Path.Combine(Path.GetTempPath(), "syravan-chk", Guid.NewGuid().ToString("N"));

        public ChkSyraVanTests()
        {
            // The server names the folder and the database names the file, giving
            // <folder>/Proyecto.db. If the seed scripts hold no LORVAVEX login, gUsuario on the
            // next line is null.
            CONFIG = new CLS_Config99 { SystemConnectionString = $"server={folder};uid=sa;pwd=x;database=Proyecto" };
            gUsuario = CLS_USUARIO.GetUsuaurioByLogin_("LORVAVEX");
        }

        public void Dispose()
        {
            // ChkSyraVan leaves its wait form open (the plug-in never closes it); a wait-form thread alive at unload crashes Mono.
            DevExpress.XtraSplashScreen.SplashScreenManager.CloseForm(false);
            Directory.Delete(folder, true);
        }

        /// <summary>
        /// Each row's values are joined with '|', so a whole result compares as one ordered string
        /// array.
        /// </summary>
        private static string[] Rows(string sql) =>
            SqlHelper.ExecuteDatatable(sql, CONFIG.SystemConnectionString).Rows.Cast<DataRow>().Select(r => string.Join("|", r.ItemArray)).ToArray();

        [Fact]
        public void CheckRegistersTheMenuOptionsAndRibbonOnce()
        {
            Assert.Equal(0, new ChkSyraVan().ExecuteAssemblyBookStructure());
            string[] options =
            {
                "Comprobantes Importados SAT TOP1|SyraVan.exe|&USR &PASS ANAB1", "Comprobantes Importados SAT DETALLE|SyraVan.exe|&USR &PASS ANABD",
                "Comprobantes Importados TOP1|SyraVan.exe|&USR &PASS ANAB1 0", "Comprobantes Importados DETALLE|SyraVan.exe|&USR &PASS ANABD 0",
                "Verificación de tablas|SyraVan.exe|&USR &PASS CHK"
            };
            // Only the EXE entries are listed here, ordered by ID, so the order of registration
            // matters.
            Assert.Equal(options, Rows("SELECT CAPTION, EJECUTABLE, PARAMETROS FROM dbMENU WHERE TIPO = 'EXE' ORDER BY ID"));
            Assert.Equal(new[] { "Desarrollos Especiales" }, Rows("SELECT CAPTION FROM dbMENU WHERE PARENT_ID = 0"));
            string[] ribbon =
            {
                "AUDITANET|Comprobantes Importados SAT TOP1", "AUDITANET|Comprobantes Importados SAT DETALLE",
                "GUARDATA|Comprobantes Importados TOP1", "GUARDATA|Comprobantes Importados DETALLE"
            };
            string ribbonSql = "SELECT g.CAPTION, i.CAPTION FROM dbRIBBON_ITEMS i INNER JOIN dbRIBBON_GRUPOS g ON g.ID = i.GRUPO_ID INNER JOIN dbRIBBON_PAGINAS p ON p.ID = g.PAGINA_ID " +
                               "WHERE p.CAPTION = 'Desarrollos Especiales' ORDER BY g.POSICION, i.ID";
            Assert.Equal(ribbon, Rows(ribbonSql));

            // A second run follows. Afterwards the menu must hold exactly 15 entries and the
            // ribbon rows must still match, which shows the options were registered only once.
            new ChkSyraVan().ExecuteAssemblyBookStructure();
            Assert.Equal(15, Rows("SELECT ID FROM dbMENU").Length);
            Assert.Equal(ribbon, Rows(ribbonSql));
        }

        [Fact]
        public void AFailureRollsBackWhatTheCheckWrote()
        {
            // Dropping a ribbon table makes the check fail partway through its run.
            SqlHelper.ExecuteNonQuery("DROP TABLE dbRIBBON_GRUPOS", CONFIG.SystemConnectionString);
            var ex = Assert.Throws<Exception>(() => new ChkSyraVan().ExecuteAssemblyBookStructure());
            // The check rethrows the failure as a plain Exception whose message is prefixed with
            // the method's name.
            Assert.StartsWith("ExecuteAssemblyBookStructure: ", ex.Message);
            // Neither the menu rows nor the ribbon page rows may remain, so whatever the check
            // wrote before the failure must have been rolled back.
            Assert.Empty(Rows("SELECT ID FROM dbMENU"));
            Assert.Empty(Rows("SELECT ID FROM dbRIBBON_PAGINAS"));
        }
    }
}
