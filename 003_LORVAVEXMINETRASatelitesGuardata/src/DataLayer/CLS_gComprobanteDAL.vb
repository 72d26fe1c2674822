Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer

    ''' <summary>
    ''' Data access for the voucher table (gComprobante) on its own connection string.
    ''' </summary>
    Public Class CLS_gComprobanteDAL

        ''' <summary>
        ''' The table name is put straight into each SQL text below.
        ''' </summary>
        Public Const TableName As String = "gComprobante"

        Public Property ConnectionString As String

        Public Sub New()
            ' Unlike the viewer DAL, an empty system connection string is copied as it is. Without
            ' a configuration the property stays Nothing until the caller sets it.
            If PROCNASA.GLOBAL.CONFIG IsNot Nothing Then ConnectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        End Sub

        ''' <summary>
        ''' Insert and Update share this one parameter set. UUID and SelloCFD become DBNull when
        ''' they are Nothing; every other value is passed as it stands.
        ''' </summary>
        Private Shared Function Parameters(Info As CLS_gComprobanteInfo) As SqlParameter()
            Return {New SqlParameter("@NUM_DOC", Info.Id), New SqlParameter("@ID_GMAESTRA", Info.IdgMaestra), New SqlParameter("@UUID", If(CObj(Info.UUID), DBNull.Value)), New SqlParameter("@INVOICE_DATE", Info.InvoiceDate),
                    New SqlParameter("@SUBTOTAL", Info.Subtotal), New SqlParameter("@DESCUENTO", Info.Descuento), New SqlParameter("@TOTAL", Info.Total),
                    New SqlParameter("@SELLO_CFD", If(CObj(Info.SelloCFD), DBNull.Value))}
        End Function

        Public Function Insert(Info As CLS_gComprobanteInfo) As Integer
            ' ABS makes negated rows count, so a number is not reused: with rows 3 and -5 the next
            ' NUM_DOC is 6, and an empty table gives 1. Info.Id is set before Parameters runs so
            ' that @NUM_DOC carries the new number.
            Info.Id = CInt(SqlHelper.ExecuteScalar($"SELECT COALESCE(MAX(ABS(NUM_DOC)), 0) + 1 FROM {TableName}", ConnectionString))
            SqlHelper.ExecuteNonQuery($"INSERT INTO {TableName} (NUM_DOC, ID_GMAESTRA, UUID, INVOICE_DATE, SUBTOTAL, DESCUENTO, TOTAL, SELLO_CFD) " &
                                      "VALUES (@NUM_DOC, @ID_GMAESTRA, @UUID, @INVOICE_DATE, @SUBTOTAL, @DESCUENTO, @TOTAL, @SELLO_CFD)", ConnectionString, Parameters(Info))
            Return Info.Id
        End Function

        Public Function Update(Info As CLS_gComprobanteInfo) As Integer
            ' The row is found by Info.Id, and NUM_DOC itself is never changed.
            Return SqlHelper.ExecuteNonQuery($"UPDATE {TableName} SET ID_GMAESTRA = @ID_GMAESTRA, UUID = @UUID, INVOICE_DATE = @INVOICE_DATE, SUBTOTAL = @SUBTOTAL, DESCUENTO = @DESCUENTO, " &
                                             "TOTAL = @TOTAL, SELLO_CFD = @SELLO_CFD WHERE NUM_DOC = @NUM_DOC", ConnectionString, Parameters(Info))
        End Function

        ''' <summary>
        ''' A null numeric column reads as 0.0.
        ''' </summary>
        Private Shared Function Numero(Value As Object) As Double
            Return If(IsDBNull(Value), 0.0, CDbl(Value))
        End Function

        Public Function GetEntityObject(Id As Integer) As CLS_gComprobanteInfo
            ' No NUM_DOC > 0 filter applies, so a negated row is found by its negative number. No
            ' match returns Nothing. Null columns become 0 or Nothing.
            Return SqlHelper.ExecuteDatatable($"SELECT * FROM {TableName} WHERE NUM_DOC = @NUM_DOC", ConnectionString, New SqlParameter("@NUM_DOC", Id)).Rows.Cast(Of DataRow)().
                Select(Function(Row) New CLS_gComprobanteInfo With {
                    .Id = CInt(Row("NUM_DOC")), .IdgMaestra = If(IsDBNull(Row("ID_GMAESTRA")), 0, CInt(Row("ID_GMAESTRA"))), .UUID = If(IsDBNull(Row("UUID")), Nothing, CStr(Row("UUID"))), .InvoiceDate = If(IsDBNull(Row("INVOICE_DATE")), Nothing, CDate(Row("INVOICE_DATE"))),
                    .Subtotal = Numero(Row("SUBTOTAL")), .Descuento = Numero(Row("DESCUENTO")), .Total = Numero(Row("TOTAL")), .SelloCFD = If(IsDBNull(Row("SELLO_CFD")), Nothing, CStr(Row("SELLO_CFD")))}).FirstOrDefault()
        End Function

    End Class

End Namespace
