/*
 * Runs a SOAP web service that takes a base64-encoded CFDI XML invoice for a company RFC and
 * imports it into that company's database. SetCFDI checks the SOAP header credentials against
 * appSettings, resolves the company's project in Config.xml, and loads the license. It then holds
 * a static lock while it sets process-wide connection globals, parses the XML, checks that the
 * UUID and the issuer or receiver RFC match the request, and writes the file to a temporary upload
 * folder. SaveXml reads that file back into a DataRow, ConfigureConnectionString picks a per-RFC
 * connection, and ImportXMLDataToDataBase branches on CFDI version 2.2, 3.2 or 3.3 to save the
 * master, comprobante, tax, payroll, payment and foreign-trade records. Import failures raised as
 * GuarDataWSException come back as an error result rather than a SOAP fault.
 */
using Lorvavex.GuarDataWS.Dtos;
using Lorvavex.GuarDataWS.Entities;
using Lorvavex.GuarDataWS.Enums;
using Lorvavex.GuarDataWS.Exceptions;
using LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.Complementos;
using CFDLib.Entities;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using System.Web;
using System.Web.Services;
using System.Web.Services.Protocols;
using cfdv3_3 = LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.cfdv3_3;
using NominaEntity12 = CFDLib.Entities.Complementos.Nomina12.NominaEntity;

namespace Lorvavex.GuarDataWS
{
    /// <summary>
    /// ASMX creates a new instance of this class for each request, so spAuthenticationHeader and
    /// the readonly setting fields are per call; only the static SetCFDILock is shared between
    /// requests.
    /// </summary>
    [WebService(Namespace = "http://tempuri.org/")]
    [WebServiceBinding(ConformsTo = WsiProfiles.BasicProfile1_1)]
    [System.ComponentModel.ToolboxItem(false)]
    public class GuarDataService : System.Web.Services.WebService
    {

        /// <summary>
        /// ASMX fills this from the incoming SOAP header before a method marked with SoapHeader
        /// runs; it stays null when the client sends no such header, which is why both web methods
        /// test for null first.
        /// </summary>
        public AuthSoapHd spAuthenticationHeader;

        /// <summary>
        /// Read once per instance from appSettings; a missing key leaves null here, and
        /// header.UserName.Equals(null) is false, so every call is then rejected as invalid
        /// credentials.
        /// </summary>
        private readonly string userName = ConfigurationManager.AppSettings["UserName"];
        private readonly string password = ConfigurationManager.AppSettings["Password"];
        /// <summary>
        /// Virtual folder for the temporary copies of uploaded XML files; GetFullPath maps it with
        /// Server.MapPath and creates it on demand, and files inside are named after the invoice
        /// UUID.
        /// </summary>
        private readonly string FOLDER_PATH = "~/UploadFiles/XML";
        /// <summary>
        /// Static so that all instances in the process lock the same object; SetCFDI holds it for
        /// the whole import.
        /// </summary>
        private static readonly object SetCFDILock = new object();

        /// <summary>
        /// Lets a client check its credentials without sending data: it succeeds only when the
        /// header is present and both user name and password match the configured values.
        /// </summary>
        [WebMethod(Description = "Método para hacer una prueba de conexión")]
        [SoapHeader("spAuthenticationHeader")]
        public CLS_GuarDataResult TestConnection()
        {
            // string.Equals here is ordinal and case-sensitive, so a user name that differs from
            // the setting only in letter case is rejected.
            if (spAuthenticationHeader == null || !spAuthenticationHeader.UserName.Equals(this.userName) || !spAuthenticationHeader.Password.Equals(this.password))
            {
                return new CLS_GuarDataResult { HasError = true, Message = "Usuario y/o contraseña inválidos" };
            }
            return new CLS_GuarDataResult { Message = "Conexión exitosa." };
        }

        /// <summary>
        /// Validates and imports one invoice. Authentication and argument checks run first and
        /// return early, and the project lookup and license load come next. Everything that touches
        /// the shared globals, the XML content, the temporary file or the database runs inside the
        /// lock. Every check before the import returns a CLS_GuarDataResult with HasError set
        /// instead of throwing.
        /// </summary>
        [WebMethod(Description = "Método para guardar un layout de importación de CFDI")]
        [SoapHeader("spAuthenticationHeader")]
        public CLS_GuarDataResult SetCFDI(string rfcEmpresa, string xml, bool status, string uuid)
        {
            // Same credential test as TestConnection; it has to run before any argument is read so
            // that unauthenticated calls learn nothing about configuration.
            if (spAuthenticationHeader == null || !spAuthenticationHeader.UserName.Equals(userName) || !spAuthenticationHeader.Password.Equals(password))
            {
                return new CLS_GuarDataResult { HasError = true, Message = "Usuario y/o contraseña inválidos" };
            }

            // A missing rfcEmpresa or xml gets the SendError message; a missing uuid does not
            // match the one in the file.
            if (string.IsNullOrWhiteSpace(rfcEmpresa))
            {
                return SendError("RFC empresa");
            }

            // IsBase64File decodes the whole payload only to test it; the same string is decoded
            // again by ReadDataBase64XML for parsing and by SaveXmlFile for the disk copy.
            if (string.IsNullOrWhiteSpace(xml) || !IsBase64File(xml))
            {
                return SendError("XML válido");
            }

            // Upper-casing lets the caller send the RFC in any case, but GetPath compares it
            // exactly with RfcEmpresa in Config.xml, so the RFCs there must be stored in upper
            // case to be found.
            rfcEmpresa = rfcEmpresa.ToUpper();
            uuid = uuid?.ToUpper();
            // GetPath rereads Config.xml on each call and returns an empty string when no Empresa
            // row has this RFC, which is the case tested next.
            string projecTid = GetPath(rfcEmpresa, PathEnum.PROJECT_ID);

            if (string.IsNullOrEmpty(projecTid))
            {
                // Uses SendResult rather than SendError because this message is not phrased as a
                // missing argument.
                return SendResult(true, string.Format("El RFC {0} no se encuentra configurado por favor de contactar a su proveedor.", rfcEmpresa));
            }

            // The proxy turns the numeric project id from Config.xml into the project that
            // supplies the connection strings below; LicenseServiceActive is called on it before
            // GetProject.
            CLS_LicenseServiceProxy license = new CLS_LicenseServiceProxy();

            /** cargar la licencia para hacer las consultas en evrera
             * */
            license.LicenseServiceActive();

            // One request at a time from here on: CONFIG and gUsuario belong to the whole process.
            lock (SetCFDILock)
            {
                // Converts the licensed project returned by GetProject into the connection-strings
                // object that becomes the process-wide CONFIG.
                CLS_Project BalProject = new CLS_Project();
                // This assigns static globals that every request shares, so one request at a time
                // sets them and imports with them; they stay in effect until the next request.
                LORVAVEX.PROCNASA.GLOBAL.CONFIG = BalProject.GetConnectionStringsObject(license.GetProject(Convert.ToInt32(projecTid)));
                // The global user is looked up by a fixed login name, so every request imports
                // under the same user regardless of who authenticated.
                LORVAVEX.PROCNASA.GLOBAL.gUsuario = LORVAVEX.PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_("LORVAVEX");
                // The returned stream starts at position 0, so ReadXml reads the decoded XML from
                // its beginning.
                MemoryStream xmlBase64 = this.ReadDataBase64XML(xml);
                DataSet dataSet = new DataSet();

                /** Error al leer XML */
                try
                {
                    // DataSet.ReadXml infers tables from the document: each element with
                    // attributes or children becomes a table named by its local name and its
                    // attributes become columns, which is what the TimbreFiscalDigital, Emisor and
                    // Receptor lookups below depend on.
                    dataSet.ReadXml(xmlBase64);
                }
                catch (Exception)
                {
                    // Any parse failure, whether malformed XML or bytes that were not XML, is
                    // reported as a bad encoding; the lock is released as the method returns.
                    return SendResult(true, "El codificado del archivo es incorrecto");
                }

                // These lookups assume the XML has TimbreFiscalDigital, Emisor and Receptor elements
                // with at least one row each. When one is missing, the indexer returns null and the
                // call throws outside the try block, which reaches the caller as a SOAP fault rather
                // than a result. Emisor and Receptor are read in the CFDI's own namespace, since a
                // complement such as Nómina 1.2 has nodes of the same names.
                string uuidXML = dataSet.Tables["TimbreFiscalDigital"].Rows[0]["UUID"].ToString().ToUpper();
                string rfcEmisor = dataSet.Tables["Emisor", dataSet.Tables["Comprobante"].Namespace].Rows[0]["Rfc"].ToString().ToUpper();
                string rfcReceptor = dataSet.Tables["Receptor", dataSet.Tables["Comprobante"].Namespace].Rows[0]["Rfc"].ToString().ToUpper();

                // Both sides are upper-cased by now, so a request UUID in lower case still
                // matches; for example "abcd-12" and "ABCD-12" both become "ABCD-12".
                if (!uuidXML.Equals(uuid))
                {
                    return SendError(string.Format("el UUID especificado [{0}] no correspondiente al UUID contenido en el archivo XML [{1}]", uuid, uuidXML));
                }

                // The company may be either side of the invoice: the check passes when the issuer
                // RFC or the receiver RFC equals rfcEmpresa, and fails only when neither does.
                if (!rfcEmisor.Equals(rfcEmpresa) && !rfcReceptor.Equals(rfcEmpresa))
                {
                    return SendError(string.Format("un XML correspondiente a la empresa: {0}", rfcEmpresa));
                }

                // Resolved before the file is written so an unconfigured processed folder stops
                // the request without leaving a file behind; GetPath also creates that folder if
                // it does not exist.
                string processedPath = GetPath(rfcEmpresa, PathEnum.PROCESSED);

                if (string.IsNullOrEmpty(processedPath))
                {
                    return SendResult(true, "Su RFC no se encuentra configurado para utilizar el servicio");
                }

                try
                {
                    // Naming the file after the UUID read from the XML means a later request for
                    // the same UUID overwrites it, since SaveXmlFile opens with FileMode.Create;
                    // the lock keeps two requests from writing it at once.
                    string fileName = uuidXML + ".xml";
                    string filePath = this.SaveXmlFile(xml, fileName);

                    // SaveXml reads the invoice back from this file path, so the file must be written
                    // first. Only GuarDataWSException is caught here, and it deletes the temporary
                    // file too; any other exception escapes the method and leaves the file in place.
                    this.SaveXml(rfcEmpresa, filePath);
                    // The import may already have moved the file into the processed folder;
                    // DeleteXmlFile checks File.Exists first, so nothing fails in that case.
                    this.DeleteXmlFile(fileName);
                }
                catch (GuarDataWSException ex)
                {
                    // The file name is rebuilt from uuidXML because fileName is scoped to the try
                    // block; the result carries the exception's message to the caller.
                    this.DeleteXmlFile(uuidXML + ".xml");
                    return this.SendResult(true, ex.Message);
                }

                // HasError is not set here, so success is reported with whatever default
                // CLS_GuarDataResult gives it, the same as in TestConnection.
                return new CLS_GuarDataResult { Message = "XML guardado con éxito" };
            }
        }

