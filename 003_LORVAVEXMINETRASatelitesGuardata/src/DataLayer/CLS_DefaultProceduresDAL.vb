' Installs and registers the stored procedures this module needs, against the system connection
' string read at construction. The bulk-insert script is run as CREATE the first time and as ALTER
' once the procedure exists, so it can be rerun. GetOrCreateDefaultProcedure upserts a procedure
' record by name, prefixes its description with a version read from the query, and upserts each
' parameter under the saved procedure Id. ExecuteDefaultProcedure loads a registered procedure by
' name and hands it to the business layer to update the database procedure.
Imports System.Text
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks

Namespace DataLayer

    Public Class CLS_DefaultProceduresDAL

#Region "Properties"

        Property ConnectionString As String

#End Region

        Public Sub New()
            ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
        End Sub

#Region "Verify/Create Stored Procedures"

        Public Sub VerifyBulkUploadProcedure()
            Dim spQuery = My.Resources.SP_BulkInsertToTables
            ' Replace rewrites every "CREATE PROCEDURE" occurrence in the script, so an existing
            ' procedure is redefined instead of failing because the name is taken.
            If IsStoredProcedureExists("SP_BULKINSERTTOTABLES") Then spQuery = spQuery.Replace("CREATE PROCEDURE", "ALTER PROCEDURE")

            SqlHelper.ExecuteNonQuery(spQuery, ConnectionString)
        End Sub

        Private Function IsStoredProcedureExists(storeProcedureName As String) As Boolean
            Try
                Dim qBuilder As New StringBuilder
                ' Single quotes are doubled so the name stays inside the SQL literal, and Nothing
                ' becomes an empty name; the match is on name alone, across every object type in
                ' sysobjects.
                qBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE name='" & If(storeProcedureName, "").Replace("'", "''") & "') BEGIN")
                qBuilder.AppendLine("SELECT 1")
                qBuilder.AppendLine("END")
                qBuilder.AppendLine("ELSE BEGIN")
                qBuilder.AppendLine("SELECT 0")
                qBuilder.AppendLine("END")

                ' The script selects 1 or 0, which converts to True or False.
                Return Convert.ToBoolean(SqlHelper.ExecuteScalar(qBuilder.ToString(), Me.ConnectionString))
            Catch ex As Exception
                Throw New Exception($"IsStoredProcedureExists: {ex.Message}")
            End Try
        End Function

        ''' <summary>
        ''' Returns the Id that the business layer gives back from saving the procedure.
        ''' </summary>
        Public Function GetOrCreateDefaultProcedure(procedureName As String, procedureQuery As String, parameters As List(Of CLS_ProgramParametersInfo),
                                                    Optional procedureDescription As String = Nothing) As Integer
            Try
                Dim procedureId = 0
                Dim procedureBAL As New CLS_ProceduresDbBAL
                Dim procedure = procedureBAL.GetEntityObjectsByName(procedureName)
                Dim ProcedureParametersBAL As New CLS_ProgramParametersBAL
                If procedure Is Nothing Then procedure = New CLS_ProceduresDbInfo

                procedure.Code = procedureName
                procedure.Name = procedureName
                ' A query tagged v1.2.0 with no description gives "(v1.2.0)", because Trim drops
                ' the trailing space left by Nothing.
                procedure.Description = $"({New CLS_ReportsDAL().GetQueryVersion(procedureQuery)}) {procedureDescription}".Trim
                procedure.StoredProcedure = procedureQuery
                procedureId = procedureBAL.Save(procedure)

                If Not parameters Is Nothing Then
                    For Each param In parameters
                        Dim paramId = 0
                        ' Parameters are matched by name within this procedure only, so the same
                        ' name under another procedure counts as a different record.
                        Dim entity = ProcedureParametersBAL.GetEntityObjects(param.Name, procedureId)
                        If entity Is Nothing Then entity = New CLS_ProgramParametersInfo
                        ' After the line above, entity is never Nothing, so paramId is the stored
                        ' Id or 0 for a new parameter.
                        If Not entity Is Nothing Then paramId = entity.Id

                        ' The caller's parameter object is what gets saved, and its Id and
                        ' ProcedureId are overwritten in place.
                        entity = param
                        entity.Id = paramId
                        entity.ProcedureId = procedureId
                        Call ProcedureParametersBAL.Save(entity)
                    Next
                End If

                Return procedureId
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, Environment.NewLine))
            End Try
        End Function

        Public Function ExecuteDefaultProcedure(procedureName As String) As Boolean
            Try

                Dim result As Boolean = False

                Dim bllProc = New CLS_ProceduresDbBAL()

                ' Looks up the registered procedure by name and returns the business layer's
                ' Boolean result unchanged.
                result = bllProc.UpdateBaseStoredProcedure(bllProc.GetEntityObjects(procedureName))

                Return result
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, Environment.NewLine))
            End Try
        End Function

#End Region

    End Class

End Namespace
