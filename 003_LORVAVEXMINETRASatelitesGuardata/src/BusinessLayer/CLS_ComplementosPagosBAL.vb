Imports System.Xml.Linq
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace BusinessLayer

    ''' <summary>
    ''' The payments complement (Recepción de pagos 1.0) of a CFDI: read from its file and stored as
    ''' payments, their related documents and their taxes.
    ''' </summary>
    Public Class CLS_ComplementosPagosBAL

        ''' <summary>
        ''' Descendants and Elements below match only elements in this namespace. Elements with the
        ''' same local name in another namespace are ignored.
        ''' </summary>
        Public Shared ReadOnly Pagos As XNamespace = "http://www.sat.gob.mx/Pagos"

        ''' <summary>
        ''' The payments of the CFDI file, with their documents and taxes; an empty list without the
        ''' complement.
        ''' </summary>
        Public Function GetListPagosFromXML(FilePath As String, ConImpuestos As Boolean) As List(Of CLS_Pago)
            ' A and N read an attribute as text and as a number through CLS_IoXMLBAL. What a
            ' missing attribute yields is decided there.
            Dim A = Function(e As XElement, Name As String) CLS_IoXMLBAL.Attr(e, Name)
            Dim N = Function(e As XElement, Name As String) CLS_IoXMLBAL.Numero(CLS_IoXMLBAL.Attr(e, Name))
            ' Each Pago element at any depth becomes one CLS_Pago, with its direct
            ' DoctoRelacionado children as documents; a file without Pago gives an empty list.
            ' Taxes are read only when ConImpuestos is True, and otherwise every payment gets an
            ' empty tax list. Retencion and Traslado are found at any depth under each Impuestos.
            ' OperacionId is never set here, so the caller must assign it before the Insert
            ' methods store the entities.
            Return XDocument.Load(FilePath).Descendants(Pagos + "Pago").Select(Function(p) New CLS_Pago With {
                .FechaPago = CLS_IoXMLBAL.Fecha(A(p, "FechaPago")), .FormaDePagoP = A(p, "FormaDePagoP"), .MonedaP = A(p, "MonedaP"), .Monto = N(p, "Monto"),
                .Documentos = p.Elements(Pagos + "DoctoRelacionado").Select(Function(d) New CLS_DoctoRelacionado With {
                    .IdDocumento = A(d, "IdDocumento"), .NumParcialidad = CInt(N(d, "NumParcialidad")), .ImpSaldoAnt = N(d, "ImpSaldoAnt"),
                    .ImpPagado = N(d, "ImpPagado"), .ImpSaldoInsoluto = N(d, "ImpSaldoInsoluto")}).ToList(),
                .Impuestos = If(ConImpuestos, p.Elements(Pagos + "Impuestos").Select(Function(i) New CLS_Impuestos With {
                    .Retenciones = i.Descendants(Pagos + "Retencion").Select(Function(r) New CLS_Retencion With {.Impuesto = A(r, "Impuesto"), .Importe = N(r, "Importe")}).ToList(),
                    .Traslados = i.Descendants(Pagos + "Traslado").Select(Function(t) New CLS_Traslado With {
                        .Impuesto = A(t, "Impuesto"), .TipoFactor = A(t, "TipoFactor"), .TasaOCuota = N(t, "TasaOCuota"), .Importe = N(t, "Importe")}).ToList()}).ToList(),
                    New List(Of CLS_Impuestos))}).ToList()
        End Function

        ''' <summary>
        ''' Stores the payment of the master row OperacionId; returns its Id.
        ''' </summary>
        Public Function Insert2(Pago As CLS_Pago, ConnectionString As String) As Integer
            ' Writes one gPagos row with the OperacionId already on Pago and returns what
            ' InsertRow returns for it.
            Return InsertRow(ConnectionString, "gPagos", New Dictionary(Of String, Object) From {
                {"OPERACION_ID", Pago.OperacionId}, {"FECHA_PAGO", Pago.FechaPago}, {"FORMA_PAGO", Pago.FormaDePagoP}, {"MONEDA", Pago.MonedaP}, {"MONTO", Pago.Monto}})
        End Function

        ''' <summary>
        ''' Insert3 to Insert6 each add one child row tied to the OperacionId of the entity passed
        ''' in. None of them checks here that the parent row exists.
        ''' </summary>
        Public Sub Insert3(Documento As CLS_DoctoRelacionado, ConnectionString As String)
            InsertRow(ConnectionString, "gPagosDocumentos", New Dictionary(Of String, Object) From {
                {"OPERACION_ID", Documento.OperacionId}, {"ID_DOCUMENTO", Documento.IdDocumento}, {"NUM_PARCIALIDAD", Documento.NumParcialidad},
                {"IMP_SALDO_ANT", Documento.ImpSaldoAnt}, {"IMP_PAGADO", Documento.ImpPagado}, {"IMP_SALDO_INSOLUTO", Documento.ImpSaldoInsoluto}})
        End Sub

        ''' <summary>
        ''' Only the link is stored. The retentions and transfers of that tax block go in through
        ''' Insert5 and Insert6, with their own OperacionId.
        ''' </summary>
        Public Function Insert4(Impuestos As CLS_Impuestos, ConnectionString As String) As Integer
            Return InsertRow(ConnectionString, "gPagosImpuestos", New Dictionary(Of String, Object) From {{"OPERACION_ID", Impuestos.OperacionId}})
        End Function

        Public Sub Insert5(Retencion As CLS_Retencion, ConnectionString As String)
            InsertRow(ConnectionString, "gPagosRetenciones", New Dictionary(Of String, Object) From {
                {"OPERACION_ID", Retencion.OperacionId}, {"IMPUESTO", Retencion.Impuesto}, {"IMPORTE", Retencion.Importe}})
        End Sub

        ''' <summary>
        ''' Unlike a retention, a transfer also stores TipoFactor and TasaOCuota.
        ''' </summary>
        Public Sub Insert6(Traslado As CLS_Traslado, ConnectionString As String)
            InsertRow(ConnectionString, "gPagosTraslados", New Dictionary(Of String, Object) From {
                {"OPERACION_ID", Traslado.OperacionId}, {"IMPUESTO", Traslado.Impuesto}, {"TIPO_FACTOR", Traslado.TipoFactor},
                {"TASA_O_CUOTA", Traslado.TasaOCuota}, {"IMPORTE", Traslado.Importe}})
        End Sub

    End Class

End Namespace