        /// <summary>
        /// Returns true only when Convert.FromBase64String succeeds and yields at least one byte; a
        /// format error is caught and turned into false instead of escaping.
        /// </summary>
        private bool IsBase64File(string xml)
        {
            try
            {
                Byte[] bytes = Convert.FromBase64String(xml);

                if (bytes == null || bytes.Length == 0)
                {
                    return false;
                }
            }
            catch (Exception)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Decodes the base64 text, reads the bytes as UTF-8, swaps the two listed character
        /// sequences for ü and Ü, and re-encodes the text as UTF-8. The result is what both the
        /// parser and the saved file see, so the file on disk matches what was checked.
        /// </summary>
        private MemoryStream ReadDataBase64XML(string xml)
        {
            Byte[] bytes = Convert.FromBase64String(xml);
            // Byte sequences that are not valid UTF-8 become replacement characters here rather
            // than raising an error, so a bad encoding surfaces later as a parse failure or as odd
            // text.
            string originalText = UTF8Encoding.UTF8.GetString(bytes, 0, bytes.Length);

            /** quitar la codificacion del texto para que se muestren los acentos */
            originalText = originalText.Replace("Ã¼", "ü").Replace("Ãœ", "Ü");

            // MemoryStream over a byte array starts at position 0, so callers can read or copy it
            // without seeking.
            MemoryStream stream = new MemoryStream(UTF8Encoding.UTF8.GetBytes(originalText));
            return stream;
        }

        /// <summary>
        /// Wraps an already decoded XML string as a UTF-8 stream for DataSet.ReadXml; the 3.2
        /// payroll branch uses it to re-parse the XML stored on the master object.
        /// </summary>
        private MemoryStream ReadDataStringXml(string xml)
        {
            MemoryStream stream = new MemoryStream(UTF8Encoding.UTF8.GetBytes(xml));
            return stream;
        }

        /// <summary>
        /// Writes the cleaned XML under the validated upload path and returns the absolute file
        /// path, which SaveXml hands on as the location the import reads the invoice from.
        /// </summary>
        private string SaveXmlFile(string xml, string fileName)
        {
            // GetFullPath throws GuarDataWSException for a name that would leave the upload
            // folder, and SetCFDI turns that into an error result.
            string filePath = this.GetFullPath(fileName);

            MemoryStream memoryStream = this.ReadDataBase64XML(xml);
            FileStream fileStream = new FileStream(filePath, FileMode.Create, FileAccess.Write);

            /** guardar el archivo XML */
            memoryStream.WriteTo(fileStream);
            // Closing flushes the bytes to disk before SaveXml opens the same path for reading.
            fileStream.Close();
            memoryStream.Close();

            return filePath;
        }

        /// <summary>
        /// Does nothing when the file is absent; GetFullPath is called twice and each call
        /// validates the name and creates the folder if needed.
        /// </summary>
        private void DeleteXmlFile(string fileName)
        {
            if (File.Exists(this.GetFullPath(fileName)))
            {
                File.Delete(this.GetFullPath(fileName));
            }
        }

        /// <summary>
        /// Maps the upload folder, creates it if needed and accepts only a plain file name directly
        /// inside it. For "X.xml" the parent of the full path equals the base folder, so it is
        /// returned. For "..\X.xml" the normalized parent is the folder above, and for "sub\X.xml"
        /// it is a subfolder, so both throw GuarDataWSException. A rooted name makes Path.Combine
        /// return that name alone, so it is rejected too unless it points into this same folder.
        /// </summary>
        private string GetFullPath(string fileName)
        {
            string path = this.Server.MapPath(FOLDER_PATH);

            this.CreateFolderPath(path);

            // Path.GetDirectoryName returns a directory without a trailing separator, so the base
            // is trimmed the same way or the comparison below would never match.
            string basePath = Path.GetFullPath(path).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar);
            string fullPath = Path.GetFullPath(Path.Combine(basePath, fileName));

            // The comparison ignores case, so the two paths match even when they differ only in
            // letter case, for example in the drive letter.
            if (!string.Equals(Path.GetDirectoryName(fullPath), basePath, StringComparison.OrdinalIgnoreCase))
            {
                throw new GuarDataWSException(string.Format("El nombre de archivo no es válido [{0}]", fileName));
            }

            return fullPath;
        }

        /// <summary>
        /// Directory.CreateDirectory also creates any missing parent folders and does nothing for
        /// an existing one; the Exists test only skips the call.
        /// </summary>
        private void CreateFolderPath(string directory)
        {
            if (!Directory.Exists(directory))
            {
                Directory.CreateDirectory(directory);
            }
        }

        /// <summary>
        /// Builds an empty table with the expected columns and asks CLS_IoXMLBAL to read the saved
        /// file into one row of it, using the date type and import-error path from the general
        /// configuration. A non-empty ResultMessage is thrown as GuarDataWSException. Otherwise the
        /// row, the foreign-trade data taken from the same reader and the processed and error
        /// folders go to ConfigureConnectionString. A null row imports nothing and returns
        /// normally.
        /// </summary>
        private void SaveXml(string rfc, string filePath)
        {
            /** Instancias  */
            CLS_IoXMLBAL IO = new CLS_IoXMLBAL();
            CLS_GeneralConfigBAL BalConfig = new CLS_GeneralConfigBAL();

            /** Crear DataTable */
            DataTable dtFiles = this.CreateDataTable();

            // Passed by ref, so GetXmlFileInfo may replace this object; the instance it leaves
            // behind is the one the import later updates with IdgMaestra and Message.
            CLS_BitacoraInfo EntityBitacora = new CLS_BitacoraInfo();

            DataRow row = IO.GetXmlFileInfo(BalConfig.GetGeneralConfig()
                .TipoFecha, filePath, BalConfig.GetGeneralConfig().ImportErrorPath, dtFiles, ref EntityBitacora);

            if (row != null)
            {
                // A message at this point means the reader rejected the file; it reaches the
                // caller through SetCFDI's catch, which also removes the temporary file.
                if (!string.IsNullOrEmpty(row["ResultMessage"].ToString()))
                {
                    throw new GuarDataWSException(row["ResultMessage"].ToString());
                }

                // Taken from the same CLS_IoXMLBAL instance after it read the file, so the
                // complement list comes from that same invoice.
                IList<CLS_ComercioExteriorInfo> objComplementoExterior = IO.ComplementoComercioExteriorInfoFile;

                /** Configurar connection string */
                this.ConfigureConnectionString(IO.ConnectionString, this.GetRowValue(row, "RFCEmisor"), this.GetRowValue(row, "RFCReceptor"), objComplementoExterior, row, EntityBitacora, GetPath(rfc, PathEnum.PROCESSED), GetPath(rfc, PathEnum.ERROR));
            }
        }

