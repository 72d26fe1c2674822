// Stand-in for the maker's framework: eBook books, their templates and template fields, on the SQL stand-in.
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects;
using LORVAVEX.PROCNASA.DataAccess;

namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
{
    public class CLS_BookInfo
    {
        public enum eStatus { AGREGADO = 0, Cerrado = 1 }

        public int Id { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
        public string HeaderTableName { get; set; }
        public string DetailTableName { get; set; }
        public int TemplateId { get; set; }
        public int InitialFolio { get; set; }
        public int ActualFolio { get; set; }
        public bool IsForModule { get; set; }
        public bool IsInternalBook { get; set; }
        public bool isMonthlyBook { get; set; }
        public eStatus Status { get; set; }
    }

    public class CLS_TemplateInfo
    {
        public enum eType { Book = 1, SISTEMA = 2 }
    }

    public class CLS_Template_Fields
    {
        public int BaseField { get; set; }
        public int TabIndex { get; set; }
        public int Coord_X { get; set; }
        public int Coord_Y { get; set; }
        public int Width { get; set; }
        public int Length { get; set; }
        public string Description { get; set; }
        public string FieldName { get; set; }
        /// <summary>NUMERO, TEXTO, FECHA or SINO.</summary>
        public string FieldType { get; set; }
        public string DisplayFormat { get; set; }
        public string Documentation { get; set; }
        public string DefaultValue { get; set; }
        public string Letter { get; set; }
        public string Formula { get; set; }
        public bool isMandatory { get; set; }
        public bool Unique { get; set; }
        public char SectionType { get; set; }
    }

    public class CLS_Template_Field_Collection : List<CLS_Template_Fields> { }

    /// <summary>What an assembly installs for one book: the book, its description and its template.</summary>
    public class CLS_BookStructure
    {
        public CLS_BookStructure(string assemblyName, CLS_BookInfo book, string description, eBook.BusinessLayer.CLS_Template template)
        {
            AssemblyName = assemblyName;
            Book = book;
            Description = description;
            Template = template;
        }

        public string AssemblyName { get; }
        public CLS_BookInfo Book { get; }
        public string Description { get; }
        public eBook.BusinessLayer.CLS_Template Template { get; }
    }
}

namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
{
    public class CLS_Template
    {
        public CLS_Template() { }

        /// <summary>Loads the template of that name; Id stays 0 when there is none.</summary>
        public CLS_Template(string templateName)
        {
            var table = Db.Table(null, "SELECT CVE_DOC, DESCRIPCION, TIPO, ALTO_PNL, VERSION FROM dbPLANTILLAS WHERE DESCRIPCION = @p0", templateName);
            Description = templateName;
            if (table.Rows.Count == 0) return;
            DataRow row = table.Rows[0];
            Id = Db.Int(row["CVE_DOC"]);
            TemplateType = (CLS_TemplateInfo.eType)Db.Int(row["TIPO"]);
            PnlHeight = (short)Db.Int(row["ALTO_PNL"]);
            Version = Db.Str(row["VERSION"]);
        }

        public int Id { get; set; }
        public string Description { get; set; }
        public short PnlHeight { get; set; }
        public CLS_TemplateInfo.eType TemplateType { get; set; }
        public string Version { get; set; }
        public CLS_Template_Field_Collection Fields { get; set; }

        /// <summary>Writes the template and the fields it does not hold yet; returns its Id.</summary>
        public int Save()
        {
            if (Id > 0)
                Db.Exec(null, "UPDATE dbPLANTILLAS SET DESCRIPCION = @p0, TIPO = @p1, ALTO_PNL = @p2, VERSION = @p3 WHERE CVE_DOC = @p4",
                    Description, (int)TemplateType, (int)PnlHeight, Version, Id);
            else
            {
                Id = Db.NextId(null, "dbPLANTILLAS", "CVE_DOC");
                Db.Exec(null, "INSERT INTO dbPLANTILLAS (CVE_DOC, DESCRIPCION, TIPO, ALTO_PNL, VERSION) VALUES (@p0, @p1, @p2, @p3, @p4)",
                    Id, Description, (int)TemplateType, (int)PnlHeight, Version);
            }
            foreach (var field in Fields ?? new CLS_Template_Field_Collection())
            {
                if (field.FieldType == "NUMERO")
                {
                    if (CLS_Doc_Num03.SimpleHelp_FindBy(new CLS_Doc_Num03 { Nombre = field.FieldName, Cve_Doc = Id }).Length > 0) continue;
                    new CLS_Doc_Num03 { Cve_Doc = Id, Plantilla = Id, Nombre = field.FieldName, Dato_Num = field.Description, Documentacion = field.Documentation,
                        O_Num = field.isMandatory ? "1" : "0", Tipo_Sec = field.SectionType.ToString(), Coord_Y = field.Coord_Y, Idx_Tab = field.TabIndex }.Insert();
                }
                else
                {
                    if (CLS_DOC_GRL01.SimpleHelp_FindBy(new CLS_DOC_GRL01 { Nombre = field.FieldName, Cve_Doc = Id }).Length > 0) continue;
                    new CLS_DOC_GRL01 { Cve_Doc = Id, Plantilla = Id, Nombre = field.FieldName, Dato_Gen = field.Description, Documentacion = field.Documentation,
                        O_Dato = field.isMandatory ? "1" : "0", Tipo_Sec = field.SectionType.ToString(), Coord_Y = field.Coord_Y, Idx_Tab = field.TabIndex,
                        Longitud = field.Length, Width = field.Width, F_Obs = field.FieldType == "FECHA" ? "1" : field.FieldType == "SINO" ? "3" : null }.Insert();
                }
            }
            return Id;
        }
    }

    /// <summary>A text, date or yes/no field of a template (F_Obs 1 = date, 3 = yes/no).</summary>
    public class CLS_DOC_GRL01
    {
        public int Id { get; set; }
        public int Cve_Doc { get; set; }
        public int Plantilla { get; set; }
        public string Nombre { get; set; }
        public string Dato_Gen { get; set; }
        public string Documentacion { get; set; }
        public string O_Dato { get; set; }
        public string Tipo_Sec { get; set; }
        public string F_Obs { get; set; }
        public string CmpBase { get; set; }
        public int Coord_Y { get; set; }
        public int Idx_Tab { get; set; }
        public int Longitud { get; set; }
        public int Width { get; set; }
        public int C_Dato { get; set; }

        /// <summary>The fields with the given name in the given template (either may be left empty).</summary>
        public static CLS_DOC_GRL01[] SimpleHelp_FindBy(CLS_DOC_GRL01 filter)
        {
            var table = Db.Table(null, "SELECT * FROM DOC_GRL01 WHERE (@p0 IS NULL OR NOMBRE = @p0) AND (@p1 = 0 OR CVE_DOC = @p1)", filter.Nombre, filter.Cve_Doc);
            return table.Rows.Cast<DataRow>().Select(r => new CLS_DOC_GRL01
            {
                Id = Db.Int(r["ID"]), Cve_Doc = Db.Int(r["CVE_DOC"]), Plantilla = Db.Int(r["PLANTILLA"]), Nombre = Db.Str(r["NOMBRE"]),
                Dato_Gen = Db.Str(r["DATO_GEN"]), Documentacion = Db.Str(r["DOCUMENTACION"]), O_Dato = Db.Str(r["O_DATO"]), Tipo_Sec = Db.Str(r["TIPO_SEC"]),
                F_Obs = Db.Str(r["F_OBS"]), CmpBase = Db.Str(r["CMPBASE"]), Coord_Y = Db.Int(r["COORD_Y"]), Idx_Tab = Db.Int(r["IDX_TAB"]),
                Longitud = Db.Int(r["LONGITUD"]), Width = Db.Int(r["WIDTH"]), C_Dato = Db.Int(r["C_DATO"])
            }).ToArray();
        }

        public int Insert()
        {
            Id = Db.NextId(null, "DOC_GRL01", "ID");
            Db.Exec(null, "INSERT INTO DOC_GRL01 (ID, CVE_DOC, PLANTILLA, NOMBRE, DATO_GEN, DOCUMENTACION, O_DATO, TIPO_SEC, F_OBS, CMPBASE, COORD_Y, IDX_TAB, LONGITUD, WIDTH, C_DATO) " +
                "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14)",
                Id, Cve_Doc, Plantilla, Nombre, Dato_Gen, Documentacion, O_Dato, Tipo_Sec, F_Obs, CmpBase, Coord_Y, Idx_Tab, Longitud, Width, C_Dato);
            return Id;
        }
    }

    /// <summary>A numeric field of a template.</summary>
    public class CLS_Doc_Num03
    {
        public int Id { get; set; }
        public int Cve_Doc { get; set; }
        public int Plantilla { get; set; }
        public string Nombre { get; set; }
        public string Dato_Num { get; set; }
        public string Documentacion { get; set; }
        public string O_Num { get; set; }
        public string Tipo_Sec { get; set; }
        public string CmpBase { get; set; }
        public int Coord_Y { get; set; }
        public int Idx_Tab { get; set; }
        public int C_Num { get; set; }

        public static CLS_Doc_Num03[] SimpleHelp_FindBy(CLS_Doc_Num03 filter)
        {
            var table = Db.Table(null, "SELECT * FROM DOC_NUM03 WHERE (@p0 IS NULL OR NOMBRE = @p0) AND (@p1 = 0 OR CVE_DOC = @p1)", filter.Nombre, filter.Cve_Doc);
            return table.Rows.Cast<DataRow>().Select(r => new CLS_Doc_Num03
            {
                Id = Db.Int(r["ID"]), Cve_Doc = Db.Int(r["CVE_DOC"]), Plantilla = Db.Int(r["PLANTILLA"]), Nombre = Db.Str(r["NOMBRE"]),
                Dato_Num = Db.Str(r["DATO_NUM"]), Documentacion = Db.Str(r["DOCUMENTACION"]), O_Num = Db.Str(r["O_NUM"]), Tipo_Sec = Db.Str(r["TIPO_SEC"]),
                CmpBase = Db.Str(r["CMPBASE"]), Coord_Y = Db.Int(r["COORD_Y"]), Idx_Tab = Db.Int(r["IDX_TAB"]), C_Num = Db.Int(r["C_NUM"])
            }).ToArray();
        }

        public int Insert()
        {
            Id = Db.NextId(null, "DOC_NUM03", "ID");
            Db.Exec(null, "INSERT INTO DOC_NUM03 (ID, CVE_DOC, PLANTILLA, NOMBRE, DATO_NUM, DOCUMENTACION, O_NUM, TIPO_SEC, CMPBASE, COORD_Y, IDX_TAB, C_NUM) " +
                "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11)",
                Id, Cve_Doc, Plantilla, Nombre, Dato_Num, Documentacion, O_Num, Tipo_Sec, CmpBase, Coord_Y, Idx_Tab, C_Num);
            return Id;
        }
    }

    /// <summary>The books of a project: dbCONF_BLOQ holds each book, dbMAESTRA its header and detail tables.</summary>
    public class CLS_Book
    {
        public string ConnectionString { get; set; }

        public bool ChkifBookExists(string bookName) =>
            Db.Int(Db.Scalar(ConnectionString, "SELECT COUNT(*) FROM dbCONF_BLOQ WHERE DES_BLOQ = @p0", bookName)) > 0;

        public CLS_BookInfo GetBook(string bookName)
        {
            var table = Db.Table(ConnectionString, "SELECT b.CVE_BLOQ, b.DES_BLOQ, b.DESCRIPCION, b.FOL_INI, b.FOL_ACT, b.CVE_DOC, b.ES_MODULO, b.ES_INTERNO, b.ES_MENSUAL, " +
                "m.TAB_ENC, m.TAB_DET FROM dbCONF_BLOQ b INNER JOIN dbMAESTRA m ON m.CVE_BLOQ = b.CVE_BLOQ WHERE b.DES_BLOQ = @p0 AND b.ESTATUS = 'A'", bookName);
            if (table.Rows.Count == 0) return null;
            DataRow r = table.Rows[0];
            return new CLS_BookInfo
            {
                Id = Db.Int(r["CVE_BLOQ"]), Name = Db.Str(r["DES_BLOQ"]), Description = Db.Str(r["DESCRIPCION"]), InitialFolio = Db.Int(r["FOL_INI"]),
                ActualFolio = Db.Int(r["FOL_ACT"]), TemplateId = Db.Int(r["CVE_DOC"]), IsForModule = Db.Bool(r["ES_MODULO"]), IsInternalBook = Db.Bool(r["ES_INTERNO"]),
                isMonthlyBook = Db.Bool(r["ES_MENSUAL"]), HeaderTableName = Db.Str(r["TAB_ENC"]), DetailTableName = Db.Str(r["TAB_DET"])
            };
        }

        /// <summary>Registers the book (its tables default to NAME_ENC / NAME_DET); returns its Id.</summary>
        public int Save(CLS_BookInfo book)
        {
            book.HeaderTableName = book.HeaderTableName ?? book.Name + "_ENC";
            book.DetailTableName = book.DetailTableName ?? book.Name + "_DET";
            if (book.Id > 0)
            {
                Db.Exec(ConnectionString, "UPDATE dbCONF_BLOQ SET DES_BLOQ = @p0, DESCRIPCION = @p1, CVE_DOC = @p2, ES_MODULO = @p3, ES_INTERNO = @p4, ES_MENSUAL = @p5 WHERE CVE_BLOQ = @p6",
                    book.Name, book.Description, book.TemplateId, book.IsForModule, book.IsInternalBook, book.isMonthlyBook, book.Id);
                return book.Id;
            }
            book.Id = Db.NextId(ConnectionString, "dbCONF_BLOQ", "CVE_BLOQ");
            Db.Exec(ConnectionString, "INSERT INTO dbCONF_BLOQ (CVE_BLOQ, DES_BLOQ, DESCRIPCION, ESTATUS, FOL_INI, FOL_ACT, CVE_DOC, ES_MODULO, ES_INTERNO, ES_MENSUAL) " +
                "VALUES (@p0, @p1, @p2, 'A', @p3, @p4, @p5, @p6, @p7, @p8)",
                book.Id, book.Name, book.Description, book.InitialFolio, book.ActualFolio, book.TemplateId, book.IsForModule, book.IsInternalBook, book.isMonthlyBook);
            Db.Exec(ConnectionString, "INSERT INTO dbMAESTRA (CVE_BLOQ, TAB_ENC, TAB_DET) VALUES (@p0, @p1, @p2)", book.Id, book.HeaderTableName, book.DetailTableName);
            return book.Id;
        }

        /// <summary>Creates the book's header table with the fixed fields and its template's fields, and its detail table; 1, or -1 on failure.</summary>
        public int CreateNormalBookTables(CLS_BookInfo book)
        {
            try
            {
                var columns = new List<string>();
                columns.AddRange(CLS_DOC_GRL01.SimpleHelp_FindBy(new CLS_DOC_GRL01 { Cve_Doc = book.TemplateId }).Select(f =>
                    f.Nombre + (f.F_Obs == "1" ? " DATETIME" : f.F_Obs == "3" ? " BIT" : $" NVARCHAR({(f.Longitud > 0 ? f.Longitud : 250)})")));
                columns.AddRange(CLS_Doc_Num03.SimpleHelp_FindBy(new CLS_Doc_Num03 { Cve_Doc = book.TemplateId }).Select(f => f.Nombre + " DECIMAL(18, 4)"));
                CreateTables(book.Id, columns);
                return 1;
            }
            catch (Exception)
            {
                return -1;
            }
        }

        public bool CreateBookTablesOnlyFixedFields(int bookId)
        {
            CreateTables(bookId, new List<string>());
            return true;
        }

        private void CreateTables(int bookId, List<string> columns)
        {
            var tables = Db.Table(ConnectionString, "SELECT TAB_ENC, TAB_DET FROM dbMAESTRA WHERE CVE_BLOQ = @p0", bookId).Rows[0];
            string fields = string.Concat(columns.Select(c => ", " + c));
            Db.Exec(ConnectionString, $"CREATE TABLE {tables["TAB_ENC"]} (NUM_DOC INT NOT NULL, USUARIO NVARCHAR(20), CVE_BLOQ INT{fields})");
            Db.Exec(ConnectionString, $"CREATE TABLE {tables["TAB_DET"]} (NUM_DOC INT NOT NULL, RENGLON INT)");
        }
    }

    public class CLS_MAESTRA
    {
        public string GetHeaderTableName(string bookName) => TableOf(bookName, "TAB_ENC");
        public string GetDetailTableName(string bookName) => TableOf(bookName, "TAB_DET");

        private static string TableOf(string bookName, string column) =>
            Db.Str(Db.Scalar(null, $"SELECT m.{column} FROM dbMAESTRA m INNER JOIN dbCONF_BLOQ b ON m.CVE_BLOQ = b.CVE_BLOQ WHERE b.DES_BLOQ = @p0 AND b.ESTATUS = 'A'", bookName)) ?? "";
    }

    /// <summary>Runs SQL on the system connection of the global configuration.</summary>
    public class CLS_BaseDataObject
    {
        public DataTable ExecuteDatatable(string sql, IDataParameter[] parameters, IDbTransaction transaction) =>
            SqlHelper.ExecuteDatatable(sql, PROCNASA.GLOBAL.CONFIG.SystemConnectionString);
    }
}

namespace LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
{
    public static class SQLDisconectedSchema
    {
        public static DataTable ExecuteDatatable(string sql, string connectionString) => SqlHelper.ExecuteDatatable(sql, connectionString);
    }
}
