Imports System.Globalization
Imports System.IO
Imports System.Xml
Imports System.Xml.Linq
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.Complementos

Namespace BusinessLayer

    ''' <summary>
    ''' Reads CFDI files for the import: the row of a file's data, the master and voucher entities
    ''' made from it, its taxes (federal and local) and its foreign trade complement.
    ''' </summary>
    Public Class CLS_IoXMLBAL

        ''' <summary>
        ''' Namespaces are matched exactly, so an element is picked up by the lookups below only
        ''' when its namespace equals one of these strings; a complement written in a different
        ''' namespace is skipped.
        ''' </summary>
        Public Shared ReadOnly Timbre As XNamespace = "http://www.sat.gob.mx/TimbreFiscalDigital"
        Public Shared ReadOnly ImpLocal As XNamespace = "http://www.sat.gob.mx/implocal"
        Public Shared ReadOnly Nomina11 As XNamespace = "http://www.sat.gob.mx/nomina"
        Public Shared ReadOnly Nomina12 As XNamespace = "http://www.sat.gob.mx/nomina12"
        Public Shared ReadOnly ComercioExterior As XNamespace = "http://www.sat.gob.mx/ComercioExterior11"
        Public Const OrigenNomina As String = "Recibos de Nómina"

        ''' <summary>
        ''' The null-conditional keeps this Nothing when no global configuration is loaded.
        ''' GetXmlFileInfo passes it on to CLS_CompaniaBAL to read the company whose RFC decides the
        ''' origin.
        ''' </summary>
        Public Property ConnectionString As String = If(PROCNASA.GLOBAL.CONFIG?.SystemConnectionString, Nothing)

        ''' <summary>
        ''' The foreign trade complement of the last file read, or an empty list.
        ''' </summary>
        Public Property ComplementoComercioExteriorInfoFile As IList(Of CLS_ComercioExteriorInfo) = New List(Of CLS_ComercioExteriorInfo)

#Region "Lectura"

        ''' <summary>
        ''' An attribute by name in any letter case (CFDI 3.2 writes "rfc", 3.3 "Rfc").
        ''' </summary>
        Friend Shared Function Attr(Element As XElement, Name As String) As String
            ' A missing element (no Emisor, no stamp) gives Nothing instead of an exception, so
            ' callers can chain Attr without checking. If two attributes differ only by case, the
            ' first one in document order wins.
            If Element Is Nothing Then Return Nothing
            Return Element.Attributes().FirstOrDefault(Function(a) String.Equals(a.Name.LocalName, Name, StringComparison.OrdinalIgnoreCase))?.Value
        End Function

        ''' <summary>
        ''' A blank or missing value counts as 0. The invariant culture with NumberStyles.Any reads
        ''' "1,234.50" as 1234.50, taking the comma as a thousands separator and the dot as the
        ''' decimal point. Text that still cannot be parsed throws, and inside GetXmlFileInfo that
        ''' throw turns the file into an invalid row.
        ''' </summary>
        Friend Shared Function Numero(Text As String) As Decimal
            Return If(String.IsNullOrWhiteSpace(Text), 0D, Decimal.Parse(Text, NumberStyles.Any, CultureInfo.InvariantCulture))
        End Function

        ''' <summary>
        ''' A blank value gives Nothing, which for Date is its default, year 1, month 1, day 1. An
        ''' ISO text such as "2024-03-15T10:30:00" parses the same on any machine culture.
        ''' </summary>
        Friend Shared Function Fecha(Text As String) As Date
            Return If(String.IsNullOrWhiteSpace(Text), Nothing, Date.Parse(Text, CultureInfo.InvariantCulture))
        End Function

        ''' <summary>
        ''' Only direct children in the parent's own namespace match. An Emisor or Receptor that
        ''' sits inside a complement, under another namespace, is therefore never taken for the
        ''' CFDI's own.
        ''' </summary>
        Private Shared Function Child(Parent As XElement, Name As String) As XElement
            Return Parent.Elements().FirstOrDefault(Function(e) e.Name.LocalName = Name AndAlso e.Name.Namespace = Parent.Name.Namespace)
        End Function

        ''' <summary>
        ''' Maps the one-letter 3.3 types to the lowercase words used by 3.2. A value outside this
        ''' table, such as a 3.2 "ingreso", is kept as it is.
        ''' </summary>
        Private Shared ReadOnly TiposComprobante As New Dictionary(Of String, String) From {
            {"I", "ingreso"}, {"E", "egreso"}, {"T", "traslado"}, {"N", "nomina"}, {"P", "pago"}}

        ''' <summary>
        ''' Maps the 3.3 tax codes to names; a 3.2 tax already carries its name and passes through
        ''' unchanged.
        ''' </summary>
        Private Shared ReadOnly NombresImpuesto As New Dictionary(Of String, String) From {{"001", "ISR"}, {"002", "IVA"}, {"003", "IEPS"}}

        ''' <summary>
        ''' Reads the CFDI file into a new row of Files: its version, UUID, dates, parties, amounts,
        ''' type and origin (Recibos de Nómina, Clientes when the project's company issued it,
        ''' Proveedores otherwise), and its foreign trade complement. A file that is no CFDI gets its
        ''' reason in ResultMessage and a copy in ErrorPath.
        ''' </summary>
        Public Function GetXmlFileInfo(TipoFecha As Integer, FilePath As String, ErrorPath As String, Files As DataTable, ByRef Bitacora As CLS_BitacoraInfo) As DataRow
            ' The row is made before the Try, so a file that fails still yields a row with
            ' FullFileName, FileName and ResultMessage filled in.
            Dim Row = Files.NewRow()
            Row("FullFileName") = FilePath
            Row("FileName") = Path.GetFileName(FilePath)
            Row("ResultMessage") = String.Empty
            ' Reset before reading, so a file that fails does not keep the complement of the
            ' previous file.
            ComplementoComercioExteriorInfoFile = New List(Of CLS_ComercioExteriorInfo)
            Try
                Dim Root = XDocument.Load(FilePath).Root
                ' Only the local name is checked, so a Comprobante root in any namespace (3.2 or
                ' 3.3) passes. This throw lands in the Catch below like any other read error.
                If Root.Name.LocalName <> "Comprobante" Then Throw New Exception("no es un comprobante fiscal")
                Dim Emisor = Child(Root, "Emisor"), Receptor = Child(Root, "Receptor")
                ' The stamp is searched at any depth. Without one, Stamp is Nothing and Attr
                ' yields Nothing for both the UUID and FechaTimbrado.
                Dim Stamp = Root.Descendants(Timbre + "TimbreFiscalDigital").FirstOrDefault()
                Dim Tipo = Attr(Root, "TipoDeComprobante")
                ' A payroll complement of version 1.1 or 1.2 anywhere in the document marks the
                ' file as a payroll receipt, even when TipoDeComprobante is not "N".
                Dim Nomina = Root.Descendants().Any(Function(e) e.Name.LocalName = "Nomina" AndAlso (e.Name.Namespace = Nomina11 OrElse e.Name.Namespace = Nomina12))
                ' The company is read once per file, using this instance's ConnectionString; its
                ' Rfc is what separates Clientes from Proveedores further down.
                Dim Company = New CLS_CompaniaBAL With {.ConnectionString = ConnectionString}.GetCompaniaInfo()
                Row("Version") = Attr(Root, "Version")
                Row("uuid") = Attr(Stamp, "UUID")?.ToUpper()
                Row("FechaFacturacion") = Attr(Root, "Fecha")
                Row("FechaTimbrado") = Attr(Stamp, "FechaTimbrado")
                Row("IsValid") = True
                Row("Serie") = Attr(Root, "Serie")
                Row("Folio") = Attr(Root, "Folio")
                Row("RFCEmisor") = Attr(Emisor, "Rfc")?.ToUpper()
                Row("RazonSocialEmisor") = Attr(Emisor, "Nombre")
                Row("RFCReceptor") = Attr(Receptor, "Rfc")?.ToUpper()
                Row("RazonSocialReceptor") = Attr(Receptor, "Nombre")
                ' Amounts are stored as invariant text and keep their scale: "1,500.50" becomes
                ' "1500.50". CreategMaestraObject parses them back with Numero.
                Row("Subtotal") = Numero(Attr(Root, "SubTotal")).ToString(CultureInfo.InvariantCulture)
                Row("Total") = Numero(Attr(Root, "Total")).ToString(CultureInfo.InvariantCulture)
                ' Sums the document-level IVA transfers. The 3.3 code "002" is named IVA by
                ' Impuestos, and a 3.2 "IVA" already matches, so transfers of 160.00 and 16.00
                ' give "176.00".
                Row("Iva") = Impuestos(Root, "Traslado").Where(Function(t) t.Impuesto = "IVA").Sum(Function(t) t.Importe).ToString(CultureInfo.InvariantCulture)
                ' 3.2 files may omit the currency and exchange rate, so MXN and 1 are stored
                ' instead.
                Row("Moneda") = If(Attr(Root, "Moneda"), "MXN")
                Row("TipoCambio") = If(Attr(Root, "TipoCambio"), "1")
                Row("Sucursal") = Attr(Root, "LugarExpedicion")
                ' The 3.3 attribute is tried first, then the 3.2 one. Attr ignores case but not
                ' spelling, and the two versions spell these names differently, so both lookups
                ' are needed.
                Row("FormaDePago") = If(Attr(Root, "FormaPago"), Attr(Root, "formaDePago"))
                Row("MetodoDePago") = If(Attr(Root, "MetodoPago"), Attr(Root, "metodoDePago"))
                ' "I" becomes "ingreso". An absent type is looked up as "" so ContainsKey does not
                ' receive Nothing, and the row then keeps Nothing.
                Row("TipoComprobante") = If(TiposComprobante.ContainsKey(If(Tipo, "")), TiposComprobante(Tipo), Tipo)
                ' Payroll wins over everything else. Otherwise the issuer's upper-cased RFC is
                ' compared with the company's RFC, case-sensitively; with no company found, the
                ' file is always counted as Proveedores.
                Row("Origen") = If(Nomina OrElse Tipo = "N", OrigenNomina, If(Company IsNot Nothing AndAlso Company.Rfc = CStr(Row("RFCEmisor")), "Clientes", "Proveedores"))
                ' The full text is kept so the entity and tax methods below can parse it again
                ' without reopening the file.
                Row("XML") = File.ReadAllText(FilePath)
                ' TipoFecha 1 files the CFDI under its stamping date, and any other value under
                ' its invoice date. For example, "2024-03-15T10:00:00" gives Anio 2024 and Mes 3.
                Dim Periodo = If(TipoFecha = 1, Fecha(CStr(Row("FechaTimbrado"))), Fecha(CStr(Row("FechaFacturacion"))))
                Row("Anio") = Periodo.Year
                Row("Mes") = Periodo.Month
                ' Both ids start at zero; nothing in this class assigns them.
                Row("IdBitacora") = 0
                Row("IdgMaestra") = 0
                ' This is the last step, so an error raised earlier leaves the empty list set at
                ' the start.
                ComplementoComercioExteriorInfoFile = LeerComercioExterior(Root)
            Catch ex As Exception
                ' Any failure lands here: a malformed XML, a root that is not a Comprobante, an
                ' unparsable number or date, or the company lookup. IsValid stays unset in that
                ' case.
                Row("ResultMessage") = $"El archivo {Path.GetFileName(FilePath)} no es un CFDI válido: {ex.Message}"
                If Not String.IsNullOrEmpty(ErrorPath) Then
                    Directory.CreateDirectory(ErrorPath)
                    ' The file is copied, overwriting any earlier copy of the same name; the
                    ' original stays in its folder.
                    File.Copy(FilePath, Path.Combine(ErrorPath, Path.GetFileName(FilePath)), True)
                End If
            End Try
            ' The row is added whether or not reading succeeded; an empty ResultMessage is what
            ' marks success.
            Files.Rows.Add(Row)
            ' On success the log gets the empty message.
            Bitacora.Message = CStr(Row("ResultMessage"))
            Return Row
        End Function

        ''' <summary>
        ''' Produces one entry per ComercioExterior 1.1 complement. Goods are searched at any depth
        ''' below the complement, while specific descriptions must be direct children of their good;
        ''' a document without the complement gives an empty list.
        ''' </summary>
        Private Shared Function LeerComercioExterior(Root As XElement) As IList(Of CLS_ComercioExteriorInfo)
            Return Root.Descendants(ComercioExterior + "ComercioExterior").Select(Function(c) New CLS_ComercioExteriorInfo With {
                .TipoOperacion = Attr(c, "TipoOperacion"), .ClaveDePedimento = Attr(c, "ClaveDePedimento"), .Incoterm = Attr(c, "Incoterm"),
                .TipoCambioUSD = Numero(Attr(c, "TipoCambioUSD")), .TotalUSD = Numero(Attr(c, "TotalUSD")),
                .Mercancias = c.Descendants(ComercioExterior + "Mercancia").Select(Function(m) New CLS_Mercancia With {
                    .NoIdentificacion = Attr(m, "NoIdentificacion"), .FraccionArancelaria = Attr(m, "FraccionArancelaria"),
                    .CantidadAduana = Numero(Attr(m, "CantidadAduana")), .ValorDolares = Numero(Attr(m, "ValorDolares")),
                    .DescripcionesEspecificas = m.Elements(ComercioExterior + "DescripcionesEspecificas").Select(Function(d) New CLS_DescripcionEspecifica With {
                        .Marca = Attr(d, "Marca"), .Modelo = Attr(d, "Modelo"), .NumeroSerie = Attr(d, "NumeroSerie")}).ToList()}).ToList()}).ToList()
        End Function

        ''' <summary>
        ''' The document-level taxes of one kind (Traslado or Retencion), with the 3.3 codes named.
        ''' </summary>
        Private Shared Function Impuestos(Root As XElement, Kind As String) As IEnumerable(Of CLS_gTrasladosInfo)
            ' Only the direct Impuestos child of the root is read, so the tax nodes inside each
            ' concept are not counted. Below that node, every Traslado or Retencion at any depth
            ' in the CFDI namespace is taken. The query is deferred, and each enumeration builds
            ' new objects.
            Dim Nodo = Child(Root, "Impuestos")
            If Nodo Is Nothing Then Return Enumerable.Empty(Of CLS_gTrasladosInfo)()
            Return Nodo.Descendants(Root.Name.Namespace + Kind).Select(Function(t)
                                                                          ' The rate is taken from the 3.3 TasaOCuota or,
                                                                          ' failing that, the 3.2 tasa; the amount is read as
                                                                          ' a number.
                                                                          Dim Impuesto = Attr(t, "Impuesto")
                                                                          Return New CLS_gTrasladosInfo With {
                                                                              .Tipo = "Federal", .Impuesto = If(NombresImpuesto.ContainsKey(Impuesto), NombresImpuesto(Impuesto), Impuesto),
                                                                              .Tasa = Numero(If(Attr(t, "TasaOCuota"), Attr(t, "tasa"))), .Importe = Numero(Attr(t, "Importe"))}
                                                                      End Function)
        End Function

        Public Function ReadTextFile(FilePath As String) As String
            Return File.ReadAllText(FilePath)
        End Function

#End Region

#Region "Entidades"

        ''' <summary>
        ''' A DBNull column comes back as Nothing, which Numero turns into 0 and Fecha into the
        ''' default date.
        ''' </summary>
        Private Shared Function Texto(Row As DataRow, Column As String) As String
            Return If(IsDBNull(Row(Column)), Nothing, CStr(Row(Column)))
        End Function

        ''' <summary>
        ''' Builds the master entity from the text values GetXmlFileInfo stored. Amounts are parsed
        ''' back invariantly and converted to Double, so "1500.50" becomes 1500.5; the issuer's name
        ''' is not copied.
        ''' </summary>
        Public Shared Function CreategMaestraObject(Row As DataRow) As CLS_gMaestraInfo
            Return New CLS_gMaestraInfo With {
                .uuid = Texto(Row, "uuid"), .XML = Texto(Row, "XML"), .VersionCFDI = Texto(Row, "Version"), .Serie = Texto(Row, "Serie"), .Folio = Texto(Row, "Folio"),
                .Origen = Texto(Row, "Origen"), .TipoComprobante = Texto(Row, "TipoComprobante"), .FechaFacturacion = Fecha(Texto(Row, "FechaFacturacion")),
                .RFCEmisor = Texto(Row, "RFCEmisor"), .RFCReceptor = Texto(Row, "RFCReceptor"), .RazonSocialReceptor = Texto(Row, "RazonSocialReceptor"),
                .LugarExpedicion = Texto(Row, "Sucursal"), .Subtotal = CDbl(Numero(Texto(Row, "Subtotal"))), .Total = CDbl(Numero(Texto(Row, "Total"))),
                .Moneda = Texto(Row, "Moneda"), .TipoDeCambio = CDbl(Numero(Texto(Row, "TipoCambio"))), .IsValid = CBool(Row("IsValid"))}
        End Function

        ''' <summary>
        ''' The master entity of a CFDI 3.3 row; the connection names the database it goes to.
        ''' </summary>
        Public Shared Function CreategMaestraObject(Row As DataRow, ConnectionString As String) As CLS_gMaestraInfo
            ' The connection string is not used here; the result is the same as the
            ' single-argument overload.
            Return CreategMaestraObject(Row)
        End Function

        ''' <summary>
        ''' Parses the stored XML again to read Descuento and Sello, which the row does not hold;
        ''' the other values come from the row.
        ''' </summary>
        Public Shared Function CreategComprobanteObject(Row As DataRow, IdgMaestra As Integer, Version As String, Observaciones As String) As CLS_gComprobanteInfo
            Dim Root = XDocument.Parse(Texto(Row, "XML")).Root
            Return New CLS_gComprobanteInfo With {
                .IdgMaestra = IdgMaestra, .UUID = Texto(Row, "uuid"), .InvoiceDate = Fecha(Texto(Row, "FechaFacturacion")),
                .Subtotal = CDbl(Numero(Texto(Row, "Subtotal"))), .Total = CDbl(Numero(Texto(Row, "Total"))),
                .Descuento = CDbl(Numero(Attr(Root, "Descuento"))), .SelloCFD = Attr(Root, "Sello")}
        End Function

        ''' <summary>
        ''' The document's federal withheld taxes (version 2.2 and 3.2 name them, 3.3 codes them).
        ''' </summary>
        Public Shared Function ImpuestosRetencionesComprobante(Row As DataRow, IdgMaestra As Integer, Version As String) As List(Of CLS_gRetencionesInfo)
            ' Uses the same document-level reader as the transfers, so every retention here has
            ' Tipo "Federal" and, for 3.3, a named tax.
            Return Impuestos(XDocument.Parse(Texto(Row, "XML")).Root, "Retencion").Select(Function(t) New CLS_gRetencionesInfo With {
                .IdgMaestra = IdgMaestra, .Tipo = t.Tipo, .Impuesto = t.Impuesto, .Tasa = t.Tasa, .Importe = t.Importe}).ToList()
        End Function

        Public Shared Function ImpuestosTrasladosComprobante(Row As DataRow, IdgMaestra As Integer, Version As String) As List(Of CLS_gTrasladosInfo)
            ' The list is materialised before the ids are set. Impuestos is deferred, so setting
            ' IdgMaestra on the query itself would be lost on the next enumeration.
            Dim Traslados = Impuestos(XDocument.Parse(Texto(Row, "XML")).Root, "Traslado").ToList()
            Traslados.ForEach(Sub(t) t.IdgMaestra = IdgMaestra)
            Return Traslados
        End Function

#End Region

#Region "Impuestos locales"

        ''' <summary>
        ''' Each element of the complement is parsed again from its OuterXml. DescendantsAndSelf
        ''' finds the implocal nodes of the given kind whether they are the element itself or nested
        ''' inside it. The caller passes the attribute names, because transfers and retentions name
        ''' their tax and rate differently.
        ''' </summary>
        Private Shared Function Locales(Complemento As cfdv3_3.Complemento, Kind As String, NameAttribute As String, RateAttribute As String) As IEnumerable(Of CLS_gTrasladosInfo)
            Return Complemento.Any.Select(Function(e) XElement.Parse(e.OuterXml)).
                SelectMany(Function(e) e.DescendantsAndSelf(ImpLocal + Kind)).
                Select(Function(t) New CLS_gTrasladosInfo With {.Tipo = "Local", .Impuesto = Attr(t, NameAttribute), .Tasa = Numero(Attr(t, RateAttribute)), .Importe = Numero(Attr(t, "Importe"))})
        End Function

        ''' <summary>
        ''' Both CFDI versions go through the same local-tax reader.
        ''' </summary>
        Public Function GetTrasladosLocales32(IdgMaestra As Integer, Comprobante As cfdv3_2.Comprobante) As IList(Of CLS_gTrasladosInfo)
            Return GetTrasladosLocales(IdgMaestra, Comprobante.Complemento)
        End Function

        Public Function GetTrasladosLocales33(IdgMaestra As Integer, Comprobante As cfdv3_3.Comprobante) As List(Of CLS_gTrasladosInfo)
            Return GetTrasladosLocales(IdgMaestra, Comprobante.Complemento)
        End Function

        Private Shared Function GetTrasladosLocales(IdgMaestra As Integer, Complemento As cfdv3_3.Complemento) As List(Of CLS_gTrasladosInfo)
            ' ToList comes first so that the ids set below stay on the objects that are returned.
            Dim Traslados = Locales(Complemento, "TrasladosLocales", "ImpLocTrasladado", "TasadeTraslado").ToList()
            Traslados.ForEach(Sub(t) t.IdgMaestra = IdgMaestra)
            Return Traslados
        End Function

        Public Function GetRetencionesLocales33(IdgMaestra As Integer, Comprobante As cfdv3_3.Comprobante) As List(Of CLS_gRetencionesInfo)
            ' Retentions use the implocal names ImpLocRetenido and TasadeRetencion, then are
            ' copied into retention entities carrying the master id.
            Return Locales(Comprobante.Complemento, "RetencionesLocales", "ImpLocRetenido", "TasadeRetencion").Select(Function(t) New CLS_gRetencionesInfo With {
                .IdgMaestra = IdgMaestra, .Tipo = t.Tipo, .Impuesto = t.Impuesto, .Tasa = t.Tasa, .Importe = t.Importe}).ToList()
        End Function

        ''' <summary>
        ''' Keeps in the master the local lodging tax (ISH) the CFDI transfers.
        ''' </summary>
        Public Sub SetImpuestoISH(ByRef Info As CLS_gMaestraInfo, Comprobante As cfdv3_2.Comprobante)
            ' Overwrites ISH with the sum found, which is 0 when the CFDI transfers no local
            ' lodging tax.
            Info.ISH = ISH(Comprobante.Complemento)
        End Sub

        Public Sub SetImpuestoISH(ByRef Info As CLS_gMaestraInfo, Comprobante As cfdv3_3.Comprobante)
            Info.ISH = ISH(Comprobante.Complemento)
        End Sub

        Private Shared Function ISH(Complemento As cfdv3_3.Complemento) As Double
            ' A tax counts when its upper-cased name contains "ISH" or "HOSPEDAJE", and nameless
            ' ones are skipped. Transfers "ISH" 30 and "Impuesto sobre Hospedaje" 15 give 45,
            ' while a "Cedular" tax adds nothing.
            Return CDbl(Locales(Complemento, "TrasladosLocales", "ImpLocTrasladado", "TasadeTraslado").
                Where(Function(t) t.Impuesto IsNot Nothing AndAlso (t.Impuesto.ToUpper().Contains("ISH") OrElse t.Impuesto.ToUpper().Contains("HOSPEDAJE"))).Sum(Function(t) t.Importe))
        End Function

#End Region

#Region "Archivos"

        ''' <summary>
        ''' Moves the file into the folder, with the suffix before its extension (UUID.xml becomes
        ''' UUID_202401.xml). A receipt of several payroll entries is moved once per entry: a file
        ''' already moved there stays as it is.
        ''' </summary>
        Public Shared Sub Movexml(FilePath As String, ProcessedPath As String, Suffix As String)
            ' Creating the folder does nothing if it already exists.
            Directory.CreateDirectory(ProcessedPath)
            ' The name and extension keep their case: "factura.XML" with suffix "_7" becomes
            ' "factura_7.XML".
            Dim Destino = Path.Combine(ProcessedPath, $"{Path.GetFileNameWithoutExtension(FilePath)}{Suffix}{Path.GetExtension(FilePath)}")
            ' Source gone but destination present means an earlier entry of the same receipt
            ' already moved it, so this call does nothing.
            If Not File.Exists(FilePath) AndAlso File.Exists(Destino) Then Return
            ' File.Move throws when the destination exists, so an older file of that name is
            ' deleted first. A source that is missing with no destination still makes File.Move
            ' throw.
            If File.Exists(Destino) Then File.Delete(Destino)
            File.Move(FilePath, Destino)
        End Sub

        ''' <summary>
        ''' Takes the Addenda out of the CFDI's text.
        ''' </summary>
        Public Sub RemoveAddendaNode(Info As CLS_ComprobanteInfo)
            ' Only an Addenda that is a direct child of the root is removed, in any namespace.
            Dim Doc = XDocument.Parse(Info.CFDXML)
            Doc.Root.Elements().Where(Function(e) e.Name.LocalName = "Addenda").Remove()
            ' XDocument.ToString writes the tree without its XML declaration and re-indents it, so
            ' the stored text no longer matches the original byte for byte.
            Info.CFDXML = Doc.ToString()
        End Sub

        ''' <summary>
        ''' Takes the complements other than the payroll one out of the CFDI's text, so that their
        ''' own Emisor and Receptor nodes do not mix with the CFDI's.
        ''' </summary>
        Public Sub RemoveComplementosNode(ByRef Info As CLS_ComprobanteInfo)
            Dim Doc = XDocument.Parse(Info.CFDXML)
            ' Every complement outside the two payroll namespaces is removed, including the
            ' TimbreFiscalDigital stamp. The Complemento element itself stays, possibly empty.
            Doc.Root.Elements().Where(Function(e) e.Name.LocalName = "Complemento").Elements().
                Where(Function(e) e.Name.Namespace <> Nomina12 AndAlso e.Name.Namespace <> Nomina11).Remove()
            Info.CFDXML = Doc.ToString()
        End Sub

#End Region

    End Class

End Namespace
