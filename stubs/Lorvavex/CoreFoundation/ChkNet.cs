// Stand-in for the maker's framework: projects (the local list Projects.sys), the licence-service client, and installed satellites.
// The licence service cannot be reached: its client answers that it is not active and refuses every request.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Serialization;
using LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects;
using LORVAVEX.PROCNASA.DataAccess;

namespace LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
{
    /// <summary>A project: its eBook (system), password and Estuder databases, with the server and credentials of each.</summary>
    public class CLS_ProjectInfo
    {
        public int Id { get; set; }
        public int IdSerial { get; set; }
        public string ConfigurationName { get; set; }
        public string ProjectKey { get; set; }
        public string Exe_Version { get; set; }
        public string EbookServer { get; set; }
        public string EbookUser { get; set; }
        public string EbookPassword { get; set; }
        public string EbookDatabase { get; set; }
        public string PasswordServer { get; set; }
        public string PasswordUser { get; set; }
        public string PasswordPassword { get; set; }
        public string PasswordDatabase { get; set; }
        public string EstuderDatabase { get; set; }
        public string LicenseObjectId { get; set; }
        public string LicenseSerial { get; set; }
    }

    public class CLS_SatelliteInfo
    {
        public string ProgramCode { get; set; }
        public bool IsActive { get; set; }
    }
}

namespace LORVAVEX.MINETRA.CoreFoundation.ConsoftLicenseService
{
    public class AuthSoapHd
    {
        public string UserName { get; set; }
        public string Password { get; set; }
    }

    /// <summary>A project as the licence server describes it.</summary>
    public class CLS_ProjectInfo
    {
        public int Id { get; set; }
        public string ConfigurationName { get; set; }
        public string EbookDatabase { get; set; }
        public string EstuderDatabsase { get; set; }
        public string PasswordDatabase { get; set; }
        public string PasswordServer { get; set; }
        public string PasswordUser { get; set; }
        public string PasswordPassword { get; set; }
        public string LicenseObjectId { get; set; }
    }

    /// <summary>SOAP client of the maker's licence server, which is not reachable here: it refuses every request.</summary>
    public class Service : IDisposable
    {
        public AuthSoapHd AuthSoapHdValue { get; set; }

        public CLS_ProjectInfo GetProject(int id)
        {
            throw new InvalidOperationException("El servicio de licencias no está disponible.");
        }

        public void Dispose() { }
    }
}

namespace LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
{
    /// <summary>The projects listed in Projects.sys, beside the program.</summary>
    public class CLS_Project
    {
        public const string ProjectsFile = "Projects.sys";

        public List<CLS_ProjectInfo> DeserializeProjects()
        {
            string file = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ProjectsFile);
            if (!File.Exists(file)) return new List<CLS_ProjectInfo>();
            using (var reader = File.OpenRead(file))
                return (List<CLS_ProjectInfo>)new XmlSerializer(typeof(List<CLS_ProjectInfo>)).Deserialize(reader);
        }

        /// <summary>The configuration of the project: its databases on its server, with its credentials.</summary>
        public PROCNASA.BusinessLayer.CLS_Config99 GetConnectionStringsObject(CLS_ProjectInfo project)
        {
            var config = new PROCNASA.BusinessLayer.CLS_Config99
            {
                Server = project.PasswordServer, Username = project.PasswordUser, Password = project.PasswordPassword, DbSystem = project.EbookDatabase,
                DbPass = project.PasswordDatabase, DbEstuder = project.EstuderDatabase, ProjectName = project.ConfigurationName, ProjectCode = project.Id.ToString()
            };
            config.SystemConnectionString = SqlHelper.BuildSQLConnectionString(config.Server, config.Username, config.Password, config.DbSystem);
            config.PassConnectionString = SqlHelper.BuildSQLConnectionString(config.Server, config.Username, config.Password, config.DbPass);
            config.EstuderConnectionString = SqlHelper.BuildSQLConnectionString(config.Server, config.Username, config.Password, config.DbEstuder);
            return config;
        }

        /// <summary>The listed project with that Id, or Nothing.</summary>
        public CLS_ProjectInfo GetProjectFromSys(int id) => DeserializeProjects().FirstOrDefault(p => p.Id == id);
    }

    /// <summary>Client of the maker's licence server, which is not reachable here.</summary>
    public class CLS_LicenseServiceProxy
    {
        public bool LicenseServiceActive() => false;

        public CLS_ProjectInfo GetProject(int id)
        {
            throw new InvalidOperationException("El servicio de licencias no está disponible.");
        }
    }

    /// <summary>The satellites installed in a project.</summary>
    public class CLS_SatelliteBAL
    {
        public string ConnectionString { get; set; }

        public CLS_SatelliteInfo GetSatellite(string programCode)
        {
            var table = Db.Table(ConnectionString, "SELECT CODIGO, ACTIVO FROM dbSATELITES WHERE CODIGO = @p0", programCode);
            if (table.Rows.Count == 0) return null;
            return new CLS_SatelliteInfo { ProgramCode = Db.Str(table.Rows[0]["CODIGO"]), IsActive = Db.Bool(table.Rows[0]["ACTIVO"]) };
        }
    }
}
