Imports System.Globalization
Imports System.Text.RegularExpressions
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace BusinessLayer

    ''' <summary>
    ''' The CFDI master book: stored documents with their XML.
    ''' </summary>
    Public Class CLS_gMaestraBAL

        Public gMaestraDAL As New CLS_gMaestraDAL

        Public Property ConnectionString As String
            Get
                Return gMaestraDAL.ConnectionString
            End Get
            Set(value As String)
                gMaestraDAL.ConnectionString = value
            End Set
        End Property

        Public Function ExistComprobante(Uuid As String) As Boolean
            Return gMaestraDAL.GetEntityObjectByUUID(Uuid) IsNot Nothing
        End Function

        ''' <summary>
        ''' Stores the CFDI (a new one when its ID is 0), taking its XML from the file when it has
        ''' none; returns its ID. The import passes no transaction.
        ''' </summary>
        Public Function Save(Info As CLS_gMaestraInfo, FullFileName As String, Transaction As NetLib.CLS_SqlCommandWithTransaction) As Integer
            Try
                If Info Is Nothing Then Throw New Exception("Sin datos en la entidad")
                If String.IsNullOrEmpty(Info.XML) AndAlso Not String.IsNullOrEmpty(FullFileName) AndAlso IO.File.Exists(FullFileName) Then Info.XML = IO.File.ReadAllText(FullFileName)
                If Info.ID = 0 Then
                    Info.ID = gMaestraDAL.Insert(Info)
                Else
                    gMaestraDAL.Update(Info)
                End If
                Return Info.ID
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function

        ''' <summary>
        ''' The condition on gMaestra of the CFDI invoiced in the month of those origins, with its
        ''' parameters; Nothing when there is no origin.
        ''' </summary>
        Private Shared Function PeriodCondition(Anio As Integer, Mes As Integer, Origenes As IEnumerable(Of String), ByRef Parameters As SqlClient.SqlParameter()) As String
            Dim Inicio As New Date(Anio, Mes, 1)
            Dim Lista = Origenes.Select(Function(o, i) New SqlClient.SqlParameter($"@O{i}", o)).ToList()
            Parameters = Lista.Concat({New SqlClient.SqlParameter("@INICIO", Inicio), New SqlClient.SqlParameter("@FIN", Inicio.AddMonths(1))}).ToArray()
            If Lista.Count = 0 Then Return Nothing
            Return $"FECHA_FACTURACION >= @INICIO AND FECHA_FACTURACION < @FIN AND ORIGEN IN ({String.Join(", ", Lista.Select(Function(p) p.ParameterName))})"
        End Function

        ''' <summary>
        ''' The CFDI invoiced in the month of those origins, in the order they were stored.
        ''' </summary>
        Public Function GetEntityObjectsByPeriod(Anio As Integer, Mes As Integer, Origenes As IEnumerable(Of String)) As List(Of CLS_gMaestraInfo)
            Dim Parameters As SqlClient.SqlParameter() = Nothing
            Dim Condition = PeriodCondition(Anio, Mes, Origenes, Parameters)
            If Condition Is Nothing Then Return New List(Of CLS_gMaestraInfo)
            Return gMaestraDAL.GetSimpleDatatable(Condition, Parameters).Rows.Cast(Of DataRow)().Select(Function(Row) gMaestraDAL.GetEntityObject(Row)).ToList()
        End Function

        ''' <summary>
        ''' The federal and local taxes of the CFDI that GetEntityObjectsByPeriod lists: ID (the
        ''' CFDI's), IMP (the tax) and IMPORTE.
        ''' </summary>
        Public Function GetImpuestos(Anio As Integer, Mes As Integer, Origenes As IEnumerable(Of String)) As DataTable
            Dim Consulta = Function(Tabla As String)
                               Dim Parameters As SqlClient.SqlParameter() = Nothing
                               Dim Condition = PeriodCondition(Anio, Mes, Origenes, Parameters)
                               If Condition Is Nothing Then Return New DataTable()
                               Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(
                                   $"SELECT t.ID_GMAESTRA AS ID, t.IMPUESTO AS IMP, SUM(t.IMPORTE) AS IMPORTE FROM {Tabla} t INNER JOIN {CLS_gMaestraDAL.TableName} ON NUM_DOC = t.ID_GMAESTRA " &
                                   $"WHERE NUM_DOC > 0 AND {Condition} GROUP BY t.ID_GMAESTRA, t.IMPUESTO", ConnectionString, Parameters)
                           End Function
            Dim Impuestos = Consulta("gTraslados")
            For Each Retencion As DataRow In Consulta("gRetenciones").Rows
                Impuestos.Rows.Add(Retencion("ID"), $"RET_{Retencion("IMP")}", Retencion("IMPORTE"))
            Next
            Return Impuestos
        End Function

        Public Function GetEntityObject(Id As Integer) As CLS_gMaestraInfo
            Return gMaestraDAL.GetEntityObject(Id)
        End Function

        ''' <summary>
        ''' The stored XML of the CFDI with that UUID, or Nothing.
        ''' </summary>
        Public Function GetGenericXML(Uuid As String) As String
            Return gMaestraDAL.GetEntityObjectByUUID(Uuid)?.XML
        End Function

        ''' <summary>
        ''' The cancellation acknowledgement stored with the CFDI; empty when it has none.
        ''' </summary>
        Public Function GetAcuseCancelado(Id As Integer) As String
            Return If(gMaestraDAL.GetEntityObject(Id)?.AcuseCancelado, String.Empty)
        End Function

        ''' <summary>
        ''' The output file name (without extension) of a CFDI: the format with each {Property} of the
        ''' CFDI put in its place, e.g. "{RFCEmisor}_{Serie}{Folio}"; the UUID when there is no format.
        ''' </summary>
        Public Function GetMaestraOutputFileName(Info As CLS_gMaestraInfo, Format As String) As String
            If String.IsNullOrWhiteSpace(Format) Then Return Info.uuid
            Dim Name = Regex.Replace(Format, "\{(\w+)\}", Function(m) Convert.ToString(GetType(CLS_gMaestraInfo).GetProperty(m.Groups(1).Value)?.GetValue(Info), CultureInfo.InvariantCulture))
            Return String.Concat(Name.Split(IO.Path.GetInvalidFileNameChars()))
        End Function

    End Class

End Namespace
