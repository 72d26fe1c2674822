using System;
using System.IO;
using AuditaNET.Forms;
using LORVAVEX.PROCNASA.DataAccess;
using Xunit;
using static LORVAVEX.PROCNASA.GLOBAL;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace AuditaNETForms.Tests
{
    /// <summary>SyraVan.exe's start, with the configuration shipped beside it and fresh project databases.</summary>
    public class ProgramTests
    {
        public ProgramTests()
        {
            string data = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data");
            if (Directory.Exists(data)) Directory.Delete(data, true);
        }

        [Fact]
        public void StartSignsInAndDispatchesTheOption()
        {
            using (var dialogs = new DialogAnswerer())
            {
                Program.Main(new[] { "LORVAVEX", "otra", "CHK" });
                Program.Main(new[] { "LORVAVEX", "xxxx", "ZZ" });
                Program.Main(new[] { "LORVAVEX", "xxxx", "chk" });
                Assert.Equal(new[] { "El usuario especificado no existe, favor de verificar los datos.", "SyraVan.exe Opción seleccionada no existe.",
                                     "Proceso de verificación terminado correctamente." }, dialogs.Messages);
            }
            // ChkSyraVan leaves its wait form open (the plug-in never closes it); a wait-form thread alive at unload crashes Mono.
            DevExpress.XtraSplashScreen.SplashScreenManager.CloseForm(false);
            Assert.Equal("&USR &PASS CHK", SqlHelper.ExecuteScalar("SELECT PARAMETROS FROM dbMENU WHERE CAPTION = 'Verificación de tablas'", CONFIG.SystemConnectionString));
        }

        [Fact]
        public void StartOpensTheScreenOfTheOptionWithTheSatelliteOfItsTrailingZero()
        {
            using (var dialogs = new DialogAnswerer { CloseScreens = new[] { typeof(xANC110212), typeof(xANC110112) } })
            {
                Program.Main(new[] { "LORVAVEX", "xxxx", "ANABD", "0" });
                Program.Main(new[] { "LORVAVEX", "xxxx", "ANABD" });
                Program.Main(new[] { "LORVAVEX", "xxxx", "ANAB1" });
                Assert.Equal(new[] { "Comprobantes fiscales", "Comprobantes fiscales SAT", "" }, dialogs.Screens);
                Assert.Empty(dialogs.Messages);
            }
        }
    }
}
