' Runs the menu options of this module: one opens a configuration form, and another exports
' selected fiscal records as PDF and XML files into a folder the user picks. PerformOption reads
' the option key and calls the matching private routine. The export reads its UUID list from a
' session variable, picks one Crystal report from the first record, and then processes the UUIDs
' in batches of 200 on background tasks. While it runs, progress goes to a DevExpress wait form
' that is held in the shared splash field. SetMessageToSplash creates and shows that form on first
' use, and CloseSplash disposes of it, so the two must be called as a pair.
Imports LORVAVEX.MINETRA
Imports LORVAVEX.MINETRA.Core.BusinessLayer
Imports LORVAVEX.MINETRA.WinForms.Common
Imports LORVAVEX.MINETRA.WinForms.eBook
Imports LORVAVEX.PROCNASA.GLOBAL

Imports AUD_RenviNorCore.Classes


Public Class OpcionesMenu
    Inherits BaseMenuOptions

    ''' <summary>
    ''' Lazily created wait form shared by SetMessageToSplash and CloseSplash. It is Nothing
    ''' whenever no export is in progress.
    ''' </summary>
    Private splash As DevExpress.XtraSplashScreen.SplashScreenManager

    Sub New(ByVal OptionKey As String)
        MyBase.New(OptionKey)
    End Sub

    ''' <summary>
    ''' Dispatches on the option key given to the base constructor. Any exception from a branch is
    ''' caught here and shown in a message box together with its stack trace.
    ''' </summary>
    Public Overrides Sub PerformOption()
        Try
            ' Trimming and upper-casing the key makes the match case-insensitive, so " aa "
            ' selects the same branch as "AA".
            Select Case OptionKeys.Trim.ToUpper
                Case Is = "AA"
                    PerformProcess()
                    'Exportar xmls y pdfs desde pagos ramificación
                Case Is = "EXPORTAR_PDFXML_PAGOS_RAMIFICACION_SID"
                    ' The export needs a session ID as the first parameter. Without parameters
                    ' this option does nothing and shows no message.
                    If Not (ParameterList Is Nothing) AndAlso (ParameterList.Count > 0) Then
                        ' The UUID argument is empty on purpose here, because the routine replaces
                        ' it with the session's stored UUID list.
                        PeformDescargarPDFXMLTaskRamificacion_v2("", ParameterList.Item(0))
                    End If
                Case Is = "TEST"
                    ' initialize the classes we need
                    Dim execute = New CLS_Execute
                    execute.ExecuteOption("", "LORVAVEX xxxx BB", AppDomain.CurrentDomain.BaseDirectory)
                Case Else
                    MessageBox.Show("KioskoProveedores_InterfaseTXT.exe Opción seleccionada no existe.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Select
        Catch ex As Exception
            MessageBox.Show("CheckAndPerformAppParams :" & ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Private Sub PerformProcess()
        Try
            ' The general configuration is read from the Config folder beside the executable and
            ' handed to the form before it opens modally.
            Dim frm As New xANU110010 With {.ConfigInfo = New AUD_RenviNorCore.BusinessLayer.CLS_ConfigGralBAL().LoadConfigGral(IO.Path.Combine(Application.StartupPath, "Config"))}
            frm.ShowDialog()

        Catch ex As Exception
            MessageBox.Show($"OpcionesMenu.PerformProcess : {ex.Message}")
        End Try
    End Sub


    ''' <summary>
    ''' Nested try blocks send every failure, including ones raised inside the background tasks, to
    ''' the final catch. That catch reports the failure in a message box. The success message is
    ''' shown only when no exception occurred.
    ''' </summary>
    Private Sub PeformDescargarPDFXMLTaskRamificacion_v2(ByVal UUID As String, ByVal SessionID As String)
        Try

            ' Any answer other than Yes leaves the routine before any configuration or data is
            ' read.
            Dim result = MessageBox.Show("¿Desea exportar los XMLs y PDFs seleccionados?.", "", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If result <> DialogResult.Yes Then
                Return
            End If

            Dim qryGMSAT As New LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer.CLS_gMaestraSAT_BAL
            Dim ListOfUUIDs As String() = Nothing
            Dim OutputFileNameFormat As String = String.Empty
            Dim GeneralConfig As LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects.CLS_GeneralConfig_Info =
                New LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer.CLS_GeneralConfig_BAL().GetGeneralConfigInfo()
            ' The file-name format from the general configuration is applied to each record's PDF
            ' and XML names through GetMaestraOutputFileName.
            OutputFileNameFormat = GeneralConfig.FormatOutputName

            ' When a session ID is given, the UUID list comes from the session variable
            ' "EXE.&UUID" and overrides the UUID argument.
            If SessionID <> "" Then
                Dim objsvars As New LORVAVEX.MINETRA.CoreFoundation.eBook.CLS_SESS_VARS(SessionID)
                Dim existe As Boolean = True
                UUID = objsvars.getVar("EXE.&UUID", existe)
            End If
            If String.IsNullOrEmpty(UUID) Then
                Throw New Exception("No se seleccionó ningún elemento a exportar")
            End If
            ' Items are separated by commas and used as they are, without trimming. For example,
            ' "A,B,C" gives three UUIDs, but "A, B" gives "A" and " B".
            ListOfUUIDs = UUID.Split(",")


            Dim dirPath As String = ""
            Dim dialog As New SaveFileDialog()
            dialog.FileName = "Save Here"
            ' The save dialog is used only to choose a folder. The directory part of the chosen
            ' path becomes the export root, and the file name itself is discarded.
            If dialog.ShowDialog() = DialogResult.OK Then

                'set the output path from the dialog value
                dirPath = IO.Path.GetDirectoryName(dialog.FileName)
                If String.IsNullOrEmpty(dirPath) Then Exit Sub

                Try
                    ' Shows the wait form before the background work starts, so later progress
                    ' updates from the tasks have a visible form to update.
                    SetMessageToSplash("EXPORTANDO ARCHIVO(s)", "Iniciando descarga...")

                    ' The calling thread waits on this task, so the completion message and
                    ' CloseSplash in the Finally block run only after every batch has finished or
                    ' failed.
                    Task.Factory.StartNew(Sub()
                                              Try
                                                  'Batch size. Adjust this value according to your needs.
                                                  Dim BatchSize As Integer = 200
                                                  'Determining the number of batches should be found.
                                                  Dim NumberOfBatches As Integer = ListOfUUIDs.Length \ BatchSize

                                                  Dim CurrentStartRange As Integer = 0
                                                  Dim CurrentEndRange As Integer = BatchSize
                                                  ' When there are fewer UUIDs than one batch, the
                                                  ' first range is clamped to the list length. With
                                                  ' 150 UUIDs, the single pass covers 0–149.
                                                  If CurrentEndRange > ListOfUUIDs.Length Then CurrentEndRange = ListOfUUIDs.Length

                                                  Dim fields As New LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects.CLS_gMaestraSATFieldNames()

                                                  Dim Info As LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo
                                                  Dim rpt As CrystalDecisions.CrystalReports.Engine.ReportDocument
                                                  'Obtener la información de un registro
                                                  Info = qryGMSAT.GetEntityObjectsByUUID(ListOfUUIDs(0), fields)

                                                  Dim rptBL As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
                                                  Dim report As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo

                                                  'Obtener el reporte de los recibos de nómina
                                                  If (Info.Origen.Trim.Equals("Recibos de Nómina")) Then
                                                      report = rptBL.GetReport("GetRecibosSAT")
                                                      'Obtener el reporte de los comprobantes
                                                  Else
                                                      report = rptBL.GetReport("GetComprobantesSAT")
                                                  End If

                                                  ' Fails the whole export before any file is written
                                                  ' when the chosen report definition cannot be found.
                                                  If (report Is Nothing) Then Throw New Exception("No se ha encontrado el reporte.")

                                                  Dim RPTFile As String
                                                  ' The RPT folder is beside the executable, whatever the
                                                  ' process's current directory.
                                                  RPTFile = rptBL.GetRPTFilePath(IO.Path.Combine(Application.StartupPath, "RPT"), report.Id)

                                                  ' An empty UsernameEstuder loads the report without
                                                  ' an explicit connection string. Otherwise the
                                                  ' system connection string from CONFIG is passed.
                                                  If (String.IsNullOrWhiteSpace(CONFIG.UsernameEstuder)) Then
                                                      rpt = CLS_Report.LoadRPT(RPTFile, Nothing)
                                                  Else
                                                      rpt = CLS_Report.LoadRPT(RPTFile, Nothing, CONFIG.SystemConnectionString)
                                                  End If

                                                  'Adjust the value of BatchSize and the difference between the range items.

                                                  'Define the loop, which will determine the number of batches needed to be executed:
                                                  For index As Integer = 0 To NumberOfBatches
                                                      'We define the task and the work we will do as:
                                                      Task.Factory.StartNew(Sub()
                                                                                Try
                                                                                    ' The end of the range is exclusive. When the list
                                                                                    ' length is an exact multiple of 200, the extra
                                                                                    ' final pass has start equal to end and does
                                                                                    ' nothing.
                                                                                    For i As Integer = CurrentStartRange To CurrentEndRange - 1
                                                                                        Info = qryGMSAT.GetEntityObjectsByUUID(ListOfUUIDs(i), fields)
                                                                                        Info.XML = qryGMSAT.GetXML(Info.ID)
                                                                                        Dim XMLContent As String = Info.XML.Trim()
                                                                                        ' Removes whitespace between tags, so "<a>\n  <b>"
                                                                                        ' becomes "<a><b>". The compacted text is what gets
                                                                                        ' parsed for the employee number and written as the
                                                                                        ' XML file.
                                                                                        XMLContent = Text.RegularExpressions.Regex.Replace(XMLContent, ">\s+<", "><")

                                                                                        Dim PDFFilename = $"{qryGMSAT.GetMaestraOutputFileName(Info, OutputFileNameFormat)}.PDF"

                                                                                        Dim directory As String = $"{dirPath}/{Info.FechaPago.Year}/{Info.FechaPago.Month}/{Info.FechaPago.ToString("yyyyMMdd")}/{Info.RFCReceptor}-{Info.RazonSocialReceptor}/{Info.uuid}"

                                                                                        ' When the receiver RFC, business name or UUID is
                                                                                        ' missing, the files go into a timestamped Export_
                                                                                        ' folder under the root. Otherwise they go into
                                                                                        ' year/month-name/date/RFC-employee/UUID folders,
                                                                                        ' which replaces the path built just above.
                                                                                        If String.IsNullOrEmpty(Info.RFCReceptor) OrElse String.IsNullOrEmpty(Info.RazonSocialReceptor) OrElse String.IsNullOrEmpty(Info.uuid) Then
                                                                                            directory = $"{dirPath}/Export_{DateTime.Now.ToString("yyyy-MM-dd_HH-mm-ss")}"
                                                                                        Else
                                                                                            Dim NombreMes As String = ObtenerNombreMes(Info.FechaPago.Month)
                                                                                            ' Returns Nothing when the XML has no payroll
                                                                                            ' Receptor or NumEmpleado, and the folder name then
                                                                                            ' ends in "RFC-".
                                                                                            Dim NumEmpleado As String = ObtenerNumEmpleadoDesdeCadena(XMLContent)
                                                                                            directory = $"{dirPath}/{Info.FechaPago.Year}/{NombreMes}/{Info.FechaPago.ToString("yyyyMMdd")}/{Info.RFCReceptor}-{NumEmpleado}/{Info.uuid}"
                                                                                        End If

                                                                                        'Validation of folder creation
                                                                                        If Not IO.Directory.Exists(directory) Then : IO.Directory.CreateDirectory(directory) : End If

                                                                                        Dim PDFfilepath As String = IO.Path.Combine(directory, PDFFilename)

                                                                                        With rpt
                                                                                            ' The single loaded report is re-parameterised with
                                                                                            ' each record's ID before exporting, so each PDF
                                                                                            ' contains only that record.
                                                                                            .SetParameterValue("@gMaestraIds", Info.ID.ToString())
                                                                                            .ExportToDisk(CrystalDecisions.Shared.ExportFormatType.PortableDocFormat, PDFfilepath)
                                                                                        End With

                                                                                        'Validation of folder creation
                                                                                        If Not IO.Directory.Exists(directory) Then : IO.Directory.CreateDirectory(directory) : End If
                                                                                        ' The XML file uses the same base name as the PDF,
                                                                                        ' so the two files sit side by side in the record's
                                                                                        ' folder.
                                                                                        Using sw As New IO.StreamWriter(IO.Path.Combine(directory, $"{qryGMSAT.GetMaestraOutputFileName(Info, OutputFileNameFormat)}.xml"))
                                                                                            sw.Write(XMLContent)
                                                                                        End Using

                                                                                        ' Progress counts from 1 across the whole list, not
                                                                                        ' within the batch, for example "Descargando 201 de
                                                                                        ' 450".
                                                                                        SetMessageToSplash("EXPORTANDO PDF(s)", $"Descargando {i + 1} de {ListOfUUIDs.Length} elementos")
                                                                                    Next
                                                                                Catch ex As Exception
                                                                                    ' Wraps the failure with its stack trace. The
                                                                                    ' waiting code receives it inside an
                                                                                    ' AggregateException.
                                                                                    Throw New Exception($"OpcionesMenu.PeformDescargarPDFXMLTaskRamificacion_v2 : {ex.Message}{Environment.NewLine}{ex.StackTrace}")
                                                                                End Try
                                                                            End Sub).Wait()
                                                      'We wait for task completion.
                                                      GC.Collect()
                                                      'We update the values of the start and end range items.
                                                      CurrentStartRange = CurrentEndRange
                                                      ' Moves the window forward by one batch and clamps
                                                      ' its end to the list length. From 200–400 with 450
                                                      ' UUIDs, the next window is 400–450.
                                                      CurrentEndRange = If(CurrentEndRange + BatchSize < ListOfUUIDs.Length, CurrentEndRange + BatchSize, ListOfUUIDs.Length)
                                                  Next
                                              Catch ex As Exception
                                                  ' GetBaseException takes the innermost message out
                                                  ' of the AggregateException layers produced by the
                                                  ' waited inner task.
                                                  Throw New Exception($"OpcionesMenu.PeformDescargarPDFXMLTaskRamificacion_v2 : {ex.GetBaseException().Message}{Environment.NewLine}{ex.StackTrace}")
                                              End Try
                                          End Sub).Wait()

                Catch ex As Exception
                    Throw New Exception($"OpcionesMenu.PeformDescargarPDFXMLTaskRamificacion_v2 : {ex.GetBaseException().Message}{Environment.NewLine}{ex.StackTrace}")
                Finally
                    GC.Collect()
                    ' Closes the wait form whether the export succeeded or failed, before any
                    ' result message is shown.
                    CloseSplash()
                End Try


                ' DefaultDesktopOnly shows the box on the default desktop without needing an owner
                ' form.
                MessageBox.Show("Archivos descargados correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2, MessageBoxOptions.DefaultDesktopOnly)
            Else
                MessageBox.Show("Descargar PDF Cancelado", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2, MessageBoxOptions.DefaultDesktopOnly)
            End If


        Catch ex As Exception
            MessageBox.Show($"OpcionesMenu.PeformDescargarPDFXMLTaskRamificacion_v2 : {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2, MessageBoxOptions.DefaultDesktopOnly)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Creates the wait form on the first call only. Later calls reuse it and show it again if it
    ''' was hidden, then update its caption and description.
    ''' </summary>
    Private Sub SetMessageToSplash(ByVal Caption As String, ByVal Description As String)
        If (splash Is Nothing) Then
            ' The parent form is Locked while the wait form is displayed.
            splash = New Global.DevExpress.XtraSplashScreen.SplashScreenManager(GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), DevExpress.XtraSplashScreen.SplashFormStartPosition.CenterScreen, New System.Drawing.Point(100, 100), New DevExpress.XtraSplashScreen.SplashFormProperties(), DevExpress.XtraSplashScreen.ParentFormState.Locked)
        End If

        If (Not splash.IsSplashFormVisible) Then splash.ShowWaitForm()
        splash.SetWaitFormCaption(Caption)
        splash.SetWaitFormDescription(Description)
    End Sub

    ''' <summary>
    ''' Disposing of the form and clearing the field lets the next SetMessageToSplash build a fresh
    ''' wait form.
    ''' </summary>
    Private Sub CloseSplash()
        If (Not splash Is Nothing) Then
            If (splash.IsSplashFormVisible) Then splash.CloseWaitForm()
            splash.Dispose()
            splash = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Builds a month folder name from a month number, for example 3 gives "03-Marzo". Numbers
    ''' outside 1–12 return "Mes inválido" instead of throwing an exception.
    ''' </summary>
    Function ObtenerNombreMes(ByVal numeroMes As Integer) As String
        If numeroMes < 1 OrElse numeroMes > 12 Then
            Return "Mes inválido"
        End If

        ' The es-MX culture supplies Spanish month names, which are lower case by default. The
        ' next step capitalises only the first letter.
        Dim culturaEspanol As Globalization.CultureInfo = New Globalization.CultureInfo("es-MX")
        Dim nombreMes As String = culturaEspanol.DateTimeFormat.GetMonthName(numeroMes)

        ' Convertir la primera letra a mayúscula y el resto a minúsculas
        nombreMes = Char.ToUpper(nombreMes(0)) & nombreMes.Substring(1).ToLower()

        Return numeroMes.ToString("D2") & "-" & nombreMes
    End Function

    ''' <summary>
    ''' Reads the NumEmpleado attribute from the first nomina12 Receptor element anywhere in the
    ''' document. It returns Nothing when either is missing and throws an exception when the text is
    ''' not well-formed XML.
    ''' </summary>
    Shared Function ObtenerNumEmpleadoDesdeCadena(ByVal xmlString As String) As String
        ' Crear un objeto XmlDocument y cargar el XML
        Dim doc As New System.Xml.XmlDocument()
        ' Without a resolver, the parser does not fetch DTDs or other external resources
        ' referenced by the document.
        doc.XmlResolver = Nothing
        doc.LoadXml(xmlString)

        ' Crear un objeto XmlNamespaceManager
        Dim nsmgr As New Xml.XmlNamespaceManager(doc.NameTable)
        ' The prefix must be registered with the namespace manager so that the XPath below matches
        ' elements in the payroll namespace rather than unqualified Receptor elements.
        nsmgr.AddNamespace("nomina12", "http://www.sat.gob.mx/nomina12")

        ' Seleccionar el nodo Receptor usando XPath con el prefijo nomina12
        Dim receptorNode As Xml.XmlNode = doc.SelectSingleNode("//nomina12:Receptor", nsmgr)

        ' Verificar si el nodo Receptor existe y obtener el atributo NumEmpleado
        If receptorNode IsNot Nothing AndAlso receptorNode.Attributes("NumEmpleado") IsNot Nothing Then
            Return receptorNode.Attributes("NumEmpleado").Value
        Else
            Return Nothing
        End If
    End Function


End Class
