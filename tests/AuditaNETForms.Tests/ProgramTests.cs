/*
 * Runs Program.Main with the arguments a command line would pass, then checks the message boxes,
 * screen titles and database rows that result. Every test first deletes the Data folder under the
 * base directory, so the start rebuilds its project databases. A DialogAnswerer answers each
 * message box and closes the listed screens, which lets Main's loop end and Main return. Parallel
 * runs are turned off for the whole assembly because the tests share that folder, the static
 * configuration and Application.OpenForms.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using AuditaNET.Forms;
using DevExpress.XtraBars;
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
            // xUnit makes a new instance for each test, so this recursive delete runs before every
            // test and no database from an earlier test is reused.
            if (Directory.Exists(data)) Directory.Delete(data, true);
        }

        [Fact]
        public void StartSignsInAndDispatchesTheOption()
        {
            using (var dialogs = new DialogAnswerer())
            {
                // Three starts in order: a wrong second argument, an option code that matches no
                // entry, and the check option in lower case, which the third expected message
                // shows still runs.
                Program.Main(new[] { "LORVAVEX", "otra", "CHK" });
                Program.Main(new[] { "LORVAVEX", "xxxx", "ZZ" });
                Program.Main(new[] { "LORVAVEX", "xxxx", "chk" });
                // The messages are compared in order, so each start must end with exactly one
                // message box.
                Assert.Equal(new[] { "El usuario especificado no existe, favor de verificar los datos.", "SyraVan.exe Opción seleccionada no existe.",
                                     "Proceso de verificación terminado correctamente." }, dialogs.Messages);
            }
            // ChkSyraVan leaves its wait form open (the plug-in never closes it); a wait-form thread alive at unload crashes Mono.
            DevExpress.XtraSplashScreen.SplashScreenManager.CloseForm(false);
            // The menu row of the check option is read back from the system database the starts
            // built; its parameters hold placeholders ahead of the option code.
            Assert.Equal("&USR &PASS CHK", SqlHelper.ExecuteScalar("SELECT PARAMETROS FROM dbMENU WHERE CAPTION = 'Verificación de tablas'", CONFIG.SystemConnectionString));
        }

        [Fact]
        public void StartOpensTheScreenOfTheOptionWithTheSatelliteOfItsTrailingZero()
        {
            // Both screen types are closed as soon as they are visible, so each Main returns, and
            // their titles in Screens show which satellite each start chose.
            using (var dialogs = new DialogAnswerer { CloseScreens = new[] { typeof(xANC110212), typeof(xANC110112) } })
            {
                // The trailing "0" is expected to give the title without the suffix and its
                // absence the one with it; ANAB1 is expected to open a screen with an empty title
                // and show no message.
                Program.Main(new[] { "LORVAVEX", "xxxx", "ANABD", "0" });
                Program.Main(new[] { "LORVAVEX", "xxxx", "ANABD" });
                Program.Main(new[] { "LORVAVEX", "xxxx", "ANAB1" });
                Assert.Equal(new[] { "Comprobantes fiscales", "Comprobantes fiscales SAT", "" }, dialogs.Screens);
                Assert.Empty(dialogs.Messages);
            }
        }

        [Fact]
        public void StartShowsTheErrorAScreensHandlerLeavesAndTheScreenStaysOpen()
        {
            // clicked records that a tick already pressed the button; openAfter records whether
            // the screen was still visible on the following tick, after the handler had run.
            bool clicked = false, openAfter = false;
            using (var dialogs = new DialogAnswerer())
            using (var user = new Timer { Interval = 300 })
            {
                // Inside the screen's loop: Carga inicial Espirit (the licence service refuses), its exception handed to the loop's
                // handler as a click's is, then a look at the screen.
                user.Tick += (s, e) =>
                {
                    // The timer ticks on the UI thread inside Main's loop; until the screen
                    // exists, each tick does nothing.
                    if (!(Application.OpenForms.OfType<xANC110212>().FirstOrDefault() is xANC110212 screen)) return;
                    // The tick after the click reads the visibility, then closes the screen, which
                    // ends Main's loop.
                    if (clicked) { openAfter = screen.Visible; screen.Close(); return; }
                    clicked = true;
                    try { ((BarButtonItem)typeof(xANC110212).GetField("TrabajadoresEspiritbarButtonItem", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(screen)).PerformClick(); }
                    catch (Exception refused) { Application.OnThreadException(refused); }
                };
                user.Start();
                Program.Main(new[] { "LORVAVEX", "xxxx", "ANABD", "0" });
                // The handler is expected to show the exception's text as a single message box,
                // which DialogAnswerer dismisses.
                Assert.Equal(new[] { "El servicio de licencias no está disponible." }, dialogs.Messages);
            }
            // This is checked after the using block, once Main has returned.
            Assert.True(openAfter);
        }
    }
}
