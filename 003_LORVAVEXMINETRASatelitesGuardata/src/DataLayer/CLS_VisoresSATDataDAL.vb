Imports System.Data.SqlClient
Imports System.Globalization
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer

    ''' <summary>
    ''' Data access for the viewer metadata book (VisoresSATData_ENC). Reads return only rows with a
    ''' positive NUM_DOC; Delete negates it and Destroy removes rows for good.
    ''' </summary>
    Public Class CLS_VisoresSATDataDAL

        ''' <summary>
        ''' The book name comes from the business-layer constant, so this class and
        ''' CLS_VisoresSATDataBAL always address the same book.
        ''' </summary>
        Private Const BookName As String = CLS_VisoresSATDataBAL.BookName

        ''' <summary>
        ''' This stays Nothing when the global configuration is missing or has an empty system
        ''' connection string, and the caller must then set it before any query runs.
        ''' </summary>
        Public Property ConnectionString As String

        Public Sub New()
            ' The configuration is checked for Nothing before it is read, so building this class
            ' without a loaded configuration does not throw.
            If PROCNASA.GLOBAL.CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty(PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then
                ConnectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            End If
        End Sub

#Region "Safe-Methods"

        ''' <summary>
        ''' Dates are written as invariant text in the form yyyy-MM-dd HH:mm:ss, so the server's
        ''' culture cannot change what is stored. A missing value becomes Nothing.
        ''' </summary>
        Private Shared Function Fecha(Value As Nullable(Of Date)) As String
            Return If(Value.HasValue, Value.Value.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture), Nothing)
        End Function

        ''' <summary>
        ''' Builds the field list that Insert and Update hand to the book functions. Ejercicio goes
        ''' in as invariant numeric text and both dates go through Fecha. Id is not in the list;
        ''' Update passes it separately as the row key.
        ''' </summary>
        Private Function GetListValues(ObjInfo As CLS_VisoresSATDataInfo) As List(Of CLS_FieldValues)
            Dim Texto = eBOOK.DataLayer.ModEnums.FieldType.Texto
            With ObjInfo
                Return New List(Of CLS_FieldValues) From {
                    New CLS_FieldValues(CLS_VisoresSATDataInfo.DBField.Ejercicio, .Ejercicio.ToString(CultureInfo.InvariantCulture), eBOOK.DataLayer.ModEnums.FieldType.Numero),
                    New CLS_FieldValues(CLS_VisoresSATDataInfo.DBField.FacturaDireccion, .FacturaDireccion, Texto),
                    New CLS_FieldValues(CLS_VisoresSATDataInfo.DBField.CFDITipo, .CFDITipo, Texto),
                    New CLS_FieldValues(CLS_VisoresSATDataInfo.DBField.Regimen, .Regimen, Texto),
                    New CLS_FieldValues(CLS_VisoresSATDataInfo.DBField.VisorTipo, .VisorTipo, Texto),
                    New CLS_FieldValues(CLS_VisoresSATDataInfo.DBField.FechaDeCorte, Fecha(.FechaDeCorte), eBOOK.DataLayer.ModEnums.FieldType.Fecha),
                    New CLS_FieldValues(CLS_VisoresSATDataInfo.DBField.FechaDeGeneracion, Fecha(.FechaDeGeneracion), eBOOK.DataLayer.ModEnums.FieldType.Fecha)}
            End With
        End Function

        ''' <summary>
        ''' Every field that differs from a new entity's value becomes an AND condition.
        ''' </summary>
        Public Function GetSimpleDatatableBy(ObjInfo As CLS_VisoresSATDataInfo) As DataTable
            ' Any failure, including a Nothing entity, is rethrown with the class and method name
            ' in front, e.g. "CLS_VisoresSATDataDAL.GetSimpleDatatableBy: Sin datos en la
            ' entidad".
            Try
                If ObjInfo Is Nothing Then Throw New Exception("Sin datos en la entidad")
                ' The base condition hides soft-deleted rows, whose NUM_DOC is negative. Each
                ' added piece ends in a space so that the next piece and ORDER BY join cleanly.
                Dim Where As String = "WHERE NUM_DOC > 0 "
                Dim Parameters As New List(Of SqlParameter)
                ' An Id or Ejercicio of zero or less adds no filter, so a negative Id cannot be
                ' used here to reach a soft-deleted row. A string filter is skipped only when it
                ' is Nothing; an empty string matches only empty columns. For example, setting
                ' only Ejercicio and VisorTipo gives "WHERE NUM_DOC > 0 AND EJERCICIO = @EJERCICIO
                ' AND VISOR_TIPO = @VISOR_TIPO ORDER BY NUM_DOC".
                If ObjInfo.Id > 0 Then Where &= "AND NUM_DOC = @ID " : Parameters.Add(New SqlParameter("@ID", ObjInfo.Id))
                If ObjInfo.Ejercicio > 0 Then Where &= "AND EJERCICIO = @EJERCICIO " : Parameters.Add(New SqlParameter("@EJERCICIO", ObjInfo.Ejercicio))
                If ObjInfo.FacturaDireccion IsNot Nothing Then Where &= "AND FACTURA_DIRECCION = @FACTURA_DIRECCION " : Parameters.Add(New SqlParameter("@FACTURA_DIRECCION", ObjInfo.FacturaDireccion))
                If ObjInfo.CFDITipo IsNot Nothing Then Where &= "AND CFDI_TIPO = @CFDI_TIPO " : Parameters.Add(New SqlParameter("@CFDI_TIPO", ObjInfo.CFDITipo))
                If ObjInfo.Regimen IsNot Nothing Then Where &= "AND REGIMEN = @REGIMEN " : Parameters.Add(New SqlParameter("@REGIMEN", ObjInfo.Regimen))
                If ObjInfo.VisorTipo IsNot Nothing Then Where &= "AND VISOR_TIPO = @VISOR_TIPO " : Parameters.Add(New SqlParameter("@VISOR_TIPO", ObjInfo.VisorTipo))
                ' The two dates are never used as filters. Rows always come back in ascending
                ' NUM_DOC order.
                Return SqlHelper.ExecuteDatatable($"SELECT * FROM {BookName} {Where}ORDER BY NUM_DOC", ConnectionString, Parameters.ToArray())
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{System.Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function

        ''' <summary>
        ''' Runs GetSimpleDatatableBy with a freshly built entity, so the result is every live row
        ''' as far as that entity's default values leave the filters off.
        ''' </summary>
        Public Function GetSimpleDatatable() As DataTable
            Return GetSimpleDatatableBy(New CLS_VisoresSATDataInfo())
        End Function

        ''' <summary>
        ''' Both integer columns must be non-null or CInt throws. Text columns go through ToString,
        ''' so a DBNull text becomes an empty string rather than Nothing, while a DBNull date
        ''' becomes Nothing.
        ''' </summary>
        Public Function GetEntityObject(Row As DataRow) As CLS_VisoresSATDataInfo
            If Row Is Nothing Then Throw New Exception("Sin datos en DataRow")
            Return New CLS_VisoresSATDataInfo With {
                .Id = CInt(Row(CLS_VisoresSATDataInfo.DBField.Id)),
                .Ejercicio = CInt(Row(CLS_VisoresSATDataInfo.DBField.Ejercicio)),
                .FacturaDireccion = Row(CLS_VisoresSATDataInfo.DBField.FacturaDireccion).ToString(),
                .CFDITipo = Row(CLS_VisoresSATDataInfo.DBField.CFDITipo).ToString(),
                .Regimen = Row(CLS_VisoresSATDataInfo.DBField.Regimen).ToString(),
                .VisorTipo = Row(CLS_VisoresSATDataInfo.DBField.VisorTipo).ToString(),
                .FechaDeCorte = If(IsDBNull(Row(CLS_VisoresSATDataInfo.DBField.FechaDeCorte)), Nothing, CType(CDate(Row(CLS_VisoresSATDataInfo.DBField.FechaDeCorte)), Date?)),
                .FechaDeGeneracion = If(IsDBNull(Row(CLS_VisoresSATDataInfo.DBField.FechaDeGeneracion)), Nothing, CType(CDate(Row(CLS_VisoresSATDataInfo.DBField.FechaDeGeneracion)), Date?))}
        End Function

        ''' <summary>
        ''' Maps each filtered row through GetEntityObject, keeping NUM_DOC order. No match gives an
        ''' empty list.
        ''' </summary>
        Public Function FindBy(ObjInfo As CLS_VisoresSATDataInfo) As List(Of CLS_VisoresSATDataInfo)
            Return GetSimpleDatatableBy(ObjInfo).Rows.Cast(Of DataRow)().Select(Function(Row) GetEntityObject(Row)).ToList()
        End Function

        Public Function GetEntityObjects() As List(Of CLS_VisoresSATDataInfo)
            Return FindBy(New CLS_VisoresSATDataInfo())
        End Function

#End Region

#Region "Transaction Methods"

        ''' <summary>
        ''' The entity's Id is ignored; the book function works out the row's key and its result is
        ''' returned unchanged.
        ''' </summary>
        Public Function Insert(ObjInfo As CLS_VisoresSATDataInfo) As Integer
            Return eBOOK.DataLayer.Functions.InsertinBook(BookName, GetListValues(ObjInfo), Nothing)
        End Function

        ''' <summary>
        ''' Writes every field in GetListValues over the row whose key is ObjInfo.Id.
        ''' </summary>
        Public Function Update(ObjInfo As CLS_VisoresSATDataInfo) As Integer
            Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, GetListValues(ObjInfo), Nothing, ObjInfo.Id)
        End Function

        ''' <summary>
        ''' Soft delete: NUM_DOC 4 becomes -4; Delete(-4) brings it back.
        ''' </summary>
        Public Function Delete(Id As Integer) As Integer
            ' Negating NUM_DOC hides the row from every read here. The match is exact, so the same
            ' call on the negated value turns it back.
            Return SqlHelper.ExecuteNonQuery($"UPDATE {BookName} SET NUM_DOC = NUM_DOC * (-1) WHERE NUM_DOC = @ID", ConnectionString, New SqlParameter("@ID", Id))
        End Function

        Public Function DeleteByYear(Year As Integer) As Integer
            ' Only live rows are negated, so a second call does not restore the rows hidden by the
            ' first, unlike Delete.
            Return SqlHelper.ExecuteNonQuery($"UPDATE {BookName} SET NUM_DOC = NUM_DOC * (-1) WHERE NUM_DOC > 0 AND EJERCICIO = @EJERCICIO", ConnectionString, New SqlParameter("@EJERCICIO", Year))
        End Function

        Public Function DeleteAll() As Integer
            ' Hides every live row at once. Rows already negated are left negative.
            Return SqlHelper.ExecuteNonQuery($"UPDATE {BookName} SET NUM_DOC = NUM_DOC * (-1) WHERE NUM_DOC > 0", ConnectionString)
        End Function

        Public Function Destroy(Id As Integer) As Integer
            ' Removes the row for good. A soft-deleted row is reached only by its negative value,
            ' e.g. Destroy(-4).
            Return SqlHelper.ExecuteNonQuery($"DELETE FROM {BookName} WHERE NUM_DOC = @ID", ConnectionString, New SqlParameter("@ID", Id))
        End Function

        Public Function DestroyByYear(Year As Integer) As Integer
            ' Removes the year's rows whether live or soft-deleted.
            Return SqlHelper.ExecuteNonQuery($"DELETE FROM {BookName} WHERE EJERCICIO = @EJERCICIO", ConnectionString, New SqlParameter("@EJERCICIO", Year))
        End Function

        Public Function DestroyAll() As Integer
            ' Removes every row in the book, including soft-deleted ones.
            Return SqlHelper.ExecuteNonQuery($"DELETE FROM {BookName}", ConnectionString)
        End Function

#End Region

    End Class

End Namespace
