// Stand-in for the maker's framework: the option plug-in base of a suite program, session variables, and the structure check of an assembly.
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects;
using LORVAVEX.PROCNASA.DataAccess;

namespace LORVAVEX.MINETRA.Core.BusinessLayer
{
    /// <summary>An option of a suite program: its key and the parameters that followed it on the command line.</summary>
    public abstract class BaseMenuOptions
    {
        protected BaseMenuOptions(string optionKey) { OptionKeys = optionKey ?? ""; }

        public string OptionKeys { get; set; }
        public List<string> ParameterList { get; set; } = new List<string>();

        public abstract void PerformOption();
    }
}

namespace LORVAVEX.MINETRA.CoreFoundation.eBook
{
    /// <summary>The variables the suite keeps for a session (table SESS_VARS).</summary>
    public class CLS_SESS_VARS
    {
        private readonly string sessionId;

        public CLS_SESS_VARS(string sessionId) { this.sessionId = sessionId; }

        /// <summary>The variable's value; exists tells whether the session holds it.</summary>
        public string getVar(string name, ref bool exists)
        {
            object value = Db.Scalar(null, "SELECT VALOR FROM SESS_VARS WHERE SESSION_ID = @p0 AND NOMBRE = @p1", sessionId, name);
            exists = value != null;
            return Db.Str(value);
        }
    }
}

namespace LORVAVEX.MINETRA.CoreFoundation
{
    /// <summary>
    /// The structure check of an assembly: installs the books it declares (template, book and tables) that the project
    /// lacks, writing each step into ProgressTable.
    /// </summary>
    public abstract class CLS_AssemblyStructure
    {
        protected CLS_AssemblyStructure()
        {
            ProgressTable.Columns.Add("Paso", typeof(string));
            ProgressTable.Columns.Add("Estado", typeof(string));
        }

        public string ApplicationPath { get; set; } = AppDomain.CurrentDomain.BaseDirectory;
        public DataTable ProgressTable { get; } = new DataTable("Progreso");

        public virtual string GetAssemblyName() => GetType().Assembly.GetName().Name;
        public virtual string GetAssemblyDescription() => "";
        public virtual Image GetAssemblyIcon() => null;
        public virtual string GetAssemblyUrl() => "";
        public virtual List<CLS_BookStructure> GetDefaultBookStruct() => new List<CLS_BookStructure>();

        protected void ReportProgress(string step, string state) => ProgressTable.Rows.Add(step, state);

        /// <summary>Installs the declared books the project lacks; returns how many it installed.</summary>
        public virtual int ExecuteAssemblyBookStructure()
        {
            int installed = 0;
            var books = new CLS_Book();
            foreach (CLS_BookStructure structure in GetDefaultBookStruct())
            {
                if (books.ChkifBookExists(structure.Book.Name))
                {
                    ReportProgress(structure.Book.Name, "Existente");
                    continue;
                }
                structure.Book.TemplateId = structure.Template.Save();
                books.Save(structure.Book);
                if (books.CreateNormalBookTables(structure.Book) < 0) throw new InvalidOperationException($"No se pudieron crear las tablas del book {structure.Book.Name}");
                ReportProgress(structure.Book.Name, "Creado");
                installed++;
            }
            return installed;
        }
    }
}
