Imports System.Data.SqlClient
Imports AUD_RenviNorCore.Entity
Imports LORVAVEX.PROCNASA.DataAccess

Namespace BusinessLayer

    ''' <summary>
    ''' The interface's log, in the system database.
    ''' </summary>
    Public Class CLS_BitacoraRenviNorBAL

        ''' <summary>
        ''' The connection string is read from the global configuration when the object is created.
        ''' Set it before calling GetEntityObject or Save if the log should go to another database.
        ''' </summary>
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>
        ''' The record with that Id, or a new record (Id 0) when there is none.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As CLS_BitacoraRenviNorInfo
            ' The Id is passed as a parameter. FirstOrDefault keeps only the first matching row,
            ' and gives Nothing when the query returns no rows.
            Dim Row = SqlHelper.ExecuteDatatable("SELECT ID, CLAVE_EVENTO, DESCRIPCION, TIPO, MENSAJE FROM BitacoraRenviNor WHERE ID = @ID", ConnectionString,
                                                 New SqlParameter("@ID", Id)).Rows.Cast(Of DataRow)().FirstOrDefault()
            ' When no row has that Id, the result is a blank record whose Id stays 0. Passing that
            ' record to Save creates a new row instead of updating one.
            If Row Is Nothing Then Return New CLS_BitacoraRenviNorInfo()
            ' ID and TIPO go through CInt, so a NULL in either throws. The text columns go through
            ' ToString, so a NULL there comes back as an empty string, not Nothing.
            Return New CLS_BitacoraRenviNorInfo With {.Id = CInt(Row("ID")), .ClaveEvento = Row("CLAVE_EVENTO").ToString(), .DescripcionBitacora = Row("DESCRIPCION").ToString(),
                                                     .TipoBitacora = CInt(Row("TIPO")), .Mensaje = Row("MENSAJE").ToString()}
        End Function

        ''' <summary>
        ''' Writes the record (a new one when its Id is 0), with the date and the signed-in user;
        ''' returns its Id.
        ''' </summary>
        Public Function Save(Info As CLS_BitacoraRenviNorInfo) As Integer
            ' A row is first created holding only its key. The single UPDATE below then fills both
            ' new and existing records.
            If Info.Id = 0 Then
                ' The next Id is the highest Id plus 1, or 1 on an empty table. For example, with
                ' Ids 1 to 7 the new record gets 8. The Id is written back into Info so the caller
                ' sees it.
                Info.Id = CInt(SqlHelper.ExecuteScalar("SELECT COALESCE(MAX(ID), 0) + 1 FROM BitacoraRenviNor", ConnectionString))
                SqlHelper.ExecuteNonQuery("INSERT INTO BitacoraRenviNor (ID) VALUES (@ID)", ConnectionString, New SqlParameter("@ID", Info.Id))
            End If
            ' Nothing strings are stored as NULL. FECHA is the local time of every save, so
            ' updating a record replaces its date. USUARIO is NULL when no user is signed in.
            SqlHelper.ExecuteNonQuery("UPDATE BitacoraRenviNor SET CLAVE_EVENTO = @CLAVE, DESCRIPCION = @DESCRIPCION, TIPO = @TIPO, MENSAJE = @MENSAJE, FECHA = @FECHA, USUARIO = @USUARIO WHERE ID = @ID",
                                      ConnectionString, New SqlParameter("@CLAVE", If(CObj(Info.ClaveEvento), DBNull.Value)), New SqlParameter("@DESCRIPCION", If(CObj(Info.DescripcionBitacora), DBNull.Value)),
                                      New SqlParameter("@TIPO", Info.TipoBitacora), New SqlParameter("@MENSAJE", If(CObj(Info.Mensaje), DBNull.Value)), New SqlParameter("@FECHA", Date.Now),
                                      New SqlParameter("@USUARIO", If(CObj(LORVAVEX.PROCNASA.GLOBAL.gUsuario?.Login), DBNull.Value)), New SqlParameter("@ID", Info.Id))
            Return Info.Id
        End Function

    End Class

End Namespace
