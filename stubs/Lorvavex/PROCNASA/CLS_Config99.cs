// Stand-in for the maker's framework: the system and corporate configuration, read from a plain XML file
// named after the configuration (<name>.xml, matched without regard to case) in the given folder.
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace LORVAVEX.PROCNASA.BusinessLayer
{
    public abstract class CLS_ConfigFile
    {
        protected CLS_ConfigFile(string name, string path)
        {
            Name = name;
            Path = string.IsNullOrEmpty(path) ? AppDomain.CurrentDomain.BaseDirectory : path;
        }

        public string Name { get; }
        public string Path { get; }

        /// <summary>The configuration file's values, by element name.</summary>
        protected XElement ReadFile()
        {
            string file = Directory.Exists(Path)
                ? Directory.GetFiles(Path).FirstOrDefault(f => string.Equals(System.IO.Path.GetFileName(f), Name + ".xml", StringComparison.OrdinalIgnoreCase))
                : null;
            if (file == null) throw new FileNotFoundException($"No se encontró el archivo de configuración {Name}.xml en {Path}");
            return XElement.Load(file);
        }

        protected static string Value(XElement root, string element) => (string)root.Element(element) ?? "";
    }

    public class CLS_Config99 : CLS_ConfigFile
    {
        public CLS_Config99() : this("Lorvavex") { }
        public CLS_Config99(string name) : this(name, null) { }
        public CLS_Config99(string name, string path) : base(name, path) { }

        public string Server { get; set; }
        public string DbSystem { get; set; }
        public string DbPass { get; set; }
        public string DbEstuder { get; set; }
        public string Username { get; set; }
        public string UsernameEstuder { get; set; }
        public string Password { get; set; }
        public string ProjectName { get; set; }
        public string SystemConnectionString { get; set; }
        public string PassConnectionString { get; set; }
        public string EstuderConnectionString { get; set; }
        public string CONN_STRING_SIST { get; set; }
        public string CONN_STRING_PASS { get; set; }
        public string CONN_STRING_BOOK { get; set; }
        public string CLAVE_SISTEMA { get; set; }
        public string LicenseCode { get; set; }
        public string ProjectCode { get; set; }
        public string LicenseObjectId { get; set; }
        public string LicenseSerial { get; set; }

        /// <summary>Reads the server, databases, credentials and starting project, and builds the three connection strings from them.</summary>
        public void Read()
        {
            XElement root = ReadFile();
            ProjectCode = Value(root, "ProjectCode");
            Server = Value(root, "Server");
            DbSystem = Value(root, "DbSystem");
            DbPass = Value(root, "DbPass");
            DbEstuder = Value(root, "DbEstuder");
            Username = Value(root, "Username");
            Password = Value(root, "Password");
            ProjectName = Value(root, "ProjectName");
            SystemConnectionString = ConnectionString(DbSystem);
            PassConnectionString = ConnectionString(DbPass);
            EstuderConnectionString = ConnectionString(DbEstuder);
        }

        private string ConnectionString(string database) => string.IsNullOrEmpty(Username)
            ? $"Persist Security Info=False; Integrated Security=True; Initial Catalog={database}; Server={Server}"
            : $"server={Server};uid={Username};pwd={Password};database={database}";
    }

    /// <summary>The corporate configuration.</summary>
    public class CLS_ConfigCorp : CLS_ConfigFile
    {
        public CLS_ConfigCorp(string name, string path) : base(name, path) { }

        public string DbConsoftDataBase { get; set; }

        public void Read() => DbConsoftDataBase = Value(ReadFile(), "DbConsoftDataBase");
    }
}