        /// <summary>
        /// Defines the columns GetXmlFileInfo fills, all of type string because Add is given only a
        /// name. Later code reads them by name through GetRowValue. A name lookup such as "UUID"
        /// also finds the "uuid" column, because DataColumnCollection falls back to a
        /// case-insensitive match when no exact name exists.
        /// </summary>
        private DataTable CreateDataTable()
        {
            DataTable dt = new DataTable();

            dt.Columns.Add("FechaFacturacion");
            dt.Columns.Add("FechaTimbrado");
            dt.Columns.Add("IsValid");
            dt.Columns.Add("Origen");
            dt.Columns.Add("uuid");
            dt.Columns.Add("Serie");
            dt.Columns.Add("RFCEmisor");
            dt.Columns.Add("RFCReceptor");
            dt.Columns.Add("RazonSocialEmisor");
            dt.Columns.Add("RazonSocialReceptor");
            dt.Columns.Add("Subtotal");
            dt.Columns.Add("FullFileName");
            dt.Columns.Add("Iva");
            dt.Columns.Add("Total");
            dt.Columns.Add("XML");
            dt.Columns.Add("Folio");
            dt.Columns.Add("TipoComprobante");
            // Carries the reader's rejection message first and is later overwritten with progress
            // text such as "Creando detalle.." and "Importado ok" as records are saved.
            dt.Columns.Add("ResultMessage");
            dt.Columns.Add("FileName");
            dt.Columns.Add("IdBitacora");
            dt.Columns.Add("Anio");
            dt.Columns.Add("Mes");
            dt.Columns.Add("Moneda");
            dt.Columns.Add("TipoCambio");
            dt.Columns.Add("Sucursal");
            dt.Columns.Add("Version");
            dt.Columns.Add("FormaDePago");
            dt.Columns.Add("MetodoDePago");
            // Receives the id of the saved master record so the row reflects the import's result.
            dt.Columns.Add("IdgMaestra");

            return dt;
        }

        /// <summary>
        /// Configura la cadena de conexión
        /// construye la cadena de conexión si esta cadena es diferente 
        /// a la cadena que se recibió por parámetro
        /// </summary>
        /// <param name="connectionString"></param>
        /// <param name="rfcEmisor"></param>
        /// <param name="rfcReceptor"></param>
        /// <param name="row"></param>
        /// <param name="bitacoraInfo"></param>
        /// <param name="complementoExterior"></param>
        private void ConfigureConnectionString(string connectionString, string rfcEmisor,
            string rfcReceptor,
            IList<CLS_ComercioExteriorInfo> complementoExterior, DataRow row,
            CLS_BitacoraInfo bitacoraInfo, string processedPath, string errorPath)
        {
            /** Instancia */
            CLS_ComConBAL BalComCon = new CLS_ComConBAL();

            /** Cargar los datos con la lista con los datos de conexión */
            IList<CLS_CompConInfo> compCon = BalComCon.GetEntityObjects();

            /** Asigno Conn, variable con datos de conexión */
            string connEmisor = string.Empty;
            // Both start empty so the test below can tell whether any configured entry matched.
            string connReceptor = string.Empty;

            // Scans every configured company connection; when several entries share an RFC the
            // last one wins. Because of the else-if, an entry that matches the issuer is never
            // also tested against the receiver. For example, with issuer A, receiver B and entries
            // [B→c1, A→c2], connEmisor becomes c2 and connReceptor c1.
            foreach (CLS_CompConInfo objCompConInfo in compCon)
            {
                // Ordinal, case-sensitive comparison against the RFCs the reader put in the row,
                // so configured RFCs must match their case exactly.
                if (objCompConInfo.RFC.Equals(rfcEmisor))
                {
                    connEmisor = objCompConInfo.Conn;
                }
                else if (objCompConInfo.RFC.Equals(rfcReceptor))
                {
                    connReceptor = objCompConInfo.Conn;
                }
            }

            // Priority is the issuer's connection, then the receiver's, then the reader's own
            // ConnectionString when neither RFC has an entry.
            if (!string.IsNullOrEmpty(connEmisor) || !string.IsNullOrEmpty(connReceptor))
            {
                // When both sides matched, the issuer's database receives the import and the
                // receiver's connection is ignored.
                this.ImportXMLDataToDataBase(!string.IsNullOrEmpty(connEmisor) ? connEmisor : connReceptor, complementoExterior,
                    row, bitacoraInfo, processedPath, errorPath);
            }
            else
            {
                // Fallback when no configured company matches either RFC: the import uses the
                // connection string the reader exposed.
                this.ImportXMLDataToDataBase(connectionString, complementoExterior,
                    row, bitacoraInfo, processedPath, errorPath);
            }
        }

