Imports System.Text.RegularExpressions
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace DataLayer

    ''' <summary>
    ''' Keeps the project's reports with their SQL and questions, found again by name.
    ''' </summary>
    Public Class CLS_ReportsDAL

        ''' <summary>
        ''' The universal report of emitted CFDI that the Versus summary reads.
        ''' </summary>
        Public Const ReportVisoresSATUniversalDataEmitidas As String = "RPT_VISORES_SAT_UNIVERSAL_DATA_EMITIDAS"
        Private Const DefaultVersion As String = "v1.0.0"

        ''' <summary>
        ''' Writes the report under its name (updating the one already there) and returns its Id. The
        ''' description starts with the version of its SQL.
        ''' </summary>
        Public Function GetOrCreateReport(ReportName As String, ReportSQL As String, Questions As List(Of CLS_ReportQuestionInfo), Description As String) As Integer
            Try
                Dim ReportBAL As New CLS_ReportBAL
                Dim Report = If(ReportBAL.GetReport(ReportName), New CLS_ReportInfo With {.Name = ReportName})
                Report.Description = $"({GetQueryVersion(ReportSQL)}) {Description}".Trim
                Report.Query = ReportSQL
                Return ReportBAL.Save(Report, Questions)
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function

        Public Function GetOrCreateReport(ReportName As String, ReportSQL As String, Description As String) As Integer
            Return GetOrCreateReport(ReportName, ReportSQL, New List(Of CLS_ReportQuestionInfo), Description)
        End Function

        ''' <summary>
        ''' The version in the SQL's "--VERSION: !V1.0.0" header line (V1.0.0), or v1.0.0 without one.
        ''' </summary>
        Public Function GetQueryVersion(Query As String) As String
            Dim Version = Regex.Match(If(Query, ""), "--\s*VERSION:\s*!([vV]\d+(\.\d+)*)")
            Return If(Version.Success, Version.Groups(1).Value, DefaultVersion)
        End Function

    End Class

End Namespace
