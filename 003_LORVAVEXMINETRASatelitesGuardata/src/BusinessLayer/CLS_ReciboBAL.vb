Imports System.Data.SqlClient
Imports System.Xml.Linq
Imports CFDLib.Entities
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Imports NominaEntity12 = CFDLib.Entities.Complementos.Nomina12.NominaEntity

Namespace BusinessLayer

    ''' <summary>
    ''' The payroll receipts of the CFDI (table gRecibos), one per payroll complement, each keyed by
    ''' its payroll key: receiver RFC, employee number, period start and end, and UUID.
    ''' </summary>
    Public Class CLS_ReciboBAL

        ''' <summary>
        ''' Used by Guardar and ActualizarComprobanteIdXUUID; Save3_3Pagos receives its own
        ''' connection string instead.
        ''' </summary>
        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG?.SystemConnectionString

#Region "Lectura"

        ''' <summary>
        ''' Shares the case-insensitive lookup, so 3.2 and 3.3 spellings such as "rfc" and "Rfc"
        ''' both match.
        ''' </summary>
        Private Shared Function A(Element As XElement, Name As String) As String
            Return CLS_IoXMLBAL.Attr(Element, Name)
        End Function

        ''' <summary>
        ''' The key joins the RFC, employee number, start and end dates as yyyyMMdd, and the UUID
        ''' without hyphens. RFC "ABC123", employee "15", 2024-01-01 to 2024-01-15 and UUID "ab-cd"
        ''' give "ABC123152024010120240115abcd". A missing date appears as 00010101.
        ''' </summary>
        Private Shared Function Clave(Rfc As String, Nomina As NominaEntity12, Uuid As String) As String
            Return $"{Rfc}{Nomina.NumEmpleado}{Nomina.FechaInicialPago:yyyyMMdd}{Nomina.FechaFinalPago:yyyyMMdd}{Uuid.Replace("-", "")}"
        End Function

        ''' <summary>
        ''' The payroll complements (1.1 or 1.2) of the CFDI, with the receiver of each.
        ''' </summary>
        Private Shared Function Nominas(Root As XElement) As List(Of NominaEntity12)
            ' Finds payroll 1.1 and 1.2 complements at any depth of the CFDI, each becoming one
            ' entity in document order.
            Return Root.Descendants().Where(Function(e) e.Name.LocalName = "Nomina" AndAlso (e.Name.Namespace = CLS_IoXMLBAL.Nomina11 OrElse e.Name.Namespace = CLS_IoXMLBAL.Nomina12)).
                Select(Function(n)
                           ' Only payroll 1.2 has its own Receptor; for 1.1 this is Nothing, and A
                           ' yields Nothing for its attributes.
                           Dim Receptor = n.Element(n.Name.Namespace + "Receptor")
                           Dim Percepciones = n.Element(n.Name.Namespace + "Percepciones"), Deducciones = n.Element(n.Name.Namespace + "Deducciones")
                           ' Employee number and periodicity come from the 1.2 Receptor first,
                           ' then from the 1.1 Nomina itself. Without a TotalPercepciones or
                           ' TotalDeducciones attribute, as in 1.1, the total is gravado plus
                           ' exento, so 9000 and 1000 give 10000.
                           Return New NominaEntity12 With {
                               .Version = A(n, "Version"), .TipoNomina = A(n, "TipoNomina"), .NumEmpleado = If(A(Receptor, "NumEmpleado"), A(n, "NumEmpleado")),
                               .PeriodicidadPago = If(A(Receptor, "PeriodicidadPago"), A(n, "PeriodicidadPago")), .FechaPago = CLS_IoXMLBAL.Fecha(A(n, "FechaPago")),
                               .FechaInicialPago = CLS_IoXMLBAL.Fecha(A(n, "FechaInicialPago")), .FechaFinalPago = CLS_IoXMLBAL.Fecha(A(n, "FechaFinalPago")),
                               .TotalPercepciones = If(A(n, "TotalPercepciones") IsNot Nothing, CLS_IoXMLBAL.Numero(A(n, "TotalPercepciones")),
                                                       CLS_IoXMLBAL.Numero(A(Percepciones, "TotalGravado")) + CLS_IoXMLBAL.Numero(A(Percepciones, "TotalExento"))),
                               .TotalDeducciones = If(A(n, "TotalDeducciones") IsNot Nothing, CLS_IoXMLBAL.Numero(A(n, "TotalDeducciones")),
                                                      CLS_IoXMLBAL.Numero(A(Deducciones, "TotalGravado")) + CLS_IoXMLBAL.Numero(A(Deducciones, "TotalExento"))),
                               .TotalOtrosPagos = CLS_IoXMLBAL.Numero(A(n, "TotalOtrosPagos"))}
                       End Function).ToList()
        End Function

        ''' <summary>
        ''' Reads the RFC of the CFDI's own Receptor (the direct child in the root's namespace) and
        ''' upper-cases it; with no Receptor the result is Nothing.
        ''' </summary>
        Private Shared Function Receptor(Root As XElement) As String
            Return A(Root.Element(Root.Name.Namespace + "Receptor"), "Rfc")?.ToUpper()
        End Function

        ''' <summary>
        ''' The payroll 1.1 complements of a CFDI 3.2, with their perceptions and deductions.
        ''' </summary>
        Public Function CreateNominaObject_List(FilePath As String, Comprobante As cfdv3_2.Comprobante) As IList(Of NominaEntity)
            ' Reads only payroll 1.1, one entity per Nomina node found in or under each complement
            ' element. Percepciones and Deducciones stay Nothing when the node is absent.
            Return Comprobante.Complemento.Any.Select(Function(e) XElement.Parse(e.OuterXml)).SelectMany(Function(e) e.DescendantsAndSelf(CLS_IoXMLBAL.Nomina11 + "Nomina")).
                Select(Function(n)
                           Dim Percepciones = n.Element(CLS_IoXMLBAL.Nomina11 + "Percepciones"), Deducciones = n.Element(CLS_IoXMLBAL.Nomina11 + "Deducciones")
                           Return New NominaEntity With {
                               .NumEmpleado = A(n, "NumEmpleado"), .PeriodicidadPago = A(n, "PeriodicidadPago"), .FechaPago = CLS_IoXMLBAL.Fecha(A(n, "FechaPago")),
                               .FechaInicialPago = CLS_IoXMLBAL.Fecha(A(n, "FechaInicialPago")), .FechaFinalPago = CLS_IoXMLBAL.Fecha(A(n, "FechaFinalPago")),
                               .PercepcionesEntity = If(Percepciones Is Nothing, Nothing, New PercepcionesEntity With {
                                   .TotalGravado = CLS_IoXMLBAL.Numero(A(Percepciones, "TotalGravado")), .TotalExento = CLS_IoXMLBAL.Numero(A(Percepciones, "TotalExento"))}),
                               .DeduccionesEntity = If(Deducciones Is Nothing, Nothing, New DeduccionesEntity With {
                                   .TotalGravado = CLS_IoXMLBAL.Numero(A(Deducciones, "TotalGravado")), .TotalExento = CLS_IoXMLBAL.Numero(A(Deducciones, "TotalExento"))})}
                       End Function).ToList()
        End Function

        ''' <summary>
        ''' The payroll 1.2 complements of a CFDI 3.3, from the DataSet of its text: the table Nomina
        ''' and the payroll's own Receptor table.
        ''' </summary>
        Public Function CreateNomina12Object3_3_List(Nomina As DataSet, Comprobante As cfdv3_3.Comprobante) As List(Of NominaEntity12)
            ' The namespace picks the payroll's Receptor table apart from the CFDI's own Receptor
            ' table; without a payroll Receptor this is Nothing.
            Dim Receptores = Nomina.Tables("Receptor", CLS_IoXMLBAL.Nomina12.NamespaceName)
            ' A missing row, a missing column and DBNull all give Nothing.
            Dim V = Function(r As DataRow, c As String) If(r IsNot Nothing AndAlso r.Table.Columns.Contains(c) AndAlso Not IsDBNull(r(c)), CStr(r(c)), Nothing)
            ' Pairs the i-th Nomina row with the i-th payroll Receptor row by position. When there
            ' are fewer Receptor rows, NumEmpleado and PeriodicidadPago are left as Nothing.
            Return Nomina.Tables("Nomina").Rows.Cast(Of DataRow)().Select(Function(n, i)
                                                                               Dim R = If(Receptores IsNot Nothing AndAlso i < Receptores.Rows.Count, Receptores.Rows(i), Nothing)
                                                                               Return New NominaEntity12 With {
                                                                                   .Version = V(n, "Version"), .TipoNomina = V(n, "TipoNomina"), .NumEmpleado = V(R, "NumEmpleado"),
                                                                                   .PeriodicidadPago = V(R, "PeriodicidadPago"), .FechaPago = CLS_IoXMLBAL.Fecha(V(n, "FechaPago")),
                                                                                   .FechaInicialPago = CLS_IoXMLBAL.Fecha(V(n, "FechaInicialPago")), .FechaFinalPago = CLS_IoXMLBAL.Fecha(V(n, "FechaFinalPago")),
                                                                                   .TotalPercepciones = CLS_IoXMLBAL.Numero(V(n, "TotalPercepciones")),
                                                                                   .TotalDeducciones = CLS_IoXMLBAL.Numero(V(n, "TotalDeducciones")),
                                                                                   .TotalOtrosPagos = CLS_IoXMLBAL.Numero(V(n, "TotalOtrosPagos"))}
                                                                           End Function).ToList()
        End Function

#End Region

#Region "Recibos"

        ''' <summary>
        ''' Inserts one gRecibos row and returns its key, so the caller can later link it to the
        ''' master with ActualizarComprobanteIdXUUID.
        ''' </summary>
        Private Function Guardar(Rfc As String, Nomina As NominaEntity12, Uuid As String) As String
            Dim Key = Clave(Rfc, Nomina, Uuid)
            InsertRow(ConnectionString, "gRecibos", New Dictionary(Of String, Object) From {
                {"CLAVE_NOMINA", Key}, {"UUID", Uuid}, {"VERSION", Nomina.Version}, {"TIPO_NOMINA", Nomina.TipoNomina}, {"NUM_EMPLEADO", Nomina.NumEmpleado},
                {"PERIODICIDAD_PAGO", Nomina.PeriodicidadPago}, {"FECHA_PAGO", Nomina.FechaPago}, {"FECHA_INICIAL_PAGO", Nomina.FechaInicialPago},
                {"FECHA_FINAL_PAGO", Nomina.FechaFinalPago}, {"TOTAL_PERCEPCIONES", Nomina.TotalPercepciones}, {"TOTAL_DEDUCCIONES", Nomina.TotalDeducciones},
                {"TOTAL_OTROS_PAGOS", Nomina.TotalOtrosPagos}})
            Return Key
        End Function

        ''' <summary>
        ''' Stores the receipts of the file's payroll complements; returns the first payroll key and
        ''' sets the complement's version.
        ''' </summary>
        Private Function SaveFile(FilePath As String, ByRef NominaVersion As String, Uuid As String) As String
            ' The file is read again from disk. NominaVersion ends up as the version of the last
            ' complement, and the result is Nothing when the file has no payroll complement.
            Dim Root = XDocument.Load(FilePath).Root
            Dim Claves As New List(Of String)
            For Each Nomina In Nominas(Root)
                NominaVersion = Nomina.Version
                Claves.Add(Guardar(Receptor(Root), Nomina, Uuid))
            Next
            Return Claves.FirstOrDefault()
        End Function

        ''' <summary>
        ''' Like the 3.2 overload, this reads everything from the file through SaveFile.
        ''' </summary>
        Public Function Save(FilePath As String, Comprobante As cfdv2_2.Comprobante, ByRef NominaVersion As String, Uuid As String) As String
            Return SaveFile(FilePath, NominaVersion, Uuid)
        End Function

        Public Function Save(FilePath As String, Comprobante As cfdv3_2.Comprobante, ByRef NominaVersion As String, Uuid As String) As String
            Return SaveFile(FilePath, NominaVersion, Uuid)
        End Function

        ''' <summary>
        ''' Stores the receipts of the payroll 1.2 entries, adding their keys to Claves.
        ''' </summary>
        Public Sub Save3_3_List(FilePath As String, Nominas As List(Of NominaEntity12), Comprobante As cfdv3_3.Comprobante, ByRef Claves As List(Of String),
                                ByRef NominaVersion As String, Uuid As String)
            ' The receiver RFC is read once from the file. Keys are appended in the order of the
            ' list, and Claves must already be a list because Add is called on it.
            Dim Rfc = Receptor(XDocument.Load(FilePath).Root)
            For Each Nomina In Nominas
                Claves.Add(Guardar(Rfc, Nomina, Uuid))
                NominaVersion = Nomina.Version
            Next
        End Sub

        ''' <summary>
        ''' With no payroll, Info is left untouched. FechaPago and PeriodicidadPago are always
        ''' overwritten, even with Nothing, while TipoNomina, which 1.1 lacks, is only replaced when
        ''' present.
        ''' </summary>
        Private Shared Sub Llenar(ByRef Info As CLS_gMaestraInfo, Nomina As NominaEntity12)
            If Nomina Is Nothing Then Return
            Info.FechaPago = Nomina.FechaPago
            Info.PeriodicidadPago = Nomina.PeriodicidadPago
            If Nomina.TipoNomina IsNot Nothing Then Info.TipoNomina = Nomina.TipoNomina
        End Sub

        Public Sub FillgMaestraObjectWithRecibo(ByRef Info As CLS_gMaestraInfo, FilePath As String)
            ' Only the first payroll complement of the file fills the master.
            Llenar(Info, Nominas(XDocument.Load(FilePath).Root).FirstOrDefault())
        End Sub

        Public Sub FillgMaestraObjectWithRecibo12(ByRef Info As CLS_gMaestraInfo, FilePath As String)
            Llenar(Info, Nominas(XDocument.Load(FilePath).Root).FirstOrDefault())
        End Sub

        Public Sub FillgMaestraObjectWithRecibo12_3_3_List(ByRef Info As CLS_gMaestraInfo, Nomina As NominaEntity12)
            Llenar(Info, Nomina)
        End Sub

        ''' <summary>
        ''' Links the receipt with that payroll key to the master row of that UUID.
        ''' </summary>
        Public Sub ActualizarComprobanteIdXUUID(ClaveNomina As String, Uuid As String)
            ' MAX takes the newest master row when the UUID appears more than once, and with none
            ' the link becomes NULL. A Nothing key is sent as DBNull, and an equality test with
            ' NULL matches no receipt.
            SqlHelper.ExecuteNonQuery("UPDATE gRecibos SET ID_GMAESTRA = (SELECT MAX(NUM_DOC) FROM gMaestra WHERE UUID = @UUID) WHERE CLAVE_NOMINA = @CLAVE",
                                      ConnectionString, New SqlParameter("@UUID", Uuid), New SqlParameter("@CLAVE", If(CObj(ClaveNomina), DBNull.Value)))
        End Sub

        ''' <summary>
        ''' Stores the payments complement of the file for the master row.
        ''' </summary>
        Public Sub Save3_3Pagos(FilePath As String, IdgMaestra As Integer, ConnectionString As String, ConImpuestos As Boolean)
            ' Each payment is inserted under the master id. The id Insert2 returns becomes the
            ' OperacionId of that payment's documents, so every payment must be stored before its
            ' documents.
            Dim Pagos As New CLS_ComplementosPagosBAL
            For Each Pago In Pagos.GetListPagosFromXML(FilePath, ConImpuestos)
                Pago.OperacionId = IdgMaestra
                Dim IdPago = Pagos.Insert2(Pago, ConnectionString)
                For Each Documento In Pago.Documentos
                    Documento.OperacionId = IdPago
                    Pagos.Insert3(Documento, ConnectionString)
                Next
            Next
        End Sub

#End Region

    End Class

End Namespace
