Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer

    ''' <summary>
    ''' Data access for the CFDI master table (gMaestra) on its own connection string, which defaults
    ''' to the system one.
    ''' </summary>
    Public Class CLS_gMaestraDAL

        ''' <summary>
        ''' The table name is put straight into each SQL text below.
        ''' </summary>
        Public Const TableName As String = "gMaestra"

        Public Property ConnectionString As String

        Public Sub New()
            ' Without a configuration the property stays Nothing until the caller sets it.
            If PROCNASA.GLOBAL.CONFIG IsNot Nothing Then ConnectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        End Sub

        ''' <summary>
        ''' The keys serve as both column names and parameter names, so a key must match a gMaestra
        ''' column exactly. NUM_DOC, FHA_ALTA and USUARIO are left out; only Insert adds them.
        ''' </summary>
        Private Shared Function Values(Info As CLS_gMaestraInfo) As Dictionary(Of String, Object)
            Return New Dictionary(Of String, Object) From {
                {"UUID", Info.uuid}, {"XML", Info.XML}, {"VERSION_CFDI", Info.VersionCFDI}, {"SERIE", Info.Serie}, {"FOLIO", Info.Folio},
                {"ORIGEN", Info.Origen}, {"TIPO_COMPROBANTE", Info.TipoComprobante}, {"FECHA_FACTURACION", Info.FechaFacturacion},
                {"FECHA_PAGO", Info.FechaPago}, {"RFC_EMISOR", Info.RFCEmisor}, {"RFC_RECEPTOR", Info.RFCReceptor},
                {"RAZON_SOCIAL_RECEPTOR", Info.RazonSocialReceptor}, {"LUGAR_EXPEDICION", Info.LugarExpedicion}, {"SUBTOTAL", Info.Subtotal},
                {"DESCUENTO", Info.Descuento}, {"TOTAL", Info.Total}, {"MONEDA", Info.Moneda}, {"TIPO_CAMBIO", Info.TipoDeCambio},
                {"SE_CONVIRTIO_MXN", Info.SeConvirtioMXN}, {"MONTO_PAGO", Info.MontoPago}, {"IS_VALID", Info.IsValid}, {"ID_PDF", Info.IdPDF},
                {"ACUSE_CANCELADO", Info.AcuseCancelado}, {"CLAVE_NOMINA", Info.ClaveNomina}, {"TIPO_NOMINA", Info.TipoNomina},
                {"PERIODICIDAD_PAGO", Info.PeriodicidadPago}, {"ISH", Info.ISH}, {"CANCELADO", Info.Cancelado}}
        End Function

        ''' <summary>
        ''' Each key becomes "@" plus the key. A Nothing value is sent as DBNull.
        ''' </summary>
        Private Shared Function Parameters(Columns As Dictionary(Of String, Object)) As SqlParameter()
            Return Columns.Select(Function(c) New SqlParameter("@" & c.Key, If(c.Value, DBNull.Value))).ToArray()
        End Function

        ''' <summary>
        ''' Adds the CFDI with the next NUM_DOC, registered now; returns the NUM_DOC.
        ''' </summary>
        Public Function Insert(Info As CLS_gMaestraInfo) As Integer
            Dim Columns = Values(Info)
            ' ABS makes soft-deleted rows count: with rows 3 and -5 the next number is 6, and an
            ' empty table gives 1.
            Columns("NUM_DOC") = CInt(SqlHelper.ExecuteScalar($"SELECT COALESCE(MAX(ABS(NUM_DOC)), 0) + 1 FROM {TableName}", ConnectionString))
            ' The registration time is the local clock of the machine running this code.
            Columns("FHA_ALTA") = Date.Now
            ' With no logged user, USUARIO is stored as null.
            Columns("USUARIO") = If(PROCNASA.GLOBAL.gUsuario Is Nothing, Nothing, PROCNASA.GLOBAL.gUsuario.Login)
            ' The column list and the parameter list come from the same Keys collection, so names
            ' and placeholders stay paired in one order.
            SqlHelper.ExecuteNonQuery($"INSERT INTO {TableName} ({String.Join(", ", Columns.Keys)}) VALUES ({String.Join(", ", Columns.Keys.Select(Function(k) "@" & k))})",
                                      ConnectionString, Parameters(Columns))
            ' The number computed above is returned, not one read back from the table.
            Return CInt(Columns("NUM_DOC"))
        End Function

        Public Function Update(Info As CLS_gMaestraInfo) As Integer
            Dim Columns = Values(Info)
            ' SET is built before NUM_DOC is added below, so NUM_DOC appears only in WHERE. Moving
            ' the next line above this one would put NUM_DOC into SET as well. FHA_ALTA and
            ' USUARIO are never rewritten.
            Dim Sets = String.Join(", ", Columns.Keys.Select(Function(k) $"{k} = @{k}"))
            Columns("NUM_DOC") = Info.ID
            Return SqlHelper.ExecuteNonQuery($"UPDATE {TableName} SET {Sets} WHERE NUM_DOC = @NUM_DOC", ConnectionString, Parameters(Columns))
        End Function

        Private Shared Function Texto(Value As Object) As String
            Return If(IsDBNull(Value), Nothing, CStr(Value))
        End Function

        Private Shared Function Numero(Value As Object) As Double
            Return If(IsDBNull(Value), 0.0, CDbl(Value))
        End Function

        ''' <summary>
        ''' NUM_DOC must be non-null. Null text reads as Nothing, null numbers as 0, null flags as
        ''' False, and MontoPago is read as a Decimal rather than a Double.
        ''' </summary>
        Public Function GetEntityObject(Row As DataRow) As CLS_gMaestraInfo
            If Row Is Nothing Then Throw New Exception("Sin datos en DataRow")
            Return New CLS_gMaestraInfo With {
                .ID = CInt(Row("NUM_DOC")), .uuid = Texto(Row("UUID")), .XML = Texto(Row("XML")), .VersionCFDI = Texto(Row("VERSION_CFDI")),
                .Serie = Texto(Row("SERIE")), .Folio = Texto(Row("FOLIO")), .Origen = Texto(Row("ORIGEN")), .TipoComprobante = Texto(Row("TIPO_COMPROBANTE")),
                .FechaFacturacion = If(IsDBNull(Row("FECHA_FACTURACION")), Nothing, CDate(Row("FECHA_FACTURACION"))),
                .FechaPago = If(IsDBNull(Row("FECHA_PAGO")), Nothing, CDate(Row("FECHA_PAGO"))),
                .RFCEmisor = Texto(Row("RFC_EMISOR")), .RFCReceptor = Texto(Row("RFC_RECEPTOR")), .RazonSocialReceptor = Texto(Row("RAZON_SOCIAL_RECEPTOR")),
                .LugarExpedicion = Texto(Row("LUGAR_EXPEDICION")), .Subtotal = Numero(Row("SUBTOTAL")), .Descuento = Numero(Row("DESCUENTO")), .Total = Numero(Row("TOTAL")),
                .Moneda = Texto(Row("MONEDA")), .TipoDeCambio = Numero(Row("TIPO_CAMBIO")), .SeConvirtioMXN = Not IsDBNull(Row("SE_CONVIRTIO_MXN")) AndAlso CBool(Row("SE_CONVIRTIO_MXN")),
                .MontoPago = If(IsDBNull(Row("MONTO_PAGO")), 0D, CDec(Row("MONTO_PAGO"))), .IsValid = Not IsDBNull(Row("IS_VALID")) AndAlso CBool(Row("IS_VALID")),
                .IdPDF = If(IsDBNull(Row("ID_PDF")), 0, CInt(Row("ID_PDF"))), .AcuseCancelado = Texto(Row("ACUSE_CANCELADO")),
                .ClaveNomina = Texto(Row("CLAVE_NOMINA")), .TipoNomina = Texto(Row("TIPO_NOMINA")), .PeriodicidadPago = Texto(Row("PERIODICIDAD_PAGO")), .ISH = Numero(Row("ISH")), .Cancelado = Not IsDBNull(Row("CANCELADO")) AndAlso CBool(Row("CANCELADO"))}
        End Function

        ''' <summary>
        ''' The rows of the master table that meet the condition (plain SQL over its columns, with
        ''' the values as parameters).
        ''' </summary>
        Public Function GetSimpleDatatable(Condition As String, ParamArray Parameters As SqlParameter()) As DataTable
            ' Condition is placed after "NUM_DOC > 0 AND" as given, and its @ names must match the
            ' Parameters passed. An OR condition needs its own parentheses, or AND binds first and
            ' negated rows can come back.
            Return SqlHelper.ExecuteDatatable($"SELECT * FROM {TableName} WHERE NUM_DOC > 0 AND {Condition} ORDER BY NUM_DOC", ConnectionString, Parameters)
        End Function

        Public Function GetEntityObject(Id As Integer) As CLS_gMaestraInfo
            ' Negative numbers never match because of the NUM_DOC > 0 filter. No row returns
            ' Nothing.
            Return GetSimpleDatatable("NUM_DOC = @ID", New SqlParameter("@ID", Id)).Rows.Cast(Of DataRow)().Select(Function(Row) GetEntityObject(Row)).FirstOrDefault()
        End Function

        Public Function GetEntityObjectByUUID(Uuid As String) As CLS_gMaestraInfo
            ' UPPER on both sides makes the match case-insensitive. If several rows share a UUID,
            ' the lowest NUM_DOC wins.
            Return GetSimpleDatatable("UPPER(UUID) = UPPER(@UUID)", New SqlParameter("@UUID", Uuid)).Rows.Cast(Of DataRow)().Select(Function(Row) GetEntityObject(Row)).FirstOrDefault()
        End Function

    End Class

End Namespace
