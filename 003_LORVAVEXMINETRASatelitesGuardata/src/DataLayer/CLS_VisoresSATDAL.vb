Imports System.Data.SqlClient
Imports System.Globalization
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer

    ''' <summary>
    ''' Data access for the SAT viewer book (VisoresSAT_ENC). Reads return only rows with a positive
    ''' NUM_DOC; Delete negates it and Destroy removes rows for good, as in the catalog DALs.
    ''' </summary>
    Public Class CLS_VisoresSATDAL

        ''' <summary>
        ''' This class shares its book name with the BAL's constant, so both classes address the
        ''' same table.
        ''' </summary>
        Private Const BookName As String = CLS_VisoresSATBAL.BookName
        ''' <summary>
        ''' Name of the environment variable that keeps the date of the last update of the viewers.
        ''' </summary>
        Public Const VarEnvLastUpdate As String = "VISORES_SAT_LAST_UPDATE"

        Public Property ConnectionString As String

        ''' <summary>
        ''' As in the portal DAL, the system connection string from the global configuration is used
        ''' only when it is set and not empty; otherwise ConnectionString is Nothing until the
        ''' caller assigns it.
        ''' </summary>
        Public Sub New()
            If PROCNASA.GLOBAL.CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty(PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then
                ConnectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            End If
        End Sub

#Region "Safe-Methods"

        ''' <summary>
        ''' Nothing stays Nothing, whereas Convert.ToString would turn it into an empty string.
        ''' Other values use the invariant culture, so 0.5 becomes "0.5" and not "0,5".
        ''' </summary>
        Private Shared Function Numero(Value As Object) As String
            Return If(Value Is Nothing, Nothing, Convert.ToString(Value, CultureInfo.InvariantCulture))
        End Function

        ''' <summary>
        ''' Builds one field per column except NUM_DOC, so an entity's Id never travels in the
        ''' values. Ejercicio, the counts and the amounts go as numbers; direction, voucher type,
        ''' regime and period go as text.
        ''' </summary>
        Private Function GetListValues(ObjInfo As CLS_VisoresSATInfo) As List(Of CLS_FieldValues)
            Dim Texto = eBOOK.DataLayer.ModEnums.FieldType.Texto
            Dim Num = eBOOK.DataLayer.ModEnums.FieldType.Numero
            With ObjInfo
                ' Column names come from the same DBField constants that GetEntityObject reads, so
                ' a renamed column needs only its constant changed.
                Return New List(Of CLS_FieldValues) From {
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.Ejercicio, Numero(.Ejercicio), Num),
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.FacturaDireccion, .FacturaDireccion, Texto),
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.CFDITipo, .CFDITipo, Texto),
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.Regimen, .Regimen, Texto),
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.Periodo, .Periodo, Texto),
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.Canceladas, Numero(.Canceladas), Num),
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.Vigentes, Numero(.Vigentes), Num),
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.CFDITotal, Numero(.CFDITotal), Num),
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.IngresosCobradosSinImpuestos, Numero(.IngresosCobradosSinImpuestos), Num),
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.ImportePagadoSinImpuesto, Numero(.ImportePagadoSinImpuesto), Num),
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.ImportePagado, Numero(.ImportePagado), Num),
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.Subtotal, Numero(.Subtotal), Num),
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.Descuento, Numero(.Descuento), Num),
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.SubtotalNeto, Numero(.SubtotalNeto), Num),
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.Total, Numero(.Total), Num),
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.RetenidoISR, Numero(.RetenidoISR), Num),
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.RetenidoIVA, Numero(.RetenidoIVA), Num),
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.RetenidoIEPS, Numero(.RetenidoIEPS), Num),
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.RetenidoTotal, Numero(.RetenidoTotal), Num),
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.TrasladadoIVABaseNoObjeto, Numero(.TrasladadoIVABaseNoObjeto), Num),
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.TrasladadoIVABaseExento, Numero(.TrasladadoIVABaseExento), Num),
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.TrasladadoIVABase0, Numero(.TrasladadoIVABase0), Num),
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.TrasladadoIVABase8, Numero(.TrasladadoIVABase8), Num),
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.TrasladadoIVABase16, Numero(.TrasladadoIVABase16), Num),
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.TrasladadoIVAImpuesto8, Numero(.TrasladadoIVAImpuesto8), Num),
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.TrasladadoIVAImpuesto16, Numero(.TrasladadoIVAImpuesto16), Num),
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.TrasladadoIVA, Numero(.TrasladadoIVA), Num),
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.TrasladadoIEPSBase, Numero(.TrasladadoIEPSBase), Num),
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.TrasladadoIEPSImpuesto, Numero(.TrasladadoIEPSImpuesto), Num),
                    New CLS_FieldValues(CLS_VisoresSATInfo.DBField.TrasladadoTotal, Numero(.TrasladadoTotal), Num)}
            End With
        End Function

        ''' <summary>
        ''' Every field that differs from a new entity's value becomes an AND condition.
        ''' </summary>
        Public Function GetSimpleDatatableBy(ObjInfo As CLS_VisoresSATInfo) As DataTable
            Try
                If ObjInfo Is Nothing Then Throw New Exception("Sin datos en la entidad")
                ' Rows with a negative NUM_DOC are soft-deleted and are left out here and in every
                ' other read of this class. Each clause ends with a space so the next AND and the
                ' ORDER BY can follow.
                Dim Where As String = "WHERE NUM_DOC > 0 "
                Dim Parameters As New List(Of SqlParameter)
                ' The colon joins the clause and its parameter under the same If, so they are
                ' always added together.
                If ObjInfo.Id > 0 Then Where &= "AND NUM_DOC = @ID " : Parameters.Add(New SqlParameter("@ID", ObjInfo.Id))
                ' Ejercicio filters only when it is positive, so 0 means any year.
                If ObjInfo.Ejercicio > 0 Then Where &= "AND EJERCICIO = @EJERCICIO " : Parameters.Add(New SqlParameter("@EJERCICIO", ObjInfo.Ejercicio))
                ' Only Id, Ejercicio and the four text keys (direction, type, regime, period) can
                ' add conditions. The count and amount fields never narrow the result, and an
                ' empty string still filters, because only Nothing is skipped.
                If ObjInfo.FacturaDireccion IsNot Nothing Then Where &= "AND FACTURA_DIRECCION = @FACTURA_DIRECCION " : Parameters.Add(New SqlParameter("@FACTURA_DIRECCION", ObjInfo.FacturaDireccion))
                If ObjInfo.CFDITipo IsNot Nothing Then Where &= "AND CFDI_TIPO = @CFDI_TIPO " : Parameters.Add(New SqlParameter("@CFDI_TIPO", ObjInfo.CFDITipo))
                If ObjInfo.Regimen IsNot Nothing Then Where &= "AND REGIMEN = @REGIMEN " : Parameters.Add(New SqlParameter("@REGIMEN", ObjInfo.Regimen))
                If ObjInfo.Periodo IsNot Nothing Then Where &= "AND PERIODO = @PERIODO " : Parameters.Add(New SqlParameter("@PERIODO", ObjInfo.Periodo))
                ' SELECT * returns every column, so GetEntityObject can read each DBField from the
                ' rows of this table.
                Return SqlHelper.ExecuteDatatable($"SELECT * FROM {BookName} {Where}ORDER BY NUM_DOC", ConnectionString, Parameters.ToArray())
            Catch ex As Exception
                ' The new exception carries only the original message, prefixed with this class
                ' and method name, e.g. "CLS_VisoresSATDAL.GetSimpleDatatableBy: …", so callers
                ' see where the failure came from.
                Throw New Exception($"{Me.GetType().Name}.{System.Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function

        Public Function GetSimpleDatatable() As DataTable
            ' A fresh entity adds no Id or year condition, and no text condition as long as its
            ' text fields start as Nothing, which yields every active row.
            Return GetSimpleDatatableBy(New CLS_VisoresSATInfo())
        End Function

        ''' <summary>
        ''' A DBNull column becomes an empty Nullable, so a missing amount stays distinct from zero.
        ''' Any other value is converted with the invariant culture: a decimal 12.5 becomes the
        ''' Double 12.5, and a numeric column holding 3 becomes the Integer 3.
        ''' </summary>
        Private Shared Function Valor(Of T As Structure)(Row As DataRow, Column As String) As Nullable(Of T)
            If IsDBNull(Row(Column)) Then Return Nothing
            Return CType(Convert.ChangeType(Row(Column), GetType(T), CultureInfo.InvariantCulture), T)
        End Function

        ''' <summary>
        ''' Id and Ejercicio go through CInt and throw on NULL. The four text columns become empty
        ''' strings on NULL. The counts and amounts go through Valor and come back as Nothing
        ''' instead.
        ''' </summary>
        Public Function GetEntityObject(Row As DataRow) As CLS_VisoresSATInfo
            If Row Is Nothing Then Throw New Exception("Sin datos en DataRow")
            Return New CLS_VisoresSATInfo With {
                .Id = CInt(Row(CLS_VisoresSATInfo.DBField.Id)),
                .Ejercicio = CInt(Row(CLS_VisoresSATInfo.DBField.Ejercicio)),
                .FacturaDireccion = Row(CLS_VisoresSATInfo.DBField.FacturaDireccion).ToString(),
                .CFDITipo = Row(CLS_VisoresSATInfo.DBField.CFDITipo).ToString(),
                .Regimen = Row(CLS_VisoresSATInfo.DBField.Regimen).ToString(),
                .Periodo = Row(CLS_VisoresSATInfo.DBField.Periodo).ToString(),
                .Canceladas = Valor(Of Integer)(Row, CLS_VisoresSATInfo.DBField.Canceladas),
                .Vigentes = Valor(Of Integer)(Row, CLS_VisoresSATInfo.DBField.Vigentes),
                .CFDITotal = Valor(Of Integer)(Row, CLS_VisoresSATInfo.DBField.CFDITotal),
                .IngresosCobradosSinImpuestos = Valor(Of Double)(Row, CLS_VisoresSATInfo.DBField.IngresosCobradosSinImpuestos),
                .ImportePagadoSinImpuesto = Valor(Of Double)(Row, CLS_VisoresSATInfo.DBField.ImportePagadoSinImpuesto),
                .ImportePagado = Valor(Of Double)(Row, CLS_VisoresSATInfo.DBField.ImportePagado),
                .Subtotal = Valor(Of Double)(Row, CLS_VisoresSATInfo.DBField.Subtotal),
                .Descuento = Valor(Of Double)(Row, CLS_VisoresSATInfo.DBField.Descuento),
                .SubtotalNeto = Valor(Of Double)(Row, CLS_VisoresSATInfo.DBField.SubtotalNeto),
                .Total = Valor(Of Double)(Row, CLS_VisoresSATInfo.DBField.Total),
                .RetenidoISR = Valor(Of Double)(Row, CLS_VisoresSATInfo.DBField.RetenidoISR),
                .RetenidoIVA = Valor(Of Double)(Row, CLS_VisoresSATInfo.DBField.RetenidoIVA),
                .RetenidoIEPS = Valor(Of Double)(Row, CLS_VisoresSATInfo.DBField.RetenidoIEPS),
                .RetenidoTotal = Valor(Of Double)(Row, CLS_VisoresSATInfo.DBField.RetenidoTotal),
                .TrasladadoIVABaseNoObjeto = Valor(Of Double)(Row, CLS_VisoresSATInfo.DBField.TrasladadoIVABaseNoObjeto),
                .TrasladadoIVABaseExento = Valor(Of Double)(Row, CLS_VisoresSATInfo.DBField.TrasladadoIVABaseExento),
                .TrasladadoIVABase0 = Valor(Of Double)(Row, CLS_VisoresSATInfo.DBField.TrasladadoIVABase0),
                .TrasladadoIVABase8 = Valor(Of Double)(Row, CLS_VisoresSATInfo.DBField.TrasladadoIVABase8),
                .TrasladadoIVABase16 = Valor(Of Double)(Row, CLS_VisoresSATInfo.DBField.TrasladadoIVABase16),
                .TrasladadoIVAImpuesto8 = Valor(Of Double)(Row, CLS_VisoresSATInfo.DBField.TrasladadoIVAImpuesto8),
                .TrasladadoIVAImpuesto16 = Valor(Of Double)(Row, CLS_VisoresSATInfo.DBField.TrasladadoIVAImpuesto16),
                .TrasladadoIVA = Valor(Of Double)(Row, CLS_VisoresSATInfo.DBField.TrasladadoIVA),
                .TrasladadoIEPSBase = Valor(Of Double)(Row, CLS_VisoresSATInfo.DBField.TrasladadoIEPSBase),
                .TrasladadoIEPSImpuesto = Valor(Of Double)(Row, CLS_VisoresSATInfo.DBField.TrasladadoIEPSImpuesto),
                .TrasladadoTotal = Valor(Of Double)(Row, CLS_VisoresSATInfo.DBField.TrasladadoTotal)}
        End Function

        ''' <summary>
        ''' Rows keep the NUM_DOC order of GetSimpleDatatableBy, and each one is mapped through
        ''' GetEntityObject(Row).
        ''' </summary>
        Public Function FindBy(ObjInfo As CLS_VisoresSATInfo) As List(Of CLS_VisoresSATInfo)
            Return GetSimpleDatatableBy(ObjInfo).Rows.Cast(Of DataRow)().Select(Function(Row) GetEntityObject(Row)).ToList()
        End Function

        ''' <summary>
        ''' Uses the same empty-entity filter as GetSimpleDatatable, but returns entities instead of
        ''' a table.
        ''' </summary>
        Public Function GetEntityObjects() As List(Of CLS_VisoresSATInfo)
            Return FindBy(New CLS_VisoresSATInfo())
        End Function

        ''' <summary>
        ''' The viewer rows of the years from EjercicioInicial to EjercicioFinal in one direction
        ''' (Clientes: Emitidas, Proveedores: Recibidas) and one voucher type.
        ''' </summary>
        Public Function GetSimpleDatatableVersusVisoresSAT(EjercicioInicial As Integer, EjercicioFinal As Integer,
                                                           OrigenSAT As CLS_VisoresSATInfo.OrigenSATEnum, TipoCFDISAT As CLS_VisoresSATInfo.CFDITipoEnum) As DataTable
            ' Clientes maps to Emitidas; every other origin maps to Recibidas. The direction and
            ' type are compared through their enum names (ToString), so the columns must hold
            ' those exact names.
            Dim Direccion = If(OrigenSAT = CLS_VisoresSATInfo.OrigenSATEnum.Clientes, CLS_VisoresSATInfo.FacturaDireccionEnum.Emitidas, CLS_VisoresSATInfo.FacturaDireccionEnum.Recibidas)
            ' BETWEEN includes both ends, so 2020 to 2022 covers three years. If the initial year
            ' is greater than the final year, the query returns no rows.
            Return SqlHelper.ExecuteDatatable($"SELECT * FROM {BookName} WHERE NUM_DOC > 0 AND EJERCICIO BETWEEN @INICIAL AND @FINAL " &
                                              "AND FACTURA_DIRECCION = @DIRECCION AND CFDI_TIPO = @TIPO ORDER BY EJERCICIO, NUM_DOC", ConnectionString,
                                              New SqlParameter("@INICIAL", EjercicioInicial), New SqlParameter("@FINAL", EjercicioFinal),
                                              New SqlParameter("@DIRECCION", Direccion.ToString()), New SqlParameter("@TIPO", TipoCFDISAT.ToString()))
        End Function

        Public Function GetEntityObjectsVersusVisoresSAT(EjercicioInicial As Integer, EjercicioFinal As Integer,
                                                         OrigenSAT As CLS_VisoresSATInfo.OrigenSATEnum, TipoCFDISAT As CLS_VisoresSATInfo.CFDITipoEnum) As List(Of CLS_VisoresSATInfo)
            ' Wraps the Versus query and maps each row through GetEntityObject, keeping its year
            ' and NUM_DOC order.
            Return GetSimpleDatatableVersusVisoresSAT(EjercicioInicial, EjercicioFinal, OrigenSAT, TipoCFDISAT).Rows.Cast(Of DataRow)().Select(Function(Row) GetEntityObject(Row)).ToList()
        End Function

        ''' <summary>
        ''' One row per year, direction and voucher type of the range: the periods loaded and their
        ''' totals.
        ''' </summary>
        Public Function GetSimpleDatatableMonitorOfVisoresSAT(EjercicioInicial As Integer, EjercicioFinal As Integer) As DataTable
            ' PERIODOS counts the active rows of each year, direction and type group; it does not
            ' count distinct period values. The SUMs skip NULL amounts and give NULL when a group
            ' has no value at all.
            Return SqlHelper.ExecuteDatatable("SELECT EJERCICIO, FACTURA_DIRECCION, CFDI_TIPO, COUNT(*) AS PERIODOS, SUM(CFDI_TOTAL) AS CFDI_TOTAL, SUM(TOTAL) AS TOTAL " &
                                              $"FROM {BookName} WHERE NUM_DOC > 0 AND EJERCICIO BETWEEN @INICIAL AND @FINAL " &
                                              "GROUP BY EJERCICIO, FACTURA_DIRECCION, CFDI_TIPO ORDER BY EJERCICIO, FACTURA_DIRECCION, CFDI_TIPO", ConnectionString,
                                              New SqlParameter("@INICIAL", EjercicioInicial), New SqlParameter("@FINAL", EjercicioFinal))
        End Function

        ''' <summary>
        ''' The years between MinEjercicio and MaxEjercicio that the book holds.
        ''' </summary>
        Public Function GetEjercicios(MinEjercicio As Integer, MaxEjercicio As Integer) As DataTable
            ' DISTINCT gives one row per year found among active rows, in ascending order; both
            ' bounds are inclusive.
            Return SqlHelper.ExecuteDatatable($"SELECT DISTINCT EJERCICIO FROM {BookName} WHERE NUM_DOC > 0 AND EJERCICIO BETWEEN @MIN AND @MAX ORDER BY EJERCICIO",
                                              ConnectionString, New SqlParameter("@MIN", MinEjercicio), New SqlParameter("@MAX", MaxEjercicio))
        End Function

#End Region

#Region "Transaction Methods"

        ''' <summary>
        ''' NUM_DOC is not sent, because GetListValues omits it, so ObjInfo.Id has no effect on an
        ''' insert.
        ''' </summary>
        Public Function Insert(ObjInfo As CLS_VisoresSATInfo) As Integer
            Return eBOOK.DataLayer.Functions.InsertinBook(BookName, GetListValues(ObjInfo), Nothing)
        End Function

        ''' <summary>
        ''' ObjInfo.Id selects the row; every other column is rewritten from the entity, including
        ''' amounts that are Nothing.
        ''' </summary>
        Public Function Update(ObjInfo As CLS_VisoresSATInfo) As Integer
            Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, GetListValues(ObjInfo), Nothing, ObjInfo.Id)
        End Function

        ''' <summary>
        ''' Soft delete: NUM_DOC 4 becomes -4; Delete(-4) brings it back.
        ''' </summary>
        Public Function Delete(Id As Integer) As Integer
            ' The condition has no sign check, so each call flips the sign of the row whose
            ' NUM_DOC matches exactly. It returns the number of rows changed, which is 0 when no
            ' row has that value.
            Return SqlHelper.ExecuteNonQuery($"UPDATE {BookName} SET NUM_DOC = NUM_DOC * (-1) WHERE NUM_DOC = @ID", ConnectionString, New SqlParameter("@ID", Id))
        End Function

        Public Function DeleteByYear(Year As Integer) As Integer
            ' Only active rows of the year flip, so rows of that year that were already deleted
            ' are not brought back by a second call.
            Return SqlHelper.ExecuteNonQuery($"UPDATE {BookName} SET NUM_DOC = NUM_DOC * (-1) WHERE NUM_DOC > 0 AND EJERCICIO = @EJERCICIO", ConnectionString, New SqlParameter("@EJERCICIO", Year))
        End Function

        Public Function DeleteAll() As Integer
            ' Marks every active row as deleted and returns how many were marked; rows that were
            ' already negative stay as they are.
            Return SqlHelper.ExecuteNonQuery($"UPDATE {BookName} SET NUM_DOC = NUM_DOC * (-1) WHERE NUM_DOC > 0", ConnectionString)
        End Function

        ''' <summary>
        ''' Physical delete on an exact NUM_DOC, so a soft-deleted row goes by its negative value.
        ''' </summary>
        Public Function Destroy(Id As Integer) As Integer
            ' Returns the number of rows removed; a positive Id never reaches a soft-deleted row.
            Return SqlHelper.ExecuteNonQuery($"DELETE FROM {BookName} WHERE NUM_DOC = @ID", ConnectionString, New SqlParameter("@ID", Id))
        End Function

        Public Function DestroyByYear(Year As Integer) As Integer
            ' Unlike DeleteByYear, this has no NUM_DOC condition, so it removes both active and
            ' soft-deleted rows of that year.
            Return SqlHelper.ExecuteNonQuery($"DELETE FROM {BookName} WHERE EJERCICIO = @EJERCICIO", ConnectionString, New SqlParameter("@EJERCICIO", Year))
        End Function

        Public Function DestroyAll() As Integer
            ' Empties the whole book, soft-deleted rows included, and returns how many rows were
            ' removed.
            Return SqlHelper.ExecuteNonQuery($"DELETE FROM {BookName}", ConnectionString)
        End Function

#End Region

#Region "Variables de entorno"

        ''' <summary>
        ''' Creates the last-update variable, empty, when it does not exist; returns the rows added.
        ''' </summary>
        Public Function CreateVarEnvLastUpdate() As Integer
            ' The count check comes first, so repeated calls do not add a second variable row;
            ' when the variable already exists the method returns 0.
            If SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM gVariablesEntorno WHERE NOMBRE = @NOMBRE", ConnectionString, New SqlParameter("@NOMBRE", VarEnvLastUpdate)) > 0 Then Return 0
            ' VALOR starts as NULL, so GetVarEnvLastUpdate answers Date.MinValue until
            ' SetVarEnvLastUpdate writes a date.
            Return SqlHelper.ExecuteNonQuery("INSERT INTO gVariablesEntorno (NOMBRE, VALOR) VALUES (@NOMBRE, NULL)", ConnectionString, New SqlParameter("@NOMBRE", VarEnvLastUpdate))
        End Function

        ''' <summary>
        ''' The date kept in the variable; Date.MinValue while it holds none.
        ''' </summary>
        Public Function GetVarEnvLastUpdate() As DateTime
            ' ExecuteScalar gives Nothing when the variable row is missing and DBNull when its
            ' VALOR is NULL; the next line maps both to Date.MinValue.
            Dim Valor = SqlHelper.ExecuteScalar("SELECT VALOR FROM gVariablesEntorno WHERE NOMBRE = @NOMBRE", ConnectionString, New SqlParameter("@NOMBRE", VarEnvLastUpdate))
            If Valor Is Nothing OrElse IsDBNull(Valor) Then Return DateTime.MinValue
            ' The text must match the exact pattern that SetVarEnvLastUpdate writes (24-hour
            ' clock, invariant culture); any other stored text makes ParseExact throw a
            ' FormatException.
            Return DateTime.ParseExact(CStr(Valor), "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        End Function

        Public Function SetVarEnvLastUpdate(LastUpdate As DateTime) As Integer
            ' Ensures the row exists, since the UPDATE that follows would otherwise change nothing
            ' and return 0.
            CreateVarEnvLastUpdate()
            ' The date is stored as text to the second, so milliseconds are lost and a value read
            ' back compares equal only at whole-second precision.
            Return SqlHelper.ExecuteNonQuery("UPDATE gVariablesEntorno SET VALOR = @VALOR WHERE NOMBRE = @NOMBRE", ConnectionString,
                                             New SqlParameter("@VALOR", LastUpdate.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)), New SqlParameter("@NOMBRE", VarEnvLastUpdate))
        End Function

#End Region

    End Class

End Namespace
