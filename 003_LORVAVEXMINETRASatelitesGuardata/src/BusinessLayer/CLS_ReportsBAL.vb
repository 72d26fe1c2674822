' Registers the report definitions and lookup helpers for the SAT viewer dashboards through
' get-or-create calls, and returns each call's Integer result. Each report method builds a list of
' mandatory CLS_ReportQuestionInfo prompts and, except for the two inline-SQL reports, takes a SQL
' template from the project resources. Where a template has placeholders, the method fills them
' with the names of other reports, procedures or tables, then passes name, SQL, prompts and
' description to CLS_ReportsDAL.GetOrCreateReport. Because templates embed other reports' names,
' the group subs call the methods in a fixed sequence and discard their results. The helper
' methods describe a lookup table with CLS_TabEstInfo, attach a filter built by GetOrCreateFilter,
' and register it with GetOrCreateHelper under names that also appear in the CLS_HELP.GetHelpId
' keys some report prompts use.
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports System.Text
Namespace BusinessLayer
    ''' <summary>
    ''' The class declares only constants and no fields, so calls share no state beyond what the
    ''' data layer keeps. Each report method creates its own CLS_ReportsDAL for a single call.
    ''' </summary>
    Public Class CLS_ReportsBAL

#Region "Dashboards de los visores SAT"
        ''' <summary>
        ''' Report name of the shared base report. It is the key passed to GetOrCreateReport and
        ''' also the text substituted into the VisorSAT, Versus and detail-per-month templates, so
        ''' renaming it changes those SQL texts too.
        ''' </summary>
        Public Const ReportDashboardVisorSATMaster As String = "RPT_VISOR_SAT_COMMON"
        Public Const ReportDashboardVisorSAT As String = "RPT_VISOR_SAT_MASK"
        Public Const ReportDashboardVisorVersus As String = "RPT_VISOR_SAT_VS_AUDITANET_GUARDATA"
        ''' <summary>
        ''' Registered by GetOrCreateReportDashboardVisorPortalSAT and also substituted into the
        ''' Versus template as its second format argument.
        ''' </summary>
        Public Const ReportDashboardPortalSAT As String = "RPT_PORTAL_INGRESO_VISOR_SAT"
        Public Const ReportDashboardVisorDetail As String = "RPT_VISOR_SAT_DETAIL_PER_MONTH"
        Public Const ReportDashboardMetaSAT As String = "RPT_GMETADATOS_SAT"


        ''' <summary>
        ''' Creates the first region's reports, starting with the Master report whose name the
        ''' VisorSAT, Versus and detail templates embed. The Integer results are discarded. An
        ''' exception from any call stops the calls after it, so later reports are then left
        ''' uncreated.
        ''' </summary>
        Public Sub GetOrCreateGroupReportsDashboardVisorSAT()
            GetOrCreateReportDashboardVisorSATMaster()
            GetOrCreateReportDashboardVisorSAT()
            GetOrCreateReportDashboardVisorVersus()
            GetOrCreateReportDashboardVisorPortalSAT()
            GetOrCreateReportDashboardVisorDetailMonth()
        End Sub
        ''' <summary>
        ''' Prompts for six mandatory equality filters (type, origin, start and end date, module,
        ''' output flag) in the order listed, and returns whatever GetOrCreateReport returns for
        ''' this report name.
        ''' </summary>
        Public Function GetOrCreateReportDashboardVisorSATMaster() As Integer
            Try
                ''@TIPO CHAR(1), @ORIGEN CHAR(1), @FHA_INIT DATE, @FHA_END DATE, @MODULO INT, @ANIO INT, @OUTPUTABLE CHAR(1)
                Dim questions As List(Of CLS_ReportQuestionInfo) = New List(Of CLS_ReportQuestionInfo) From {
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "TIPO: ", .FilterName = "@TIPO", .FieldType = "TEXTO", .CompareOperator = "Igual a"},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "ORIGEN: ", .FilterName = "@ORIGEN", .FieldType = "TEXTO", .CompareOperator = "Igual a"},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "FECHA INICIAL: ", .FilterName = "@FHA_INIT", .FieldType = "FECHA", .CompareOperator = "Igual a"},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "FECHA FINAL: ", .FilterName = "@FHA_END", .FieldType = "FECHA", .CompareOperator = "Igual a"},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "MODULO: ", .FilterName = "@MODULO", .FieldType = "NUMERO", .CompareOperator = "Igual a"},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "SALIDA: ", .FilterName = "@OUTPUTABLE", .FieldType = "TEXTO", .CompareOperator = "Igual a"}
                }
                ' Replace substitutes only the literal token {0}, here with this report's own
                ' name, and leaves any other braces in the resource text untouched. Moving to
                ' String.Format would require every literal brace in the template to be written as
                ' {{ or }}.
                Dim reportSQL As String = My.Resources.Get_Dashboard_VisorSAT_Master.Replace("{0}", ReportDashboardVisorSATMaster)
                ' The last argument is the stored description. A fresh CLS_ReportsDAL instance
                ' serves this one call only.
                Return New CLS_ReportsDAL().GetOrCreateReport(ReportDashboardVisorSATMaster, reportSQL, questions, "Reporte para el dashboard de VisorVersus (SAT vs Auditanet / Guardata) & VisorSAT")
            Catch ex As Exception
                ' The new exception carries only the composed text, for example
                ' "CLS_ReportsBAL.GetOrCreateReportDashboardVisorSATMaster: <message>" followed by
                ' a newline. The caught exception is not attached as InnerException, so its type
                ' and stack trace do not reach the caller.
                Throw New Exception($"{Me.GetType().Name}.{Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function
        ''' <summary>
        ''' Same prompts as the master report minus the output flag. The template gets the master
        ''' report name in {0} and this report's own name in {1}.
        ''' </summary>
        Public Function GetOrCreateReportDashboardVisorSAT() As Integer
            Try
                'RPT_VISOR_SAT_MASK
                ''@TIPO CHAR(1), @ORIGEN CHAR(1), @FHA_INIT DATE, @FHA_END DATE, @MODULO INT, @ANIO INT, @OUTPUTABLE CHAR(1), @INCLUIRTOTALES CHAR(1) = 'S'
                Dim questions As List(Of CLS_ReportQuestionInfo) = New List(Of CLS_ReportQuestionInfo) From {
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "TIPO: ", .FilterName = "@TIPO", .FieldType = "TEXTO", .CompareOperator = "Igual a"},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "ORIGEN: ", .FilterName = "@ORIGEN", .FieldType = "TEXTO", .CompareOperator = "Igual a"},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "FECHA INICIAL: ", .FilterName = "@FHA_INIT", .FieldType = "FECHA", .CompareOperator = "Igual a"},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "FECHA FINAL: ", .FilterName = "@FHA_END", .FieldType = "FECHA", .CompareOperator = "Igual a"},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "MODULO: ", .FilterName = "@MODULO", .FieldType = "NUMERO", .CompareOperator = "Igual a"}
                }
                ' Two chained Replace calls, so {0} and {1} are the only tokens touched. The order
                ' of the calls does not matter because neither substituted name contains a brace
                ' token.
                Dim reportSQL As String = My.Resources.Get_Dashboard_VisorSAT.Replace("{0}", ReportDashboardVisorSATMaster).Replace("{1}", ReportDashboardVisorSAT)
                ' Registered under RPT_VISOR_SAT_MASK, the name also written into {1} of its own
                ' SQL just above.
                Return New CLS_ReportsDAL().GetOrCreateReport(ReportDashboardVisorSAT, reportSQL, questions, "Reporte de Auditanet o Guardata para el Dashboards VisorIngresoSAT")
            Catch ex As Exception
                ' Unlike the sibling methods, this prefix is the name of the method where the
                ' exception was first raised (TargetSite), which can be a method deeper in the
                ' call chain rather than this one and rather than this class.
                Throw New Exception(String.Format("{0}: {1}", ex.TargetSite.Name, ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' Four prompts: type, origin and the date range. There is no module prompt here.
        ''' </summary>
        Public Function GetOrCreateReportDashboardVisorVersus() As Integer
            Try
                ''@TIPO CHAR(1), @ORIGEN CHAR(1), @FHA_INIT DATE, @FHA_END DATE, @MODULO INT, @ANIO INT, @OUTPUTABLE CHAR(1), @INCLUIRTOTALES CHAR(1) = 'S'
                Dim questions As List(Of CLS_ReportQuestionInfo) = New List(Of CLS_ReportQuestionInfo) From {
                     New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "TIPO: ", .FilterName = "@TIPO", .FieldType = "TEXTO", .CompareOperator = "Igual a"},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "ORIGEN: ", .FilterName = "@ORIGEN", .FieldType = "TEXTO", .CompareOperator = "Igual a"},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "FECHA INICIAL: ", .FilterName = "@FHA_INIT", .FieldType = "FECHA", .CompareOperator = "Igual a"},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "FECHA FINAL: ", .FilterName = "@FHA_END", .FieldType = "FECHA", .CompareOperator = "Igual a"}
                }
                ' String.Format fills {0} with the master name, {1} with the Portal SAT name and
                ' {2} with the metadata name. The resource must escape literal braces as {{ and
                ' }}, and a placeholder index above 2 raises a FormatException, which the Catch
                ' rewraps.
                Dim reportSQL As String = String.Format(My.Resources.Get_Dashboard_Visor_Versus, ReportDashboardVisorSATMaster, ReportDashboardPortalSAT, ReportDashboardMetaSAT)
                Return New CLS_ReportsDAL().GetOrCreateReport(ReportDashboardVisorVersus, reportSQL, questions, "Reporte para el dashboard de VisorVersus el cual compara SAT vs Auditanet y/o Guardata")
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function
        ''' <summary>
        ''' Detail-per-month report. It prompts for type, origin, year, month and module, with year
        ''' typed NUMERO and month and module typed TEXTO.
        ''' </summary>
        Public Function GetOrCreateReportDashboardVisorDetailMonth() As Integer
            Try
                ''@TIPO CHAR(1), @ORIGEN CHAR(1), @ANIO INT, @MES VARCHAR(50), @MODULO INT
                Dim questions As List(Of CLS_ReportQuestionInfo) = New List(Of CLS_ReportQuestionInfo) From {
                     New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "TIPO: ", .FilterName = "@TIPO", .FieldType = "TEXTO", .CompareOperator = "Igual a"},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "ORIGEN: ", .FilterName = "@ORIGEN", .FieldType = "TEXTO", .CompareOperator = "Igual a"},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "AÑO: ", .FilterName = "@ANIO", .FieldType = "NUMERO", .CompareOperator = "Igual a"},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "MES: ", .FilterName = "@MES", .FieldType = "TEXTO", .CompareOperator = "Igual a"},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "MODULO: ", .FilterName = "@MODULO", .FieldType = "TEXTO", .CompareOperator = "Igual a"}
                }
                ' Only {0} is filled, with the master report name. The same String.Format brace
                ' rules apply to this template.
                Dim reportSQL As String = String.Format(My.Resources.Get_Dashboard_VisorSAT_Detail, ReportDashboardVisorSATMaster)
                Return New CLS_ReportsDAL().GetOrCreateReport(ReportDashboardVisorDetail, reportSQL, questions, "Reporte que permite visualizar los CFDI's del modulo del visor del regimen general")
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function
        ''' <summary>
        ''' Prompts only for the start and end date.
        ''' </summary>
        Public Function GetOrCreateReportDashboardVisorPortalSAT() As Integer
            Try
                ''@TIPO CHAR(1), @ORIGEN CHAR(1), @FHA_INIT DATE, @FHA_END DATE
                Dim questions As List(Of CLS_ReportQuestionInfo) = New List(Of CLS_ReportQuestionInfo) From {
                     New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "FECHA INICIAL: ", .FilterName = "@FHA_INIT", .FieldType = "FECHA", .CompareOperator = "Igual a"},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "FECHA FINAL: ", .FilterName = "@FHA_END", .FieldType = "FECHA", .CompareOperator = "Igual a"}
                }
                ' The resource text is passed without any substitution, so braces in it reach
                ' GetOrCreateReport exactly as written.
                Return New CLS_ReportsDAL().GetOrCreateReport(ReportDashboardPortalSAT,
                                                              My.Resources.Get_Portal_Visor_SAT,
                                                              questions, "Reporte para el dashboard de VisorSAT el cual muestra los datos del Portal SAT")
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function
#End Region

