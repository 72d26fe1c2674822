Imports System.IO
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.PROCNASA.DataAccess

Namespace BusinessLayer

    ''' <summary>
    ''' The structure check of the interface: the tables it reads and writes (Guardata.Core's script
    ''' and its own log), created where the project lacks them.
    ''' </summary>
    Public Class CHK_BAL
        Inherits CLS_AssemblyStructure

        ''' <summary>
        ''' The table scripts, beside the program.
        ''' </summary>
        Public Shared ReadOnly Scripts As String() = {Path.Combine("Seed", "GuardataCore.sql"), Path.Combine("Seed", "RenviNor.sql")}

        Public Overrides Function GetAssemblyName() As String
            Return "AUDRenviNor"
        End Function

        ''' <summary>
        ''' Runs the base check, then every statement of the scripts that creates a missing table or
        ''' fills one it just created; returns the number of tables created.
        ''' </summary>
        Public Overrides Function ExecuteAssemblyBookStructure() As Integer
            Dim Created = MyBase.ExecuteAssemblyBookStructure()
            Dim Connection = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            Dim NewTables As New List(Of String)
            For Each Script In Scripts
                Dim Text = Regex.Replace(File.ReadAllText(Path.Combine(ApplicationPath, Script)), "--[^\n]*", "")
                For Each Statement In Text.Split(";"c).Select(Function(s) s.Trim()).Where(Function(s) s.Length > 0)
                    Dim Table = Regex.Match(Statement, "^(CREATE\s+TABLE|INSERT\s+INTO)\s+(\w+)", RegexOptions.IgnoreCase)
                    If Not Table.Success Then Continue For
                    Dim Name = Table.Groups(2).Value
                    If Table.Groups(1).Value.ToUpper().StartsWith("CREATE") Then
                        If CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM sysobjects WHERE name = @NAME", Connection, New SqlParameter("@NAME", Name))) > 0 Then
                            ReportProgress(Name, "Existente")
                            Continue For
                        End If
                        NewTables.Add(Name)
                        ReportProgress(Name, "Creada")
                    ElseIf Not NewTables.Contains(Name) Then
                        Continue For
                    End If
                    SqlHelper.ExecuteNonQuery(Statement, Connection)
                Next
            Next
            Return Created + NewTables.Count
        End Function

    End Class

End Namespace
