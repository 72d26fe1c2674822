using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraSplashScreen;
using AlraDex.Properties;
using LORVAVEX.MINETRA.CoreFoundation;
using LORVAVEX.MINETRA.CoreFoundation.eBook;
using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects;
using LORVAVEX.MINETRA.CoreFoundation.Estuder;
using LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer;
using LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects;
using LORVAVEX.PROCNASA.Classes;
using LORVAVEX.PROCNASA.DataAccess;

namespace AlraDex.BusinessLayer
{
    public class ChkSyraVan : CLS_AssemblyStructure
    {
        /// <summary>
        ///     Name of the assembly.
        /// </summary>
        /// 17/jul/2019
        public const string m_AssemblyName = "SyraVan";

        /// <summary>
        ///     Default description of the assembly.
        /// </summary>
        /// 17/jul/2019
        private const string m_AssemblyDescription = "";


        /// <summary>
        ///     Default program to run if there is not custom program configuration.
        /// </summary>
        /// 17/jul/2019
        private const string m_DefaultBradevikExe = @"SyraVan.exe";


        /// <summary>
        ///     Gets the description of the assembly.
        /// </summary>
        /// <returns>
        ///     A <see cref="string" /> that represents the description.
        /// </returns>
        /// 17/jul/2019
        public override string GetAssemblyDescription()
        {
            return Resources.ProgramDescription;
        }

        /// <summary>
        ///     Get the assembly icon if this is a system.
        /// </summary>
        /// <returns>
        ///     >A <see cref="Image" /> that represents the icon, or <code>null</code> if this is not a system.
        /// </returns>
        /// 17/jul/2019
        public override Image GetAssemblyIcon()
        {
            return null;
        }

        /// <summary>
        ///     Gets the name of the assembly.
        /// </summary>
        /// <returns>
        ///     A <see cref="string" /> that represents the name of the assembly.
        /// </returns>
        /// 17/jul/2019
        public override string GetAssemblyName()
        {
            return Resources.ProgramName;
        }

        /// <summary>
        ///     Gets the URL of the help website assembly.
        /// </summary>
        /// <returns>
        ///     A <see cref="string" /> that represents the URL.
        /// </returns>
        /// 17/jul/2019
        public override string GetAssemblyUrl()
        {
            return "";
        }

        /// <summary>
        ///     Gets the default book structure.
        /// </summary>
        /// <returns>
        ///     A list of CLS_BookStructure.
        /// </returns>
        /// 17/jul/2019
        public override List<CLS_BookStructure> GetDefaultBookStruct()
        {
            return new List<CLS_BookStructure>();
        }

        public override int ExecuteAssemblyBookStructure()
        {
            var _chkConnections = new CLS_CHKConnections();
            var _result = 0;

            try
            {
                _chkConnections.StartConnectionsAndTransactions();

                // Proceeds only if at least one public property of the connection holder was set
                // by StartConnectionsAndTransactions; if every property is null, nothing is
                // installed and 0 is returned without commit or rollback.
                if (!_chkConnections.GetType().GetProperties().All(p => p.GetValue(_chkConnections) == null))
                {
                    // Publishes the open connections through SqlHelper so the base structure check
                    // and the menu and ribbon helpers can reach the same transaction that is
                    // committed or rolled back below.
                    SqlHelper.CHKConnections = _chkConnections;

                    // Shows the wait form with a new, never-displayed Form as its parent; the
                    // description is set right after, so the form must already exist.
                    SplashScreenManager.ShowForm(new Form(), typeof(WaitForm1), true, true, false);
                    SplashScreenManager.Default.SetWaitFormDescription("Verificando estructuras...");
                    _result = base.ExecuteAssemblyBookStructure();

                    // The base structure check may leave the wait form closed, so the description
                    // is updated only while the form is still visible.
                    if (SplashScreenManager.Default.IsSplashFormVisible)
                    {
                        SplashScreenManager.Default.SetWaitFormDescription("Verificando el menú...");
                    }
                    // Menu entries are created before the ribbon, because the ribbon items below
                    // are named by the menu option captions and must match them exactly.
                    verifyAuditaNETMenu();

                    verifyAuditaNETRibbon();

                    // Commits only after the structures, menu and ribbon have all been processed;
                    // an exception in any step goes to the catch block instead.
                    _chkConnections.CloseWithCommit();

                    return _result;
                }
            }
            catch (Exception ex)
            {
                // Rolls back only when this run's connections were published, so a failure inside
                // StartConnectionsAndTransactions, before SqlHelper.CHKConnections is set here,
                // does not roll back, even when an earlier run left its own connections there.
                if (SqlHelper.CHKConnections == _chkConnections)
                {
                    _chkConnections.CloseWithRollBack();
                }


                // Rethrows with the method name prefixed to the message; the inner exception and
                // its stack trace are not kept.
                throw new Exception($"ExecuteAssemblyBookStructure: {ex.Message}");
            }


            return _result;
        }