        /// <summary>
        /// Importar una serie de XML cada uno en la base de datos indicada
        /// por el connectionString
        /// </summary>
        /// <param name="connectionString"></param>
        /// <param name="complementoExterior"></param>
        /// <param name="row"></param>
        /// <param name="bitacoraInfo"></param>
        private void ImportXMLDataToDataBase(string connectionString, IList<CLS_ComercioExteriorInfo> complementoExterior,
            DataRow row, CLS_BitacoraInfo bitacoraInfo, string processedPath, string errorPath)
        {
            /** Instanciar los métodos de la capa de negocios */
            CLS_gMaestraBAL BalgMaestra = new CLS_gMaestraBAL();
            // Every business object below is pointed at the same chosen connection, so the
            // duplicate check and all the writes of this import go to one database.
            BalgMaestra.ConnectionString = connectionString;

            CLS_gComprobanteBAL BalgComprobante = new CLS_gComprobanteBAL();
            BalgComprobante.ConnectionString = connectionString;

            CLS_BitacoraBAL BalBitacora = new CLS_BitacoraBAL();
            BalBitacora.ConnectionString = connectionString;

            CLS_gTrasladosBAL BalgdTraslados = new CLS_gTrasladosBAL();
            BalgdTraslados.ConnectionString = connectionString;

            CLS_gRetencionesBAL BalgdRetenciones = new CLS_gRetencionesBAL();
            BalgdRetenciones.ConnectionString = connectionString;

            CLS_IoXMLBAL IO = new CLS_IoXMLBAL();
            IO.ConnectionString = connectionString;




            /** vefificar si el comprobante no existe */
            if (!BalgMaestra.ExistComprobante(this.GetRowValue(row, "UUID")))
            {

                /** versión del cfdi */
                string version = this.GetRowValue(row, "Version");

                // The row's Version is compared as an exact string: "2.2", "3.2" and "3.3" each
                // have their own branch, any other value throws with that version in the message,
                // and an already registered UUID throws before the version is looked at.
                if (version.Equals("2.2"))
                {
                    /** Crear objeto de tipo gMaestraInfo */
                    CLS_gMaestraInfo gMaestraObject = CLS_IoXMLBAL.CreategMaestraObject(row);
                    // Parses the saved file again into the 2.2 object model; its concepts and tax
                    // collections decide what is written below.
                    LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.cfdv2_2.Comprobante comprobante2_2 = LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.cfdv2_2.Comprobante.LoadFromFile(this.GetRowValue(row, "FullFileName"));

                    if (gMaestraObject == null)
                    {
                        throw new GuarDataWSException("No se ha podido crear el objeto gMaestraInfo");
                    }

                    /** SI EL TIPO DE ORIGEN ES DE NÓMINA REALIZAMOS OTRO PROCESO */
                    CLS_ReciboBAL balRecibo = new CLS_ReciboBAL();

                    // Exact, accent-sensitive match on the origin text the row factory produced;
                    // only payroll receipts take this extra step.
                    if (gMaestraObject.Origen.Equals("Recibos de Nómina"))
                    {
                        string NominaVersion = string.Empty;
                        // The receipt Save returns the payroll key stored on the master object,
                        // and FillgMaestraObjectWithRecibo then copies receipt data into the
                        // master object before it is saved.
                        gMaestraObject.ClaveNomina = balRecibo.Save(this.GetRowValue(row, "FullFileName"), comprobante2_2, ref NominaVersion, gMaestraObject.uuid);
                        // Uses the first concept's description as the payroll type, so at least
                        // one concept must be present.
                        gMaestraObject.TipoNomina = comprobante2_2.Conceptos[0].descripcion;
                        balRecibo.FillgMaestraObjectWithRecibo(ref gMaestraObject, this.GetRowValue(row, "FullFileName"));
                    }

                    // Save returns the new master id; a value of 0 or less skips all detail rows
                    // and the move, and the method still returns normally, so SetCFDI reports
                    // success.
                    int lastID = BalgMaestra.Save(gMaestraObject, this.GetRowValue(row, "FullFileName"), null);
                    if (lastID > 0)
                    {
                        // The version argument tells the factory which layout to read from the
                        // row; the new master id links the comprobante to it.
                        CLS_gComprobanteInfo gComprobanteObject = CLS_IoXMLBAL.CreategComprobanteObject(row, lastID, "2.2", string.Empty);
                        if (gComprobanteObject == null)
                        {
                            throw new GuarDataWSException("Se ha producido un error por lo que no he podido guardar la informacion del comprobante.");
                        }

                        BalgComprobante.Save(gComprobanteObject);
                        // Tax rows are built only when the parsed invoice has entries of that
                        // kind, and every built row is tied to the new master id.
                        if (comprobante2_2.Impuestos.Retenciones.Count > 0)
                        {
                            IList<CLS_gRetencionesInfo> listRetenciones = CLS_IoXMLBAL.ImpuestosRetencionesComprobante(row, lastID, "2.2");
                            foreach (CLS_gRetencionesInfo gRetencionesObject in listRetenciones)
                            {
                                BalgdRetenciones.Save(gRetencionesObject);
                            }

                        }
                        if (comprobante2_2.Impuestos.Traslados.Count > 0)
                        {
                            IList<CLS_gTrasladosInfo> listImpuestoLocales = CLS_IoXMLBAL.ImpuestosTrasladosComprobante(row, lastID, "2.2");
                            foreach (CLS_gTrasladosInfo gTrasladosObject in listImpuestoLocales)
                            {
                                BalgdTraslados.Save(gTrasladosObject);
                            }
                        }
                        // ResultMessage must be empty here, since SaveXml throws when it is not,
                        // so the log message set next is an empty string.
                        bitacoraInfo.IdgMaestra = lastID;
                        bitacoraInfo.Message = this.GetRowValue(row, "ResultMessage");

                        // Moves the file into the processed folder; the format "_yyyyMM" yields an
                        // underscore, a four-digit year and a two-digit month from the invoice
                        // date.
                        CLS_IoXMLBAL.Movexml(this.GetRowValue(row, "FullFileName"), processedPath,
                            gComprobanteObject.InvoiceDate.ToString("_yyyyMM"));

                        /** End if ok */
                    }
                }
                else if (version.Equals("3.2"))
                {

                    /** Crear objeto de tipo gMaestraInfo */
                    CLS_gMaestraInfo gMaestraObject = CLS_IoXMLBAL.CreategMaestraObject(row);

                    LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.cfdv3_2.Comprobante comprobante3_2 = LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.cfdv3_2.Comprobante.LoadFromFile(this.GetRowValue(row, "FullFileName"));

                    if (gMaestraObject == null)
                    {
                        throw new GuarDataWSException("No se ha podido crear el objeto gMaestraInfo");
                    }
                    // The 3.2 header discount is copied onto the master object before any payroll
                    // logic may replace it.
                    gMaestraObject.Descuento = System.Convert.ToDouble(comprobante3_2.descuento);

                    /** SI EL TIPO DE ORIGEN ES DE NÓMINA REALIZAMOS OTRO PROCESO */
                    CLS_ReciboBAL balRecibo = new CLS_ReciboBAL();
                    // Unlike the other business objects, the receipt object gets its connection
                    // here, so payroll writes in this branch go to the same database as the
                    // master.
                    balRecibo.ConnectionString = connectionString;

                    // Passed by ref so the local-tax value computed from the parsed invoice is
                    // stored on the master object before it is saved.
                    IO.SetImpuestoISH(ref gMaestraObject, comprobante3_2);
                    if (gMaestraObject.Origen.Equals("Recibos de Nómina"))
                    {
                        string NominaVersion = string.Empty;
                        gMaestraObject.ClaveNomina = balRecibo.Save(this.GetRowValue(row, "FullFileName"), comprobante3_2, ref NominaVersion, gMaestraObject.uuid);
                        gMaestraObject.TipoNomina = comprobante3_2.Conceptos[0].descripcion;

                        // The receipt version reported by Save picks the filler: "1.2" uses the
                        // 1.2 reader and every other value uses the generic one.
                        if (NominaVersion.Equals("1.2"))
                        {
                            balRecibo.FillgMaestraObjectWithRecibo12(ref gMaestraObject, this.GetRowValue(row, "FullFileName"));
                        }
                        else
                        {
                            balRecibo.FillgMaestraObjectWithRecibo(ref gMaestraObject, this.GetRowValue(row, "FullFileName"));
                        }

                        // A 1.1 receipt can hold several employee entries; each becomes its own
                        // master and comprobante record, and the method then returns early so the
                        // single-record save further down does not run. If the 1.1 check or the
                        // list comes up empty, control falls through to that single-record save.
                        if (NominaVersion.Equals("1.1"))
                        {
                            DataSet dataSet = new DataSet();

                            // Re-parses the XML text held on the master object; malformed text
                            // throws here and is not a GuarDataWSException, so it escapes
                            // SetCFDI's catch.
                            dataSet.ReadXml(ReadDataStringXml(gMaestraObject.XML));

                            if (dataSet != null && dataSet.Tables.Contains("Nomina") && dataSet.Tables["Nomina"].Rows.Count > 0
                                && dataSet.Tables["Nomina"].Columns.Contains("Version")
                                && dataSet.Tables["Nomina"].Rows[0]["Version"].ToString().Equals("1.1"))
                            {
                                // Builds one entity per employee entry from the parsed 3.2
                                // invoice.
                                IList<NominaEntity> nominaList = balRecibo.CreateNominaObject_List("",comprobante3_2);

                                if (nominaList != null && nominaList.Count > 0)
                                {
                                    List<string> clvNominaList = new List<string>();

                                    // count numbers the entries: the first keeps the original UUID
                                    // and later ones get a suffix. For UUID U and three entries
                                    // this gives U, U-1 and U-2.
                                    int count = 0;
                                    string uuidAux = gMaestraObject.uuid;
                                    

                                    foreach (NominaEntity nominaEntity in nominaList)
                                    {


                                        // Reset for each entry so totals from one employee never
                                        // carry into the next.
                                        decimal totalPercepciones = 0;
                                        decimal totalNeto = 0;
                                        decimal totalTaxes = 0;
                                        
                                        if (nominaEntity.PercepcionesEntity != null)
                                        {
                                            // Perceptions are exempt plus taxed amounts;
                                            // deductions are summed the same way, and the net is
                                            // their difference. For example, 1000 exempt and 4000
                                            // taxed with deductions of 500 and 300 give a subtotal
                                            // of 5000, taxes of 800 and a total of 4200.
                                            totalPercepciones = (nominaEntity.PercepcionesEntity.TotalExento + nominaEntity.PercepcionesEntity.TotalGravado);
                                        }
                                        
                                        if (nominaEntity.DeduccionesEntity != null)
                                        {
                                            totalTaxes = (nominaEntity.DeduccionesEntity.TotalGravado + nominaEntity.DeduccionesEntity.TotalExento);
                                        }
                                        
                                        totalNeto = totalPercepciones - totalTaxes;

                                        if (!string.IsNullOrEmpty(gMaestraObject.ClaveNomina))
                                        {
                                            clvNominaList.Add(gMaestraObject.ClaveNomina);
                                        }

                                        gMaestraObject.TipoNomina = comprobante3_2.Conceptos[0].descripcion;
                                        // Builds a per-entry payroll key by concatenating the
                                        // receiver RFC, employee number, start and end pay dates
                                        // as yyyyMMdd, the UUID without hyphens and the first
                                        // concept's description without spaces.
                                        gMaestraObject.ClaveNomina = string.Format("{0}{1}{2}{3}{4}{5}", comprobante3_2.Receptor.rfc,
                                            nominaEntity.NumEmpleado, nominaEntity.FechaInicialPago.ToString("yyyyMMdd"),
                                            nominaEntity.FechaFinalPago.ToString("yyyyMMdd"), gMaestraObject.uuid.Replace("-", string.Empty),
                                            comprobante3_2.Conceptos[0].descripcion.Replace(" ", ""));

                                        gMaestraObject.PeriodicidadPago = nominaEntity.PeriodicidadPago;
                                        gMaestraObject.FechaPago = nominaEntity.FechaPago;

                                        if (count > 0)
                                        {
                                            gMaestraObject.uuid = string.Format("{0}-{1}", uuidAux, count);
                                        }
                                        // Converts decimal to double through text; ToString and
                                        // Parse both use the current culture, so the value
                                        // round-trips, for example 4200.50 becomes 4200.5.
                                        gMaestraObject.Subtotal = double.Parse(totalPercepciones.ToString());
                                        gMaestraObject.Total = double.Parse(totalNeto.ToString());
                                        gMaestraObject.Descuento = double.Parse(totalTaxes.ToString());

                                        // One master record per employee entry; the ID is cleared
                                        // after a successful save so the next entry starts from ID
                                        // 0.
                                        int lastID = BalgMaestra.Save(gMaestraObject, this.GetRowValue(row, "FullFileName"), null);
                        if (lastID > 0)
                        {
                            row["ResultMessage"] = "Creando detalle..";
                            CLS_gComprobanteInfo gComprobanteObject = CLS_IoXMLBAL.CreategComprobanteObject(row, lastID, "3.2", string.Empty);
                                            
                            if (gComprobanteObject == null)
                            {
                                throw new GuarDataWSException("Se ha producido un error por lo que no he podido guardar la informacion del comprobante.");
                            }

                                            // The first entry keeps the UUID and amounts that the
                                            // factory read from the row; only later entries get
                                            // the suffixed UUID and this entry's own totals.
                                            if (count > 0)
                                            {
                                                gComprobanteObject.UUID = string.Format("{0}-{1}", uuidAux, count);
                                                gComprobanteObject.Subtotal = double.Parse(totalPercepciones.ToString());
                                                gComprobanteObject.Total = double.Parse(totalNeto.ToString());
                                                gComprobanteObject.Descuento = double.Parse(totalTaxes.ToString());
                                            }

                            BalgComprobante.Save(gComprobanteObject);
                            // Tax rows come from the row, that is the whole invoice, so every
                            // entry's master id receives the same set of retentions and transfers.
                            if (comprobante3_2.Impuestos.Retenciones.Count > 0)
                        {
                                                IList<CLS_gRetencionesInfo> listRetenciones = CLS_IoXMLBAL.ImpuestosRetencionesComprobante(row, lastID, "3.2");
                            foreach (CLS_gRetencionesInfo gRetencionesObject in listRetenciones)
                            {
                                BalgdRetenciones.Save(gRetencionesObject);
                            }

                        }
                            if (comprobante3_2.Impuestos.Traslados.Count > 0)
                        {
                                                IList<CLS_gTrasladosInfo> listImpuestoLocales = CLS_IoXMLBAL.ImpuestosTrasladosComprobante(row, lastID, "3.2");
                            foreach (CLS_gTrasladosInfo gTrasladosObject in listImpuestoLocales)
                            {
                                BalgdTraslados.Save(gTrasladosObject);
                            }
                        }
                                            // Links the payroll key just built to the UUID this
                                            // entry was saved under.
                                            balRecibo.ActualizarComprobanteIdXUUID(gMaestraObject.ClaveNomina, gMaestraObject.uuid);
                                            row["ResultMessage"] = "Importado ok";
                        bitacoraInfo.IdgMaestra = lastID;
                                            row["IdgMaestra"] = lastID;
                        bitacoraInfo.Message = this.GetRowValue(row, "ResultMessage");

                                            // Both the counter and the ID reset happen only after
                                            // a successful save, so an entry whose save fails
                                            // leaves its suffix for the next entry.
                                            count++;
                                            gMaestraObject.ID = 0;
                                        }
                                    }
                                    
                                    // One move after all entries, dated from the master object's
                                    // invoicing date; the return skips the single-record save
                                    // below.
                                    CLS_IoXMLBAL.Movexml(this.GetRowValue(row, "FullFileName"), processedPath, gMaestraObject.FechaFacturacion.ToString("_yyyyMM"));
                                    return;
                                }
                            }
                        }

                    }

                    // Single-record path for every 3.2 invoice that was not split per employee,
                    // payroll or not.
                    int lastID2 = BalgMaestra.Save(gMaestraObject, this.GetRowValue(row, "FullFileName"), null);
                    if (lastID2 > 0)
                    {
                        CLS_gComprobanteInfo gComprobanteObject = CLS_IoXMLBAL.CreategComprobanteObject(row, lastID2, "3.2", string.Empty);
                        if (gComprobanteObject == null)
                        {
                            throw new GuarDataWSException("Se ha producido un error por lo que no he podido guardar la informacion del comprobante.");
                        }

                        BalgComprobante.Save(gComprobanteObject);
                        if (comprobante3_2.Impuestos.Retenciones.Count > 0)
                        {
                            IList<CLS_gRetencionesInfo> listRetenciones = CLS_IoXMLBAL.ImpuestosRetencionesComprobante(row, lastID2, "2.2");
                            foreach (CLS_gRetencionesInfo gRetencionesObject in listRetenciones)
                            {
                                BalgdRetenciones.Save(gRetencionesObject);
                            }

                        }
                        if (comprobante3_2.Impuestos.Traslados.Count > 0)
                        {
                            // Local transfer taxes from the parsed invoice are appended to the
                            // row-based list, so both kinds are saved under the same master id.
                            IList<CLS_gTrasladosInfo> listImpuestoLocales32 = IO.GetTrasladosLocales32(lastID2, comprobante3_2);
                            List<CLS_gTrasladosInfo> listImpuestoLocales = CLS_IoXMLBAL.ImpuestosTrasladosComprobante(row, lastID2, "3.2");
                            listImpuestoLocales.AddRange(listImpuestoLocales32);
                            foreach (CLS_gTrasladosInfo gTrasladosObject in listImpuestoLocales)
                            {
                                BalgdTraslados.Save(gTrasladosObject);
                            }
                        }
                        balRecibo.ActualizarComprobanteIdXUUID(gMaestraObject.ClaveNomina, gMaestraObject.uuid);
                        IO.SetImpuestoISH(ref gMaestraObject, comprobante3_2);
                        // The status update, log fields, additional books and the move into the
                        // processed folder all sit inside this test, so they run only when
                        // complementoExterior is not null; an empty list still reaches them.
                        if (complementoExterior != null)
                        {
                            if (complementoExterior.Count > 0)
                            {
                                // Only the first complement is stored. Existing rows for this
                                // master id are deleted before saving, so a re-import replaces
                                // them. Children are keyed by their parent's new id:
                                // ComercioExterior, then Mercancia, then DescripcionEspecifica.
                                CLS_gComercioExteriorBAL BalgComercioExterior = new CLS_gComercioExteriorBAL();
                                BalgComercioExterior.ConnectionString = connectionString;

                                /** Identificador del comprobante */
                                complementoExterior[0].OperacionId = lastID2;

                                /** Eliminar los datos de comercio exterior si es que exstia */
                                BalgComercioExterior.DeleteComercioExterior("ComercioExterior", lastID2);

                                /** guardar el registro de comercio exterior */
                                int lastIdComercio = BalgComercioExterior.Save_ComercioExterior(complementoExterior[0], lastID2);

                                /** Eliminar los detalles de cada mercancia */
                                if (lastIdComercio > 0 && complementoExterior[0].Mercancias.Count > 0)
                                {
                                    // Old goods rows are removed only when the header saved and
                                    // the complement has goods, and then each goods item is saved
                                    // with its specific descriptions.
                                    BalgComercioExterior.DeleteComercioExterior("Mercancia", lastIdComercio);

                                    foreach (CLS_Mercancia objCLS_Mercancia in complementoExterior[0].Mercancias)
                                    {
                                        objCLS_Mercancia.OperacionId = lastIdComercio;
                                        int lastIDMercancia = BalgComercioExterior.Save_Mercancia(objCLS_Mercancia, lastIdComercio);

                                        /** Save the values AcBach */
                                        if (lastIDMercancia > 0 && objCLS_Mercancia.DescripcionesEspecificas.Count > 0)
                                        {
                                            /** Borrar las descripciones especificas por mercancia */
                                            BalgComercioExterior.DeleteComercioExterior("DescripcionEspecifica", lastIDMercancia);

                                            foreach (CLS_DescripcionEspecifica objDescripcionEspecifica in objCLS_Mercancia.DescripcionesEspecificas)
                                            {
                                                objDescripcionEspecifica.OperacionId = lastIDMercancia;
                                                BalgComercioExterior.Save_DescripcionEspecifica(objDescripcionEspecifica, lastIDMercancia);
                                            }
                                        }
                                    }
                                }
                            }//End if mayor que 0

                            /** favorecer los errores al procesar los additional book */
                            row["ResultMessage"] = "Importado ok";
                            bitacoraInfo.IdgMaestra = lastID2;
                            row["IdgMaestra"] = lastID2;
                            bitacoraInfo.Message = this.GetRowValue(row, "ResultMessage");
                            /** verificar si se solicitan los valores u */
                            string origen = this.GetRowValue(row, "Origen");
                            string versionXml = this.GetRowValue(row, "Version");

                            // This branch only handles version 3.2, so the 3.3 test always passes
                            // here and the books run whenever Origen and Version are both
                            // non-empty.
                            if (!string.IsNullOrEmpty(origen) && !string.IsNullOrEmpty(versionXml) && !versionXml.Equals("3.3"))
                            {
                                /** Lista con los additional books */
                                List<bool> additionalBooks = new List<bool>() { true, true, true, true, true, true };
                                CLS_AdditionalComponentsBAL balAdditional = new CLS_AdditionalComponentsBAL();
                                balAdditional.ConnectionString = connectionString;
                                /** Ejecuta los additional books */
                                balAdditional.FillAdditionalBooks(this.GetRowValue(row, "Origen"), this.GetRowValue(row, "FullFileName"), additionalBooks);
                            }

                            CLS_IoXMLBAL.Movexml(this.GetRowValue(row, "FullFileName"), processedPath,
                            gComprobanteObject.InvoiceDate.ToString("_yyyyMM"));
                        }

                        /** End if ok */
                    }
                }
                else if (version.Equals("3.3"))
                {
                    // 3.3 invoices go to their own importer with the same connection, complement,
                    // row, log and folders.
                    ImportarComprobante33(connectionString, complementoExterior, row, 0, bitacoraInfo, processedPath, errorPath);
                }
                else
                {
                    throw new GuarDataWSException(string.Format("El XML no se encuentra configurado en la versión 2.2, 3.2 o 3.3  [{0}]", version));
                }
            }
            else
            {
                throw new GuarDataWSException("El UUID ya se encuentra registrado");
            }
        }

