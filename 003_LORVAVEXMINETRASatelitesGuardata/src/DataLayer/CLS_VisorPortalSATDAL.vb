Imports System.Data.SqlClient
Imports System.Globalization
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer

    ''' <summary>
    ''' Data access for the SAT portal's income viewer book (VisorIngresoPortalSAT). Reads return only
    ''' rows with a positive NUM_DOC, and Delete negates it.
    ''' </summary>
    Public Class CLS_VisorPortalSATDAL

        ''' <summary>
        ''' BookName comes from the viewer BAL's constant, so this class and the BAL always name the
        ''' same table; every query below places it directly into the SQL text.
        ''' </summary>
        Private Const BookName As String = CLS_VisorPortalSATBAL.BookName
        ''' <summary>
        ''' NUM_DOC must stay first: GetListValues skips this first name and pairs the remaining
        ''' fourteen with its Values array by position, so adding or reordering a column here means
        ''' changing that array in the same order.
        ''' </summary>
        Private Const Columns As String = "NUM_DOC, EJERCICIO, PERIODO, VIGENTES, CANCELADOS, TOTAL, SUBTOTAL, DESCUENTO, RET_ISR, RET_IVA, RET_IEPS, RET_TOTAL, TRAS_IVA, TRAS_IEPS, TRAS_TOTAL"

        Public Property ConnectionString As String

        ''' <summary>
        ''' The connection string is taken from the global configuration only when that
        ''' configuration exists and holds a non-empty system string; otherwise it stays Nothing
        ''' until the caller sets it.
        ''' </summary>
        Public Sub New()
            If PROCNASA.GLOBAL.CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty(PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then
                ConnectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            End If
        End Sub

        Private Function GetListValues(ObjInfo As CLS_VisorPortalSATInfo) As List(Of CLS_FieldValues)
            Dim Num = eBOOK.DataLayer.ModEnums.FieldType.Numero
            ' The order here mirrors Columns after NUM_DOC: EJERCICIO, PERIODO, VIGENTES and
            ' onward to TRAS_TOTAL.
            Dim Values = New Object() {ObjInfo.Ejercicio, ObjInfo.Periodo, ObjInfo.Vigentes, ObjInfo.Cancelados, ObjInfo.Total, ObjInfo.Subtotal, ObjInfo.Descuento,
                                       ObjInfo.RetenidoISR, ObjInfo.RetenidoIVA, ObjInfo.RetenidoIEPS, ObjInfo.RetenidoTotal, ObjInfo.TrasladadoIVA, ObjInfo.TrasladadoIEPS, ObjInfo.TrasladadoTotal}
            ' After Skip(1) the index i starts at EJERCICIO, so i = 1 is PERIODO, the only field
            ' sent as text. Every value is converted with the invariant culture, so 1234.5 is sent
            ' as "1234.5" whatever the machine's locale.
            Return Columns.Split(","c).Skip(1).Select(Function(Column, i) New CLS_FieldValues(Column.Trim(), Convert.ToString(Values(i), CultureInfo.InvariantCulture),
                                                                                                If(i = 1, eBOOK.DataLayer.ModEnums.FieldType.Texto, Num))).ToList()
        End Function

        ''' <summary>
        ''' CInt and CDbl throw on a NULL column, so every numeric column of the row must hold a
        ''' value; a NULL PERIODO becomes an empty string through ToString.
        ''' </summary>
        Public Function GetEntityObject(Row As DataRow) As CLS_VisorPortalSATInfo
            If Row Is Nothing Then Throw New Exception("Sin datos en DataRow")
            Return New CLS_VisorPortalSATInfo With {
                .Id = CInt(Row("NUM_DOC")), .Ejercicio = CInt(Row("EJERCICIO")), .Periodo = Row("PERIODO").ToString(),
                .Vigentes = CInt(Row("VIGENTES")), .Cancelados = CInt(Row("CANCELADOS")), .Total = CDbl(Row("TOTAL")), .Subtotal = CDbl(Row("SUBTOTAL")),
                .Descuento = CDbl(Row("DESCUENTO")), .RetenidoISR = CDbl(Row("RET_ISR")), .RetenidoIVA = CDbl(Row("RET_IVA")), .RetenidoIEPS = CDbl(Row("RET_IEPS")),
                .RetenidoTotal = CDbl(Row("RET_TOTAL")), .TrasladadoIVA = CDbl(Row("TRAS_IVA")), .TrasladadoIEPS = CDbl(Row("TRAS_IEPS")), .TrasladadoTotal = CDbl(Row("TRAS_TOTAL"))}
        End Function

        ''' <summary>
        ''' Nothing when no active row has that Id.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As CLS_VisorPortalSATInfo
            ' An Id of 0 or below adds no NUM_DOC condition in FindBy, so such a call does not
            ' single out one row.
            Return FindBy(New CLS_VisorPortalSATInfo With {.Id = Id}).FirstOrDefault()
        End Function

        ''' <summary>
        ''' The active rows that match the Id, year and period given (those left at their default
        ''' add no condition).
        ''' </summary>
        Public Function FindBy(ObjInfo As CLS_VisorPortalSATInfo) As List(Of CLS_VisorPortalSATInfo)
            If ObjInfo Is Nothing Then Throw New Exception("Sin datos en la entidad")
            ' The base condition keeps rows marked as deleted (negative NUM_DOC) out of every
            ' read. Each clause ends with a space so the next AND and the final ORDER BY join
            ' cleanly.
            Dim Where As String = "WHERE NUM_DOC > 0 "
            Dim Parameters As New List(Of SqlParameter)
            ' The colon puts both statements under the If, so a parameter is added only together
            ' with its clause. Values travel as SQL parameters and never enter the SQL text.
            If ObjInfo.Id > 0 Then Where &= "AND NUM_DOC = @ID " : Parameters.Add(New SqlParameter("@ID", ObjInfo.Id))
            If ObjInfo.Ejercicio > 0 Then Where &= "AND EJERCICIO = @EJERCICIO " : Parameters.Add(New SqlParameter("@EJERCICIO", ObjInfo.Ejercicio))
            ' Only Nothing skips the period filter; an empty string still adds a condition that
            ' matches rows whose PERIODO is empty.
            If ObjInfo.Periodo IsNot Nothing Then Where &= "AND PERIODO = @PERIODO " : Parameters.Add(New SqlParameter("@PERIODO", ObjInfo.Periodo))
            Return SqlHelper.ExecuteDatatable($"SELECT {Columns} FROM {BookName} {Where}ORDER BY NUM_DOC", ConnectionString, Parameters.ToArray()).
                Rows.Cast(Of DataRow)().Select(Function(Row) GetEntityObject(Row)).ToList()
        End Function

        ''' <summary>
        ''' The active rows, as a lookup shows them.
        ''' </summary>
        Public Function GetSimpleHelpTable() As DataTable
            ' Unlike FindBy, this orders by year first and then by NUM_DOC within each year.
            Return SqlHelper.ExecuteDatatable($"SELECT {Columns} FROM {BookName} WHERE NUM_DOC > 0 ORDER BY EJERCICIO, NUM_DOC", ConnectionString)
        End Function

        Public Function Insert(ObjInfo As CLS_VisorPortalSATInfo) As Integer
            ' NUM_DOC is not among the fields sent, because GetListValues leaves it out, so
            ' ObjInfo.Id plays no part in an insert.
            Return eBOOK.DataLayer.Functions.InsertinBook(BookName, GetListValues(ObjInfo), Nothing)
        End Function

        Public Function Update(ObjInfo As CLS_VisorPortalSATInfo) As Integer
            ' ObjInfo.Id picks the row to update; the field list is the same one that Insert
            ' sends.
            Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, GetListValues(ObjInfo), Nothing, ObjInfo.Id)
        End Function

        ''' <summary>
        ''' Soft delete: True when an active row with that Id was marked.
        ''' </summary>
        Public Function Delete(Id As Integer) As Boolean
            ' NUM_DOC > 0 makes the call one-way. Delete(4) turns row 4 into -4 and returns True;
            ' a second Delete(4), or Delete(-4), matches nothing and returns False instead of
            ' restoring the row.
            Return SqlHelper.ExecuteNonQuery($"UPDATE {BookName} SET NUM_DOC = NUM_DOC * (-1) WHERE NUM_DOC = @ID AND NUM_DOC > 0", ConnectionString, New SqlParameter("@ID", Id)) > 0
        End Function

    End Class

End Namespace
