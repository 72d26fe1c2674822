Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace BusinessLayer

    ''' <summary>
    ''' The transferred taxes of the stored CFDI.
    ''' </summary>
    Public Class CLS_gTrasladosBAL
        ''' <summary>
        ''' Through ?., the property is Nothing when the global configuration isn't loaded yet. It
        ''' is read once at creation, so a configuration loaded later is not picked up unless the
        ''' property is set.
        ''' </summary>
        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG?.SystemConnectionString

        ''' <summary>
        ''' Stores one transferred tax tied to the stored CFDI by IdgMaestra, and returns
        ''' InsertRow's result.
        ''' </summary>
        Public Function Save(Info As CLS_gTrasladosInfo) As Integer
            Return InsertRow(ConnectionString, "gTraslados", New Dictionary(Of String, Object) From {
                {"ID_GMAESTRA", Info.IdgMaestra}, {"TIPO", Info.Tipo}, {"IMPUESTO", Info.Impuesto}, {"TASA", Info.Tasa}, {"IMPORTE", Info.Importe}})
        End Function
    End Class

    ''' <summary>
    ''' The withheld taxes of the stored CFDI.
    ''' </summary>
    Public Class CLS_gRetencionesBAL
        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG?.SystemConnectionString

        ''' <summary>
        ''' gRetenciones gets the same columns as gTraslados; only the table differs.
        ''' </summary>
        Public Function Save(Info As CLS_gRetencionesInfo) As Integer
            Return InsertRow(ConnectionString, "gRetenciones", New Dictionary(Of String, Object) From {
                {"ID_GMAESTRA", Info.IdgMaestra}, {"TIPO", Info.Tipo}, {"IMPUESTO", Info.Impuesto}, {"TASA", Info.Tasa}, {"IMPORTE", Info.Importe}})
        End Function
    End Class

    ''' <summary>
    ''' The import log of the CFDI.
    ''' </summary>
    Public Class CLS_BitacoraBAL
        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG?.SystemConnectionString

        ''' <summary>
        ''' Records an event of the satellite's log (table gBitacora) in the system database.
        ''' </summary>
        Public Shared Sub PushBitacora(Evento As String, Archivo As String, Detalle As String, Cantidad As Integer, Estado As String, Origen As String, Observaciones As String)
            ' FECHA is the local time of the call, and USUARIO is Nothing when nobody is signed
            ' in. This reads CONFIG without ?., so the configuration must be loaded before the
            ' call.
            InsertRow(PROCNASA.GLOBAL.CONFIG.SystemConnectionString, "gBitacora", New Dictionary(Of String, Object) From {
                {"FECHA", Date.Now}, {"EVENTO", Evento}, {"ARCHIVO", Archivo}, {"DETALLE", Detalle}, {"CANTIDAD", Cantidad}, {"ESTADO", Estado},
                {"ORIGEN", Origen}, {"OBSERVACIONES", Observaciones}, {"USUARIO", PROCNASA.GLOBAL.gUsuario?.Login}})
        End Sub
    End Class

    ''' <summary>
    ''' The groupings a stored CFDI can be assigned to (table gAgrupaciones).
    ''' </summary>
    Public Class CLS_AgrupacionesBAL
        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG?.SystemConnectionString

        Public Function GetEntityObjects() As List(Of CLS_AgrupacionesInfo)
            ' Groupings come back in ID order. CStr on a NULL NOMBRE throws, so every row needs a
            ' name.
            Return SqlHelper.ExecuteDatatable("SELECT ID, NOMBRE FROM gAgrupaciones ORDER BY ID", ConnectionString).Rows.Cast(Of DataRow)().
                Select(Function(r) New CLS_AgrupacionesInfo With {.Id = CInt(r("ID")), .Nombre = CStr(r("NOMBRE"))}).ToList()
        End Function
    End Class

    ''' <summary>
    ''' The groups of stored CFDI.
    ''' </summary>
    Public Class CLS_GruposComprobantesBAL
    End Class

    ''' <summary>
    ''' The names of the groups of stored CFDI.
    ''' </summary>
    Public Class CLS_GruposNombresBAL
    End Class

    ''' <summary>
    ''' The companies that keep their CFDI in a database of their own.
    ''' </summary>
    Public Class CLS_ComConBAL
        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG?.SystemConnectionString

        Public Function GetEntityObjects() As IList(Of CLS_CompConInfo)
            ' One entry per gCompCon row, pairing an RFC with a connection string. There is no
            ' ORDER BY, so the order is whatever the database returns.
            Return SqlHelper.ExecuteDatatable("SELECT RFC, CONN FROM gCompCon", ConnectionString).Rows.Cast(Of DataRow)().
                Select(Function(r) New CLS_CompConInfo With {.RFC = CStr(r("RFC")), .Conn = CStr(r("CONN"))}).ToList()
        End Function
    End Class

    ''' <summary>
    ''' The import settings; the defaults while none are saved.
    ''' </summary>
    Public Class CLS_GeneralConfigBAL
        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG?.SystemConnectionString

        Public Function GetGeneralConfig() As CLS_GeneralConfigInfo
            ' Only the first row of gConfiguracionGeneral is used. A missing column makes the
            ' DataRow indexer throw.
            Dim Row = SqlHelper.ExecuteDatatable("SELECT * FROM gConfiguracionGeneral", ConnectionString).Rows.Cast(Of DataRow)().FirstOrDefault()
            If Row Is Nothing Then Return New CLS_GeneralConfigInfo()
            ' Texto turns NULL into Nothing, not an empty string.
            Dim Texto = Function(c As String) If(IsDBNull(Row(c)), Nothing, CStr(Row(c)))
            ' SiNo reads NULL as False, so a flag that was never set counts as off.
            Dim SiNo = Function(c As String) Not IsDBNull(Row(c)) AndAlso CBool(Row(c))
            ' TIPO_FECHA is converted without a NULL check and must hold a value, while
            ' TIPO_MIGRACION falls back to 0.
            Return New CLS_GeneralConfigInfo With {
                .TipoFecha = CInt(Row("TIPO_FECHA")), .ImportErrorPath = Texto("IMPORT_ERROR_PATH"), .ExportNameFormat = Texto("FORMATO_SALIDA"),
                .MostrarImpuestos = SiNo("MOSTRAR_IMPUESTOS"), .MostrarImpuestosDet = SiNo("MOSTRAR_IMPUESTOS_DET"), .MostrarImpuestosSum = SiNo("MOSTRAR_IMPUESTOS_SUM"),
                .IDProyEspirit = Texto("ID_PROY_ESPIRIT"), .ImportarEspirit = SiNo("IMPORTAR_ESPIRIT"), .TipoMigracion = If(IsDBNull(Row("TIPO_MIGRACION")), 0, CInt(Row("TIPO_MIGRACION")))}
        End Function
    End Class

    ''' <summary>
    ''' The CFDI's foreign trade complement: the complement, its goods and their specific descriptions.
    ''' </summary>
    Public Class CLS_gComercioExteriorBAL
        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG?.SystemConnectionString

        ''' <summary>
        ''' Maps the part names that DeleteComercioExterior accepts to their tables. Only these
        ''' three keys are valid.
        ''' </summary>
        Private Shared ReadOnly Tablas As New Dictionary(Of String, String) From {
            {"ComercioExterior", "gComercioExterior"}, {"Mercancia", "gMercancias"}, {"DescripcionEspecifica", "gDescripcionesEspecificas"}}

        ''' <summary>
        ''' Deletes the rows of that part (ComercioExterior, Mercancia or DescripcionEspecifica) that
        ''' belong to the given parent.
        ''' </summary>
        Public Sub DeleteComercioExterior(Tabla As String, OperacionId As Integer)
            ' The table name comes from the dictionary, not from the caller's text, so an unknown
            ' part throws KeyNotFoundException before any SQL runs. For example, "Mercancia"
            ' deletes the gMercancias rows with that OPERACION_ID.
            SqlHelper.ExecuteNonQuery($"DELETE FROM {Tablas(Tabla)} WHERE OPERACION_ID = @ID", ConnectionString, New SqlParameter("@ID", OperacionId))
        End Sub

        ''' <summary>
        ''' These Save methods take the parent Id as an argument instead of reading it from the
        ''' entity.
        ''' </summary>
        Public Function Save_ComercioExterior(Info As EntityObjects.Complementos.CLS_ComercioExteriorInfo, OperacionId As Integer) As Integer
            Return InsertRow(ConnectionString, "gComercioExterior", New Dictionary(Of String, Object) From {
                {"OPERACION_ID", OperacionId}, {"TIPO_OPERACION", Info.TipoOperacion}, {"CLAVE_PEDIMENTO", Info.ClaveDePedimento},
                {"INCOTERM", Info.Incoterm}, {"TIPO_CAMBIO_USD", Info.TipoCambioUSD}, {"TOTAL_USD", Info.TotalUSD}})
        End Function

        Public Function Save_Mercancia(Info As EntityObjects.Complementos.CLS_Mercancia, OperacionId As Integer) As Integer
            Return InsertRow(ConnectionString, "gMercancias", New Dictionary(Of String, Object) From {
                {"OPERACION_ID", OperacionId}, {"NO_IDENTIFICACION", Info.NoIdentificacion}, {"FRACCION_ARANCELARIA", Info.FraccionArancelaria},
                {"CANTIDAD_ADUANA", Info.CantidadAduana}, {"VALOR_DOLARES", Info.ValorDolares}})
        End Function

        Public Sub Save_DescripcionEspecifica(Info As EntityObjects.Complementos.CLS_DescripcionEspecifica, OperacionId As Integer)
            InsertRow(ConnectionString, "gDescripcionesEspecificas", New Dictionary(Of String, Object) From {
                {"OPERACION_ID", OperacionId}, {"MARCA", Info.Marca}, {"MODELO", Info.Modelo}, {"NUMERO_SERIE", Info.NumeroSerie}})
        End Sub
    End Class

    ''' <summary>
    ''' The additional books the import fills from the CFDI, by its UUID: the concepts book (the first flag).
    ''' </summary>
    Public Class CLS_AdditionalComponentsBAL
        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG?.SystemConnectionString

        Public Sub FillAdditionalBooks(Origen As String, FilePath As String, Books As List(Of Boolean))
            ' Books(0) is the only flag read. An empty list or a False first flag leaves the
            ' database untouched and the file unopened.
            If Books.Count = 0 OrElse Not Books(0) Then Return
            Dim Root = Xml.Linq.XDocument.Load(FilePath).Root
            ' ?.ToUpper keeps a Nothing UUID as Nothing instead of throwing.
            Dim Uuid = CLS_IoXMLBAL.Attr(Root.Descendants(CLS_IoXMLBAL.Timbre + "TimbreFiscalDigital").FirstOrDefault(), "UUID")?.ToUpper()
            ' The concepts already stored for this UUID are deleted first, so importing the same
            ' CFDI again replaces its rows instead of duplicating them.
            SqlHelper.ExecuteNonQuery("DELETE FROM gConceptos WHERE UUID = @UUID", ConnectionString, New SqlParameter("@UUID", Uuid))
            ' Concepts are looked up in the namespace of the root element, so whatever namespace
            ' the file declares is followed. Each Concepto at any depth becomes one gConceptos
            ' row.
            For Each Concepto In Root.Descendants(Root.Name.Namespace + "Concepto")
                InsertRow(ConnectionString, "gConceptos", New Dictionary(Of String, Object) From {
                    {"UUID", Uuid}, {"ORIGEN", Origen}, {"DESCRIPCION", CLS_IoXMLBAL.Attr(Concepto, "Descripcion")},
                    {"CANTIDAD", CLS_IoXMLBAL.Numero(CLS_IoXMLBAL.Attr(Concepto, "Cantidad"))}, {"VALOR_UNITARIO", CLS_IoXMLBAL.Numero(CLS_IoXMLBAL.Attr(Concepto, "ValorUnitario"))},
                    {"IMPORTE", CLS_IoXMLBAL.Numero(CLS_IoXMLBAL.Attr(Concepto, "Importe"))}})
            Next
        End Sub
    End Class

End Namespace