        private void ImportarComprobante33(string connectionString, IList<LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.Complementos.CLS_ComercioExteriorInfo> ComplementoComercioExterior, DataRow Row, int Counter, LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_BitacoraInfo BitacoraInfo, string ProcessedPath, string ErrorPath)
        {
            // Imports a 3.3 invoice. It reads the saved file, strips the addenda and complements,
            // parses the text to find any Nómina 1.2 entries, and builds the master object. It
            // then takes exactly one of three paths: a non-empty payroll list is saved per entry,
            // a payment (type P) invoice is saved per payment, and anything else is saved as one
            // invoice with local taxes and foreign trade.
            LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_gMaestraBAL BalgMaestra = new LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_gMaestraBAL();
            BalgMaestra.ConnectionString = connectionString;

            LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_gComprobanteBAL BalgComprobante = new LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_gComprobanteBAL();
            BalgComprobante.ConnectionString = connectionString;

            LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_BitacoraBAL BalBitacora = new LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_BitacoraBAL();
            BalBitacora.ConnectionString = connectionString;

            LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_gTrasladosBAL BalgdTraslados = new LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_gTrasladosBAL();
            BalgdTraslados.ConnectionString = connectionString;

            LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_gRetencionesBAL BalgdRetenciones = new LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_gRetencionesBAL();
            BalgdRetenciones.ConnectionString = connectionString;

            LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_ReciboBAL BalRecibo = new LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_ReciboBAL();
            BalRecibo.ConnectionString = connectionString;

            List<NominaEntity12> nominaList = new List<NominaEntity12>();
            List<String> clvNominaList = new List<string>();

            int count = 0;
            decimal totalPercepciones = 0;
            decimal totalNeto = 0;
            decimal totalTaxes = 0;

            CLS_IoXMLBAL IO = new CLS_IoXMLBAL();

            CLS_ComprobanteInfo comprobanteInfo = new CLS_ComprobanteInfo();
            // Applies the same two character replacements as ReadDataBase64XML, so this text
            // matches what SetCFDI parsed.
            comprobanteInfo.CFDXML = IO.ReadTextFile(GetRowValue(Row, "FullFileName").Trim()).Replace("Ã¼", "ü").Replace("Ãœ", "Ü");
            // Both calls edit comprobanteInfo.CFDXML before it is parsed, so the DataSet below is
            // built from the edited text.
            IO.RemoveAddendaNode(comprobanteInfo);
            IO.RemoveComplementosNode(ref comprobanteInfo);

            StringReader stringRead = new StringReader(comprobanteInfo.CFDXML);
            DataSet dtSetNomina = new DataSet();
            // As in SetCFDI, ReadXml infers one table per element name, which makes the "Nomina"
            // lookup below possible.
            dtSetNomina.ReadXml(stringRead);

            // uuidAux is read before the null check that follows, so a null master object gives
            // a null uuidAux here and the intended message below.
            CLS_gMaestraInfo GMaestraObject = CLS_IoXMLBAL.CreategMaestraObject(Row, connectionString);
            string uuidAux = GMaestraObject?.uuid;

            cfdv3_3.Comprobante objComprobante = cfdv3_3.Comprobante.LoadFromFile(GetRowValue(Row, "FullFileName"));
            if (GMaestraObject == null)
            {
                throw new GuarDataWSException("No he podido crear el objeto gMaestraInfo");
            }

            // The header discount, or the summed concept discounts when the header has none,
            // becomes the master discount.
            GMaestraObject.Descuento = GetDescuento33(objComprobante);

            /** Establecer el valor del ish en la columna de impuestos locales */
            IO.SetImpuestoISH(ref GMaestraObject, objComprobante);

            // Only a Nomina table whose first row has Version exactly "1.2" fills the list;
            // otherwise nominaList stays empty and the payroll path is skipped.
            if (dtSetNomina != null && dtSetNomina.Tables.Contains("Nomina") && dtSetNomina.Tables["Nomina"].Rows.Count > 0
                && dtSetNomina.Tables["Nomina"].Columns.Contains("Version") && dtSetNomina.Tables["Nomina"].Rows[0]["Version"].ToString() == "1.2")
            {
                // The cast requires the receipt object to return a List; the entries drive the
                // per-employee loop below.
                nominaList = (List<NominaEntity12>)BalRecibo.CreateNomina12Object3_3_List(dtSetNomina, objComprobante);
            }

            /** Si es recibo de nomina */
            if (GMaestraObject.Origen == "Recibos de Nómina")
            {
                string NominaVersion = string.Empty;
                // clvNominaList is passed by ref and filled by the receipt save, and the loop
                // below reads it by position.
                BalRecibo.Save3_3_List(GetRowValue(Row, "FullFileName"), nominaList, objComprobante, ref clvNominaList, ref NominaVersion, GMaestraObject.uuid);
            }

            /** Actualizar los additional book para factura de destino genéricos */
            if (!string.IsNullOrEmpty(GetRowValue(Row, "Origen")))
            {
                // Runs before any master record is saved, so the additional books are filled even
                // when a later step throws.
                List<bool> additionalBooks = new List<bool>();
                additionalBooks.Add(true);
                additionalBooks.Add(true);
                additionalBooks.Add(true);
                additionalBooks.Add(true);
                additionalBooks.Add(true);
                additionalBooks.Add(true);

                LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_AdditionalComponentsBAL balAdditional = new LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_AdditionalComponentsBAL();
                balAdditional.ConnectionString = connectionString;
                balAdditional.FillAdditionalBooks(GMaestraObject.Origen, this.GetRowValue(Row, "FullFileName"), additionalBooks);
            }

            // The payroll path takes precedence: an invoice with Nómina 1.2 entries goes here even
            // when its type is P, and pays its payments through Save3_3Pagos inside the loop.
            if (nominaList != null && nominaList.Count > 0)
            {


                foreach (NominaEntity12 nominaEntity in nominaList)
                {
                    // Perceptions include other payments, and the net subtracts deductions. For
                    // example, 5000 in perceptions plus 200 in other payments less 800 in
                    // deductions gives a subtotal of 5200, taxes of 800 and a total of 4400.
                    totalPercepciones = Convert.ToDecimal(nominaEntity.TotalPercepciones) + Convert.ToDecimal(nominaEntity.TotalOtrosPagos);
                    totalNeto = totalPercepciones - Convert.ToDecimal(nominaEntity.TotalDeducciones);
                    totalTaxes = Convert.ToDecimal(nominaEntity.TotalDeducciones);

                    if (!string.IsNullOrEmpty(GMaestraObject.ClaveNomina))
                    {
                        clvNominaList.Add(GMaestraObject.ClaveNomina);
                    }

                    // Copies the entry's payroll data onto the shared master object, which is
                    // reused for every entry.
                    BalRecibo.FillgMaestraObjectWithRecibo12_3_3_List(ref GMaestraObject, nominaEntity);

                    // This indexes clvNominaList by position, which assumes Save3_3_List added one
                    // key per entry in the same order. ClaveNomina values appended above
                    // shift those positions, so later iterations can read a key meant for another
                    // entry or run out of range.
                    GMaestraObject.ClaveNomina = clvNominaList[count];

                    // Same numbering as the 3.2 split: the first entry keeps the UUID and later
                    // ones get "-1", "-2" and so on.
                    if (count > 0)
                    {
                        GMaestraObject.uuid = string.Format("{0}-{1}", uuidAux, count);
                    }
                    GMaestraObject.Subtotal = double.Parse(totalPercepciones.ToString());
                    GMaestraObject.Total = double.Parse(totalNeto.ToString());
                    GMaestraObject.Descuento = double.Parse(totalTaxes.ToString());

                    // Each entry gets its own master record; a non-positive id skips that entry's
                    // details but the loop goes on.
                    int lastID = BalgMaestra.Save(GMaestraObject, GetRowValue(Row, "FullFileName"), null);

                    if (lastID > 0)
                    {
                        Row["ResultMessage"] = "Creando detalle..";
                        CLS_gComprobanteInfo GComprobanteObject = CLS_IoXMLBAL.CreategComprobanteObject(Row, lastID, "3.3", string.Empty);

                        if (GComprobanteObject == null)
                        {
                            throw new GuarDataWSException("Se ha producido un error por lo que no he podido guardar la informacion del comprobante.");
                        }

                        if (count > 0)
                        {
                            GComprobanteObject.UUID = string.Format("{0}-{1}", uuidAux, count);
                        }
                        // Unlike the 3.2 split, every entry, the first included, gets its own
                        // totals on the comprobante.
                        GComprobanteObject.Subtotal = double.Parse(totalPercepciones.ToString());
                        GComprobanteObject.Total = double.Parse(totalNeto.ToString());
                        GComprobanteObject.Descuento = double.Parse(totalTaxes.ToString());

                        BalgComprobante.Save(GComprobanteObject);

                        if (objComprobante.Impuestos.Retenciones.Count > 0)
                        {
                            List<LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gRetencionesInfo> listRetenciones = CLS_IoXMLBAL.ImpuestosRetencionesComprobante(Row, lastID, "3.3");

                            foreach (LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gRetencionesInfo gRetencionesObject in listRetenciones)
                            {
                                BalgdRetenciones.Save(gRetencionesObject);
                            }
                        }

                        if (objComprobante.Impuestos.Traslados.Count > 0)
                        {
                            List<LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gTrasladosInfo> listImpuestoLocales = CLS_IoXMLBAL.ImpuestosTrasladosComprobante(Row, lastID, "3.3");

                            foreach (LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gTrasladosInfo gTrasladosObject in listImpuestoLocales)
                            {
                                BalgdTraslados.Save(gTrasladosObject);
                            }
                        }

                        // Payroll invoices of type P also store their payment complement, using
                        // the master's connection.
                        if (objComprobante.TipoDeComprobante == LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.cfdv3_3.c_TipoDeComprobante.P)
                        {
                            BalRecibo.Save3_3Pagos(GetRowValue(Row, "FullFileName"), lastID, BalgMaestra.ConnectionString, true);
                        }

                        /** llamar al stored procedure para vincular los pagos y nominas para 3.3 */
                        BalRecibo.ActualizarComprobanteIdXUUID(GMaestraObject.ClaveNomina, GMaestraObject.uuid);

                        Row["ResultMessage"] = "Importado ok";
                        BitacoraInfo.IdgMaestra = lastID;
                        Row["IdgMaestra"] = lastID;
                        BitacoraInfo.Message = GetRowValue(Row, "ResultMessage");

                        CLS_IoXMLBAL.Movexml(GetRowValue(Row, "FullFileName"), ProcessedPath, GComprobanteObject.InvoiceDate.ToString("_yyyyMM"));
                    }

                    // Here count advances for every entry, saved or not, so the suffix and the
                    // clvNominaList position stay in step with the entry's place in the list.
                    count++;
                    GMaestraObject.ID = 0;
                }
            }
            else if (objComprobante.TipoDeComprobante == LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.cfdv3_3.c_TipoDeComprobante.P)
            {
                // Payment invoices store one master and comprobante per payment, numbered by
                // numClv with the same suffix scheme, and then the payment tree under each.
                LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_ComplementosPagosBAL balPagos = new LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_ComplementosPagosBAL();

                List<CLS_Pago> listPagos = balPagos.GetListPagosFromXML(GetRowValue(Row, "FullFileName"), true);

                if (listPagos != null)
                {
                    int lastID = 0;
                    int numClv = 0;
                    // Kept before the loop because GMaestraObject.uuid is overwritten with
                    // suffixed values from the second payment on.
                    string uuidAux2 = GMaestraObject.uuid;
                    foreach (CLS_Pago objPago33 in listPagos)
                    {
                        GMaestraObject.ID = 0;
                        // The payment date and amount are converted with the current culture; a
                        // value that does not parse throws out of the import.
                        GMaestraObject.FechaPago = Convert.ToDateTime(objPago33.FechaPago);
                        GMaestraObject.MontoPago = Convert.ToDecimal(objPago33.Monto);
                        GMaestraObject.IsValid = true;

                        if (numClv > 0)
                        {
                            GMaestraObject.uuid = string.Format("{0}-{1}", uuidAux2, numClv);
                        }

                        // A non-positive lastID or a missing comprobante stops the import before
                        // any payment row is written.
                        lastID = BalgMaestra.Save(GMaestraObject, GetRowValue(Row, "FullFileName"), null);

                        // Built before the id check; the test below rejects both a failed save and
                        // a null comprobante.
                        CLS_gComprobanteInfo GComprobanteObject = CLS_IoXMLBAL.CreategComprobanteObject(Row, lastID, "3.3", string.Empty);

                        if (lastID <= 0 || GComprobanteObject == null)
                        {
                            throw new GuarDataWSException("Se ha producido un error por lo que no he podido guardar la informacion del comprobante.");
                        }

                        if (numClv > 0)
                        {
                            GComprobanteObject.UUID = string.Format("{0}-{1}", uuidAux2, numClv);
                        }

                        BalgComprobante.Save(GComprobanteObject);

                        // Payment rows form a tree: the payment is keyed by the master id, and its
                        // related documents and tax groups by the payment's id. Each tax group's
                        // retentions and transfers are keyed by that group's id.
                        objPago33.OperacionId = lastID;
                        int lastIDPago = balPagos.Insert2(objPago33, BalgMaestra.ConnectionString);

                        foreach (LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_DoctoRelacionado docRelObject in objPago33.Documentos)
                        {
                            docRelObject.OperacionId = lastIDPago;
                            balPagos.Insert3(docRelObject, BalgMaestra.ConnectionString);
                        }

                        foreach (CLS_Impuestos impuestos in objPago33.Impuestos)
                        {
                            impuestos.OperacionId = lastIDPago;
                            int lastIdImpuestos = balPagos.Insert4(impuestos, BalgMaestra.ConnectionString);

                            foreach (LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_Retencion retencion in impuestos.Retenciones)
                            {
                                retencion.OperacionId = lastIdImpuestos;
                                balPagos.Insert5(retencion, BalgMaestra.ConnectionString);
                            }

                            foreach (LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_Traslado traslado in impuestos.Traslados)
                            {
                                traslado.OperacionId = lastIdImpuestos;
                                balPagos.Insert6(traslado, BalgMaestra.ConnectionString);
                            }
                        }

                        numClv++;
                    }

                    // Runs once after the loop, so the row and log hold the last payment's master
                    // id; with an empty list they get 0 and the file is still moved.
                    Row["ResultMessage"] = "Importado ok";
                    BitacoraInfo.IdgMaestra = lastID;
                    Row["IdgMaestra"] = lastID;
                    BitacoraInfo.Message = GetRowValue(Row, "ResultMessage");

                    CLS_IoXMLBAL.Movexml(GetRowValue(Row, "FullFileName"), ProcessedPath, GMaestraObject.FechaFacturacion.ToString("_yyyyMM"));
                }
            }
            else
            {
                // Plain invoices take the place of issue from the parsed invoice before the single
                // master save.
                GMaestraObject.LugarExpedicion = objComprobante.LugarExpedicion;
                int lastID = BalgMaestra.Save(GMaestraObject, GetRowValue(Row, "FullFileName"), null);

                if (lastID > 0)
                {
                    Row["ResultMessage"] = "Creando detalle..";
                    CLS_gComprobanteInfo GComprobanteObject = CLS_IoXMLBAL.CreategComprobanteObject(Row, lastID, "3.3", string.Empty);

                    if (GComprobanteObject == null)
                    {
                        throw new GuarDataWSException("Se ha producido un error por lo que no he podido guardar la informacion del comprobante.");
                    }

                    BalgComprobante.Save(GComprobanteObject);

                    /** Obtener impuestos locales de retenciones */
                    List<LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gRetencionesInfo> listRetenciones0 = IO.GetRetencionesLocales33(lastID, objComprobante);

                    // Either federal retentions in the invoice or local ones found in it trigger
                    // the write; the row-based list comes first and the local ones are appended.
                    if (objComprobante.Impuestos.Retenciones.Count > 0 || listRetenciones0.Count > 0)
                    {
                        /** Añadir lista de impuestos locales de retenciones */
                        List<LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gRetencionesInfo> listRetenciones = LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_IoXMLBAL.ImpuestosRetencionesComprobante(Row, lastID, "3.3");
                        listRetenciones.AddRange(listRetenciones0);

                        foreach (LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gRetencionesInfo gRetencionesObject in listRetenciones)
                        {
                            BalgdRetenciones.Save(gRetencionesObject);
                        }
                    }

                    /** Obtener impuestos locales de traslados */
                    List<LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gTrasladosInfo> listImpuestoLocalesTraslados = IO.GetTrasladosLocales33(lastID, objComprobante);

                    // Either federal or local transfers trigger the write; local transfers are
                    // appended to the row-based list before saving.
                    if (objComprobante.Impuestos.Traslados.Count > 0 || listImpuestoLocalesTraslados.Count > 0)
                    {
                        List<LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gTrasladosInfo> listTraslados = LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_IoXMLBAL.ImpuestosTrasladosComprobante(Row, lastID, "3.3");

                        if (listImpuestoLocalesTraslados != null && listImpuestoLocalesTraslados.Count > 0)
                        {
                            listTraslados.AddRange(listImpuestoLocalesTraslados);
                        }

                        foreach (LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gTrasladosInfo gTrasladosObject in listTraslados)
                        {
                            BalgdTraslados.Save(gTrasladosObject);
                        }
                    }

                    // Same replace-then-insert handling of the first foreign-trade complement as
                    // in the 3.2 path; the status, log and move that follow run whether or not a
                    // complement exists.
                    if (ComplementoComercioExterior != null && ComplementoComercioExterior.Count > 0)
                    {
                        LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_gComercioExteriorBAL BalgComercioExterior = new LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_gComercioExteriorBAL();
                        BalgComercioExterior.ConnectionString = connectionString;

                        /** Identificador del comprobante */
                        ComplementoComercioExterior[0].OperacionId = lastID;

                        /** Eliminar los datos de comercio exterior si es que exstia */
                        BalgComercioExterior.DeleteComercioExterior("ComercioExterior", lastID);

                        /** guardar el registro de comercio exterior */
                        int lastIdComercio = BalgComercioExterior.Save_ComercioExterior(ComplementoComercioExterior[0], lastID);

                        /** Eliminar los detalles de cada mercancia */
                        if (lastIdComercio > 0 && ComplementoComercioExterior[0].Mercancias.Count > 0)
                        {
                            BalgComercioExterior.DeleteComercioExterior("Mercancia", lastIdComercio);

                            foreach (LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.Complementos.CLS_Mercancia objCLS_Mercancia in ComplementoComercioExterior[0].Mercancias)
                            {
                                objCLS_Mercancia.OperacionId = lastIdComercio;
                                int lastIDMercancia = BalgComercioExterior.Save_Mercancia(objCLS_Mercancia, lastIdComercio);

                                /** Save the values AcBach */
                                if (lastIDMercancia > 0 && objCLS_Mercancia.DescripcionesEspecificas.Count > 0)
                                {
                                    /** Borrar las descripciones especificas por mercancia */
                                    BalgComercioExterior.DeleteComercioExterior("DescripcionEspecifica", lastIDMercancia);

                                    foreach (LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.Complementos.CLS_DescripcionEspecifica objDescripcionEspecifica in objCLS_Mercancia.DescripcionesEspecificas)
                                    {
                                        objDescripcionEspecifica.OperacionId = lastIDMercancia;
                                        BalgComercioExterior.Save_DescripcionEspecifica(objDescripcionEspecifica, lastIDMercancia);
                                    }
                                }
                            }
                        }
                    }//End if mayor que 0

                    /** favorecer los errores al procesar los additional book */
                    Row["ResultMessage"] = "Importado ok";
                    BitacoraInfo.IdgMaestra = lastID;
                    Row["IdgMaestra"] = lastID;
                    BitacoraInfo.Message = GetRowValue(Row, "ResultMessage");

                    CLS_IoXMLBAL.Movexml(GetRowValue(Row, "FullFileName"), ProcessedPath, GComprobanteObject.InvoiceDate.ToString("_yyyyMM"));
                }
            }
        }