#Region "Dashboards de los visores Satélites de LORVAVEX"
        ''' <summary>
        ''' Report names for the second region. RegimenesAplicables and Master are substituted into
        ''' the Versus template, and Versus and RegimenesAplicables into the Monitor template.
        ''' </summary>
        Public Const ReportDashboardVisoresSATMaster As String = "RPT_VISORES_SAT_MASTER"
        Public Const ReportDashboardVisoresSATVersus As String = "RPT_VISORES_SAT_VERSUS_SUMMARY"
        Public Const ReportDashboardVisoresSATDetail As String = "RPT_VISORES_SAT_DETAIL_PER_MONTH"
        Public Const ReportDashboardVisoresSATMonitor As String = "RPT_VISORES_SAT_MONITOR_GLOBAL"
        Public Const ReportDashboardVisoresSATLastUpdate As String = "RPT_VISORES_SAT_LASTUPDATE"
        Public Const ReportDashboardVisoresSATRegimenesAplicables As String = "RPT_VISORES_SAT_REGIMENES_APLICABLES"

        ''' <summary>
        ''' Each report is requested after every report whose constant name its template receives:
        ''' RegimenesAplicables and Master before Versus and Detail, and Versus before Monitor.
        ''' LastUpdate's name is substituted nowhere here. The procedure name the Versus and Detail
        ''' templates get is a literal, not this report's name.
        ''' </summary>
        Public Sub CreateGroupReportsDashboardVisoresSAT()
            GetOrCreateReportDashboardVisoresSATRegimenesAplicables()
            GetOrCreateReportDashboardVisoresSATMaster()
            GetOrCreateReportDashboardVisoresSATVersus()
            GetOrCreateReportDashboardVisoresSATDetail()
            GetOrCreateReportDashboardVisoresSATMonitor()
            GetOrCreateReportDashboardVisoresSATLastUpdate()
        End Sub
        Public Function GetOrCreateReportDashboardVisoresSATMaster() As Integer
            Try
                ' @ORIGEN CHAR(1), @TIPO_CFDI VARCHAR(100), @REGIMEN CHAR(2), @FECHA_INICIO DATE, @FECHA_FINAL DATE, @MODULO INT, @ES_RESUMIDO BIT
                Dim questions As List(Of CLS_ReportQuestionInfo) = New List(Of CLS_ReportQuestionInfo) From {
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Origen: ", .FilterName = "@ORIGEN", .FieldType = "TEXTO", .CompareOperator = "Igual a", .HelpId = New CLS_HELP().GetHelpId("AYUDA-gOrigenFiltradoSinNomina")},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Tipo CFDI: ", .FilterName = "@TIPO_CFDI", .FieldType = "TEXTO", .CompareOperator = "Igual a", .HelpId = New CLS_HELP().GetHelpId("AYUDA-gTipoComprobanteFiltradoIEP")},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Regimen: ", .FilterName = "@REGIMEN", .FieldType = "TEXTO", .CompareOperator = "Igual a"},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Fecha Inicial: ", .FilterName = "@FECHA_INICIO", .FieldType = "FECHA", .CompareOperator = "Igual a"},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Fecha Final: ", .FilterName = "@FECHA_FINAL", .FieldType = "FECHA", .CompareOperator = "Igual a"},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Modulo: ", .FilterName = "@MODULO", .FieldType = "TEXTO", .CompareOperator = "Igual a"},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Resumir: ", .FilterName = "@ES_RESUMIDO", .FieldType = "NUMERO", .CompareOperator = "Igual a"}
                }
                ' The master template is passed as stored, with no placeholder substitution.
                Return New CLS_ReportsDAL().GetOrCreateReport(ReportDashboardVisoresSATMaster,
                                                              My.Resources.Get_Dashboard_VisoresSAT_Master,
                                                              questions, "Reporte similar a los visores SAT del regimen simplificado de confianza usando los satelites de LORVAVEX")
            Catch ex As Exception
                ' Same wrapping as the other methods: class and method name, the inner message,
                ' then a newline.
                Throw New Exception($"{Me.GetType().Name}.{Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function
        ''' <summary>
        ''' Year-range comparison report. It prompts for start and end year (both NUMERO, both using
        ''' the AYUDA-Anios help), then origin and CFDI type with the same help keys as the master
        ''' report.
        ''' </summary>
        Public Function GetOrCreateReportDashboardVisoresSATVersus() As Integer
            Try
                ''@ANIO_INICIO INT, @ANIO_FINAL INT, @ORIGEN CHAR(1), @TIPO_CFDI VARCHAR(100)
                Dim questions As List(Of CLS_ReportQuestionInfo) = New List(Of CLS_ReportQuestionInfo) From {
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Año Inicial: ", .FilterName = "@ANIO_INICIO", .FieldType = "NUMERO", .CompareOperator = "Igual a", .HelpId = New CLS_HELP().GetHelpId("AYUDA-Anios")},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Año Final: ", .FilterName = "@ANIO_FINAL", .FieldType = "NUMERO", .CompareOperator = "Igual a", .HelpId = New CLS_HELP().GetHelpId("AYUDA-Anios")},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Origen: ", .FilterName = "@ORIGEN", .FieldType = "TEXTO", .CompareOperator = "Igual a", .HelpId = New CLS_HELP().GetHelpId("AYUDA-gOrigenFiltradoSinNomina")},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Tipo CFDI: ", .FilterName = "@TIPO_CFDI", .FieldType = "TEXTO", .CompareOperator = "Igual a", .HelpId = New CLS_HELP().GetHelpId("AYUDA-gTipoComprobanteFiltradoIEP")}
                }
                ' Placeholders are filled as follows: {0} with the procedure name
                ' PROC_VISORES_SAT_LAST_UPDATE, {1} with the CLS_ReportsDAL constant
                ' ReportVisoresSATUniversalDataEmitidas, {2} with the master report name and {3}
                ' with the applicable-regimes report name. Indexes in the template must stay
                ' within 0 to 3.
                Dim reportSQL As String = String.Format(My.Resources.Get_Dashboard_VisoresSAT_Versus, "PROC_VISORES_SAT_LAST_UPDATE", CLS_ReportsDAL.ReportVisoresSATUniversalDataEmitidas, ReportDashboardVisoresSATMaster, ReportDashboardVisoresSATRegimenesAplicables)
                Return New CLS_ReportsDAL().GetOrCreateReport(ReportDashboardVisoresSATVersus, reportSQL, questions, "Reporte comparativo entre PortalSAT, AuditaNet & Guardata")
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function
        ''' <summary>
        ''' Prompts for invoice direction, CFDI type, regime, year, month and module, all typed
        ''' TEXTO, including the year, which still uses the AYUDA-Anios help.
        ''' </summary>
        Public Function GetOrCreateReportDashboardVisoresSATDetail() As Integer
            Try
                Dim questions As List(Of CLS_ReportQuestionInfo) = New List(Of CLS_ReportQuestionInfo) From {
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Factura Dirección: ", .FilterName = "@FACTURA_DIRECCION", .FieldType = "TEXTO", .CompareOperator = "Igual a"},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Tipo CFDI: ", .FilterName = "@TIPO_CFDI", .FieldType = "TEXTO", .CompareOperator = "Igual a", .HelpId = New CLS_HELP().GetHelpId("AYUDA-gTipoComprobanteFiltradoIEP")},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Regimen: ", .FilterName = "@REGIMEN", .FieldType = "TEXTO", .CompareOperator = "Igual a"},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Año: ", .FilterName = "@ANIO", .FieldType = "TEXTO", .CompareOperator = "Igual a", .HelpId = New CLS_HELP().GetHelpId("AYUDA-Anios")},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Mes: ", .FilterName = "@MES", .FieldType = "TEXTO", .CompareOperator = "Igual a"},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Modulo: ", .FilterName = "@MODULO", .FieldType = "TEXTO", .CompareOperator = "Igual a"}
                }
                ' {0} receives the procedure name without any prefix and {1} the master report
                ' name.
                Dim reportSQL As String = String.Format(My.Resources.Get_Dashboard_VisoresSAT_Detail, "PROC_VISORES_SAT_LAST_UPDATE", ReportDashboardVisoresSATMaster)
                Return New CLS_ReportsDAL().GetOrCreateReport(ReportDashboardVisoresSATDetail, reportSQL, questions, "Reporte que permite visualizar los CFDI's del modulo")
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function
        ''' <summary>
        ''' Asks only for the year range. Every other name the monitor SQL needs comes from the
        ''' arguments formatted in below.
        ''' </summary>
        Public Function GetOrCreateReportDashboardVisoresSATMonitor() As Integer
            Try
                Dim questions As List(Of CLS_ReportQuestionInfo) = New List(Of CLS_ReportQuestionInfo) From {
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Año Inicial: ", .FilterName = "@ANIO_INICIO", .FieldType = "NUMERO", .CompareOperator = "Igual a", .HelpId = New CLS_HELP().GetHelpId("AYUDA-Anios")},
                    New CLS_ReportQuestionInfo() With {.Obligatorio = True, .DefaultValue = "", .FilterPrompt = "Año Final: ", .FilterName = "@ANIO_FINAL", .FieldType = "NUMERO", .CompareOperator = "Igual a", .HelpId = New CLS_HELP().GetHelpId("AYUDA-Anios")}
                }

                ' {0} is the Versus report name, {1} and {2} are two literal dashboard names, and
                ' {3} is the applicable-regimes report name.
                Dim reportSQL As String = String.Format(My.Resources.Get_Dashboard_VisoresSAT_Monitor, ReportDashboardVisoresSATVersus, "Dashboard_Visores_SAT_Versus_Ingreso_Egreso", "Dashboard_Visores_SAT_Versus_Pago", ReportDashboardVisoresSATRegimenesAplicables)
                Return New CLS_ReportsDAL().GetOrCreateReport(ReportDashboardVisoresSATMonitor,
                                                              reportSQL,
                                                              questions, "Reporte que permite comprobar cada visor del SAT mediante un estatus de cuadre")
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function
        ''' <summary>
        ''' Builds its SQL inline instead of from resources, and uses the GetOrCreateReport overload
        ''' that takes no question list, so the report has no prompts.
        ''' </summary>
        Public Function GetOrCreateReportDashboardVisoresSATLastUpdate() As Integer
            Try
                Dim sql As New StringBuilder
                ' A T-SQL comment line. AppendLine ends it with a newline, which keeps the DECLARE
                ' on the next line from becoming part of the comment.
                sql.AppendLine("--VERSION: !V1.0.0")
                ' The variable starts as NULL, so FECHA_DE_CORTE is NULL unless the procedure
                ' assigns its output parameter.
                sql.AppendLine("DECLARE @LAST_UPDATE DATE")
                ' The name gets a usp_ prefix here, producing EXEC
                ' usp_PROC_VISORES_SAT_LAST_UPDATE @LAST_UPDATE_DATE = @LAST_UPDATE OUTPUT. The
                ' Versus and Detail templates receive the same name without that prefix.
                sql.AppendLine(String.Format("EXEC usp_{0} @LAST_UPDATE_DATE = @LAST_UPDATE OUTPUT", "PROC_VISORES_SAT_LAST_UPDATE"))
                ' Produces one row with a single column named FECHA_DE_CORTE.
                sql.AppendLine("SELECT @LAST_UPDATE [FECHA_DE_CORTE]")
                Return New CLS_ReportsDAL().GetOrCreateReport(ReportDashboardVisoresSATLastUpdate,
                                                              sql.ToString,
                                                              "Reporte que obtiene la fecha de corte del visor del regimen simplificado de confianza")
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function
        ''' <summary>
        ''' No prompts. The template's {0} receives the literal table name VisoresSATData_ENC, under
        ''' the same String.Format brace rules as the other templates.
        ''' </summary>
        Public Function GetOrCreateReportDashboardVisoresSATRegimenesAplicables() As Integer
            Try
                Dim sql As String = String.Format(My.Resources.Get_Dashboard_VisoresSAT_Regimenes_Aplicables, "VisoresSATData_ENC")
                Return New CLS_ReportsDAL().GetOrCreateReport(ReportDashboardVisoresSATRegimenesAplicables, sql, "Genera los regimenes aplicables para los visores SAT")
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function
#End Region

#Region "Helpers"
        ''' <summary>
        ''' Registers the lookup helpers: origins limited to Clientes and Proveedores, CFDI types
        ''' Ingreso, Egreso and Pago, CFDI types Ingreso and Egreso, and two year ranges. An
        ''' exception from any call skips the ones after it.
        ''' </summary>
        Public Sub CreateGroupHelpers()
            GetOrCreateHelpergOrigenClientesYProveedores()
            GetOrCreateHelpergTipoCFDIIngresoEgresoPago()
            GetOrCreateHelpergTipoCFDIIngresoEgreso()
            ' Passing 0 as maximum means the current year. For example, (2022, 0) yields a filter
            ' of NumeroAnio >= 2022 and NumeroAnio <= YEAR(GETDATE()), while the next call starts
            ' at 2023.
            GetOrCreateHelperEjercicioEntre(2022, 0, "FiltradoVisorER_IE", "FiltroAAnioEntreVisorER_IE")
            GetOrCreateHelperEjercicioEntre(2023, 0, "FiltradoVisorER_P", "FiltroAAnioEntreVisorER_P")
        End Sub
        ''' <summary>
        ''' Builds a year-range helper over the Anios table with two filter rows on NumeroAnio, one
        ''' &gt;= the minimum and one &lt;= the maximum, both with Concatena "Y". It then registers
        ''' the helper under helperName with the filter named filterName and returns
        ''' GetOrCreateHelper's result.
        ''' </summary>
        Public Function GetOrCreateHelperEjercicioEntre(ejercicioMin As Integer, ejercicioMax As Integer, helperName As String, filterName As String) As Integer
            Try
                Dim ejercicioMinAux As String = ejercicioMin.ToString
                ' For an Integer, Nothing equals 0, so this test is true only for 0 and the bound
                ' then becomes the T-SQL text YEAR(GETDATE()) instead of a number. A literal year
                ' 0 cannot be requested, while any other value, even a negative one, passes
                ' through as its decimal text.
                If ejercicioMin = Nothing Then ejercicioMinAux = "YEAR(GETDATE())"
                Dim ejercicioMaxAux As String = ejercicioMax.ToString
                If ejercicioMax = Nothing Then ejercicioMaxAux = "YEAR(GETDATE())"
                ' Single-column helper with header Ejercicio over field NumeroAnio.
                ' GetOrCreateFilter runs while this object is initialised, because its id is
                ' stored in FilterId before the helper is registered.
                Dim anioInfo As CLS_TabEstInfo = New CLS_TabEstInfo() With {
                        .Header1 = "Ejercicio",
                        .Field1 = "NumeroAnio",
                        .FilterId = GetOrCreateFilter(filterName,
                                                  "Anios",
                                                  New List(Of CLS_TemplateFilters_Detail) From {
                                                      New CLS_TemplateFilters_Detail() With {.FieldName = "NumeroAnio", .FieldDescription = "NumeroAnio", .FieldBookType = "NUMERO", .DefValue = ejercicioMinAux.ToString, .SectionType = "E", .Concatena = "Y", .Operator = ">="},
                                                      New CLS_TemplateFilters_Detail() With {.FieldName = "NumeroAnio", .FieldDescription = "NumeroAnio", .FieldBookType = "NUMERO", .DefValue = ejercicioMaxAux.ToString, .SectionType = "E", .Concatena = "Y", .Operator = "<="}
                                                  })}
                ' Every year helper is registered against the same Anios table and told apart only
                ' by helperName.
                Return GetOrCreateHelper("Anios", anioInfo, helperName)
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function
        ''' <summary>
        ''' Helper over gOrigen that shows Nombre and Descripcion, filtered to rows whose Nombre
        ''' equals Clientes or Proveedores, with both rows using Concatena "O". It is registered as
        ''' FiltradoSinNomina, the same suffix as the AYUDA-gOrigenFiltradoSinNomina key used by
        ''' report prompts.
        ''' </summary>
        Public Function GetOrCreateHelpergOrigenClientesYProveedores() As Integer
            Try
                Dim origenInfo As CLS_TabEstInfo = New CLS_TabEstInfo() With {
                        .Header1 = "Nombre",
                        .Field1 = "Nombre",
                        .Header2 = "Descripcion",
                        .Field2 = "Descripcion",
                        .FilterId = GetOrCreateFilter("FiltroAOrigenSN",
                                                  "gOrigen",
                                                  New List(Of CLS_TemplateFilters_Detail) From {
                                                      New CLS_TemplateFilters_Detail() With {.FieldName = "Nombre", .FieldDescription = "Nombre", .FieldBookType = "TEXTO", .DefValue = "Clientes", .SectionType = "E", .Concatena = "O", .Operator = "="},
                                                      New CLS_TemplateFilters_Detail() With {.FieldName = "Nombre", .FieldDescription = "Nombre", .FieldBookType = "TEXTO", .DefValue = "Proveedores", .SectionType = "E", .Concatena = "O", .Operator = "="}
                                                  })}
                Return GetOrCreateHelper("gOrigen", origenInfo, "FiltradoSinNomina")
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function
        ''' <summary>
        ''' Same shape over gTipoComprobante, allowing Nombre to be Ingreso, Egreso or Pago. It is
        ''' registered as FiltradoIEP, matching the suffix of the AYUDA-gTipoComprobanteFiltradoIEP
        ''' key used by the report prompts.
        ''' </summary>
        Public Function GetOrCreateHelpergTipoCFDIIngresoEgresoPago() As Integer
            Try
                Dim origenInfo As CLS_TabEstInfo = New CLS_TabEstInfo() With {
                        .Header1 = "Nombre",
                        .Field1 = "Nombre",
                        .Header2 = "Descripcion",
                        .Field2 = "Descripcion",
                        .FilterId = GetOrCreateFilter("FiltroATipoCFDIIEP",
                                                  "gTipoComprobante",
                                                  New List(Of CLS_TemplateFilters_Detail) From {
                                                      New CLS_TemplateFilters_Detail() With {.FieldName = "Nombre", .FieldDescription = "Nombre", .FieldBookType = "TEXTO", .DefValue = "Ingreso", .SectionType = "E", .Concatena = "O", .Operator = "="},
                                                      New CLS_TemplateFilters_Detail() With {.FieldName = "Nombre", .FieldDescription = "Nombre", .FieldBookType = "TEXTO", .DefValue = "Egreso", .SectionType = "E", .Concatena = "O", .Operator = "="},
                                                      New CLS_TemplateFilters_Detail() With {.FieldName = "Nombre", .FieldDescription = "Nombre", .FieldBookType = "TEXTO", .DefValue = "Pago", .SectionType = "E", .Concatena = "O", .Operator = "="}
                                                  })}
                Return GetOrCreateHelper("gTipoComprobante", origenInfo, "FiltradoIEP")
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function
        ''' <summary>
        ''' Two-value variant that allows only Ingreso and Egreso. It reads the same
        ''' gTipoComprobante table but uses its own filter name FiltroATipoCFDIIE and helper name
        ''' FiltradoIE, both distinct from the three-value helper's names.
        ''' </summary>
        Public Function GetOrCreateHelpergTipoCFDIIngresoEgreso() As Integer
            Try
                Dim origenInfo As CLS_TabEstInfo = New CLS_TabEstInfo() With {
                        .Header1 = "Nombre",
                        .Field1 = "Nombre",
                        .Header2 = "Descripcion",
                        .Field2 = "Descripcion",
                        .FilterId = GetOrCreateFilter("FiltroATipoCFDIIE",
                                                  "gTipoComprobante",
                                                  New List(Of CLS_TemplateFilters_Detail) From {
                                                      New CLS_TemplateFilters_Detail() With {.FieldName = "Nombre", .FieldDescription = "Nombre", .FieldBookType = "TEXTO", .DefValue = "Ingreso", .SectionType = "E", .Concatena = "O", .Operator = "="},
                                                      New CLS_TemplateFilters_Detail() With {.FieldName = "Nombre", .FieldDescription = "Nombre", .FieldBookType = "TEXTO", .DefValue = "Egreso", .SectionType = "E", .Concatena = "O", .Operator = "="}
                                                  })}
                Return GetOrCreateHelper("gTipoComprobante", origenInfo, "FiltradoIE")
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function
#End Region

    End Class
End Namespace