        /// <summary>
        /// Builds the menu tree under a root entry whose parent id is 0; each CreateMenuItem
        /// returns the id that the child items below use as their parent.
        /// </summary>
        private void verifyAuditaNETMenu()
        {
            try
            {
                var _menu = new CLS_MENU();

                var _parid = _menu.CreateMenuItem(0, "Desarrollos Especiales", "Desarrollos Especiales de Bradevik", m_AssemblyName);
                var _cfgid = _menu.CreateMenuItem(_parid, "Configuración", "", m_AssemblyName);
                var _oprid = _menu.CreateMenuItem(_parid, "Operación", "", m_AssemblyName);
                var _reprt = _menu.CreateMenuItem(_parid, "Reportes", "", m_AssemblyName);
                var _procs = _menu.CreateMenuItem(_parid, "Procesos", "", m_AssemblyName);
                var _auditanet = _menu.CreateMenuItem(_reprt, "AUDITANET", "", m_AssemblyName);
                var _guardata = _menu.CreateMenuItem(_reprt, "GUARDATA", "", m_AssemblyName);
                _menu.CreateMenuItem(_cfgid, "Inicializa Sistema", "", m_AssemblyName);
                _menu.CreateMenuItem(_cfgid, "Configuración Básica", "", m_AssemblyName);
                _menu.CreateMenuItem(_oprid, "Diaria", "", m_AssemblyName);

                // Each option runs the same executable; the last token of the arguments picks the
                // report (ANAB1 summary, ANABD detail, CHK table check), and &USR and &PASS are
                // placeholders passed to the suite.
                _menu.CreateMenuOption(_auditanet, "Comprobantes Importados SAT TOP1", "", "EXE", m_DefaultBradevikExe, @"&USR &PASS ANAB1", null, "", m_AssemblyName, "");
                _menu.CreateMenuOption(_auditanet, "Comprobantes Importados SAT DETALLE", "", "EXE", m_DefaultBradevikExe, @"&USR &PASS ANABD", null, "", m_AssemblyName, "");

                // These options add a trailing "0" argument, which is the only difference from the
                // AUDITANET options for the same reports.
                _menu.CreateMenuOption(_guardata, "Comprobantes Importados TOP1", "", "EXE", m_DefaultBradevikExe, @"&USR &PASS ANAB1 0", null, "", m_AssemblyName, "");
                _menu.CreateMenuOption(_guardata, "Comprobantes Importados DETALLE", "", "EXE", m_DefaultBradevikExe, @"&USR &PASS ANABD 0", null, "", m_AssemblyName, "");

                _menu.CreateMenuOption(_procs, "Verificación de tablas", "", "EXE", m_DefaultBradevikExe, "&USR &PASS CHK", null, "", m_AssemblyName, "");
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message);
            }
        }

        private void verifyAuditaNETRibbon()
        {
            var _rc = new CLS_RibbonConfiguration();

            try
            {
                var _parid = _rc.RibbonAddPage("Desarrollos Especiales", m_AssemblyName);
                _rc.RibbonFixGroupProgramCode(_parid, m_AssemblyName);

                // The numeric argument is the group position on the page: AUDITANET goes in slot 1
                // and GUARDATA in slot 2.
                var _grps = _rc.RibbonAddGroup(_parid, 1, "AUDITANET", m_AssemblyName);
                var _itms = new List<string>();
                _itms.Add("Comprobantes Importados SAT TOP1");
                _itms.Add("Comprobantes Importados SAT DETALLE");
                _rc.RibbonAddItems(_grps, _itms, m_AssemblyName);

                var _grpg = _rc.RibbonAddGroup(_parid, 2, "GUARDATA", m_AssemblyName);
                _itms = new List<string>();
                _itms.Add("Comprobantes Importados TOP1");
                _itms.Add("Comprobantes Importados DETALLE");
                _rc.RibbonAddItems(_grpg, _itms, m_AssemblyName);

                // Removes groups that end up with no items, such as when a caption above has no
                // matching menu option.
                _rc.RibbonRemoveEmptyGroups(_parid);
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message);
            }
        }
    }
}