        /// <summary>
        /// Uses the header Descuento when it is non-zero; otherwise it adds up each concept's
        /// positive discount. For example, a header of 0 with concept discounts of 10, 0 and 5.5
        /// gives 15.5.
        /// </summary>
        private double GetDescuento33(cfdv3_3.Comprobante Comprobante)
        {
            double Monto = Convert.ToDouble(Comprobante.Descuento);

            if (Monto == 0)
            {
                for (int i = 0; i <= Comprobante.Conceptos.Count - 1; i++)
                {
                    Monto += Comprobante.Conceptos[i].Descuento > 0 ? Convert.ToDouble(Comprobante.Conceptos[i].Descuento) : 0;
                }
            }

            return Monto;
        }

        /// <summary>
        /// An unset field in a DataRow holds DBNull rather than null, and DBNull converts to an
        /// empty string, so both cases return empty. A column name that does not exist throws
        /// ArgumentException.
        /// </summary>
        private string GetRowValue(DataRow row, string column)
        {
            object element = row[column];

            if (element == null)
            {
                return string.Empty;
            }

            return element.ToString();
        }

        /// <summary>
        /// Prefixes the value with the required-field text; for example, SendError("RFC empresa")
        /// gives "Es necesario enviar RFC empresa".
        /// </summary>
        private CLS_GuarDataResult SendError(string value)
        {
            return new CLS_GuarDataResult
            {
                HasError = true,
                Message = string.Format("Es necesario enviar {0}", value)
            };
        }

