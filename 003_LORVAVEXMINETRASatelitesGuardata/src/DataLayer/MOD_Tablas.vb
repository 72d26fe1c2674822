Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer

    ''' <summary>
    ''' Writes the rows of the import's detail tables, each keyed by ID.
    ''' </summary>
    Friend Module MOD_Tablas

        ''' <summary>
        ''' Adds a row with the next ID and the given column values; returns the ID.
        ''' </summary>
        Friend Function InsertRow(ConnectionString As String, Table As String, Values As Dictionary(Of String, Object)) As Integer
            Dim Id = CInt(SqlHelper.ExecuteScalar($"SELECT COALESCE(MAX(ID), 0) + 1 FROM {Table}", ConnectionString))
            Dim Columns = New Dictionary(Of String, Object)(Values) From {{"ID", Id}}
            SqlHelper.ExecuteNonQuery($"INSERT INTO {Table} ({String.Join(", ", Columns.Keys)}) VALUES ({String.Join(", ", Columns.Keys.Select(Function(k) "@" & k))})",
                                      ConnectionString, Columns.Select(Function(c) New SqlParameter("@" & c.Key, If(c.Value, DBNull.Value))).ToArray())
            Return Id
        End Function

    End Module

End Namespace