        private CLS_GuarDataResult SendResult(bool hasError, string message)
        {
            return new CLS_GuarDataResult
            {
                HasError = hasError,
                Message = message
            };
        }

        /// <summary>
        /// Reads Config.xml on every call and returns data from the first Empresa row whose
        /// RfcEmpresa equals the RFC exactly. The project id comes back as stored. The processed
        /// and error paths are format templates: {0} is replaced by the RFC, the result is mapped
        /// to a physical path and the folder is created. For example, a template "~/Procesados/{0}"
        /// with RFC R becomes the mapped "~/Procesados/R". No matching row gives an empty string.
        /// </summary>
        private string GetPath(string rfc, PathEnum pathEnum)
        {
            DataSet dataSet = new DataSet();
            // A relative name is mapped against the current request's virtual directory, so
            // Config.xml is expected next to the service file.
            dataSet.ReadXml(Server.MapPath("Config.xml"));

            foreach (DataRow row in dataSet.Tables["Empresa"].Rows)
            {
                if (row["RfcEmpresa"].ToString().Equals(rfc))
                {
                    if (pathEnum == PathEnum.PROCESSED)
                    {
                        string path = Server.MapPath(string.Format(row["PathProcesados"].ToString(), rfc));

                        this.CreateFolderPath(path);

                        return path;
                    }
                    else if (pathEnum == PathEnum.ERROR)
                    {
                        string path = Server.MapPath(string.Format(row["PathError"].ToString(), rfc));

                        this.CreateFolderPath(path);

                        return path;
                    }
                    else if (pathEnum == PathEnum.PROJECT_ID)
                    {
                        return row["ProjectId"].ToString();
                    }
                }
            }

            return string.Empty;
        }
    }
}
