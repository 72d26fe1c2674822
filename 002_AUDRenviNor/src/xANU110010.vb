' A Windows form edits a general configuration made of an output folder and a list of project and
' company rows, and saves it to a Config folder under the application's startup path. On Load, the
' form-level DataTable dt gets its columns, is filled from ConfigInfo and is bound to the grid.
' Add fills a project lookup, and picking an id connects to that project's database to read its
' company. OK then appends a row to dt. Save copies the screen back into ConfigInfo, serializes it
' and writes the saved file's text to a log record. ConfigInfo must be assigned before the form is
' shown, or nothing loads and saving always fails.
Imports System.Xml
Imports System.IO
Imports AUD_RenviNorCore.Business
Imports AUD_RenviNorCore.BusinessLayer
Imports AUD_RenviNorCore.Entity
Imports DevExpress.XtraEditors
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.PROCNASA.DataAccess


Public Class xANU110010

#Region "Declaraciones"
    ''' <summary>
    ''' Supplied by the caller and changed in place by getPropertyFromCapture, so the caller's
    ''' object holds the edits even when the form closes without saving.
    ''' </summary>
    Public Property ConfigInfo() As CLS_ConfigGralInfo
    ''' <summary>
    ''' Holds the company name read for the last project looked up, which is also shown in
    ''' EmpresatextEdit.
    ''' </summary>
    Private NombreProyecto As String
    ''' <summary>
    ''' The one grid source: InitTableEmp gives it columns, LoadConfig and OKSimpleButton_Click add
    ''' rows, and getPropertyFromCapture reads them back.
    ''' </summary>
    Dim dt As New DataTable()
    ''' <summary>
    ''' Scratch row shared by LoadConfig and OKSimpleButton_Click; each use replaces it with a new
    ''' row before filling it.
    ''' </summary>
    Dim dr As DataRow
    ''' <summary>
    ''' Written by getPropertyFromCapture and read by the save handler to decide what message to
    ''' show.
    ''' </summary>
    Dim MsgErr As String = String.Empty
    ''' <summary>
    ''' Name of the file read back from the Config folder after saving, so its text can go into the
    ''' log record.
    ''' </summary>
    Dim FileName As String = "ConfigInterfaseTXT.xml"
#End Region

#Region "Métodos"

    ''' <summary>
    ''' Builds an Id/ConfigurationName table from the deserialized projects and binds it to the
    ''' lookup. If the list is empty or Nothing, the lookup keeps whatever source it had before.
    ''' </summary>
    Private Sub LoadData()
        Try
            Dim lstProjects As List(Of CLS_ProjectInfo) = (New CLS_Project()).DeserializeProjects()
            If lstProjects IsNot Nothing AndAlso lstProjects.Count > 0 Then
                Dim dtIdProyectos As New DataTable
                dtIdProyectos.Columns.Add("Id", GetType(Integer))
                dtIdProyectos.Columns.Add("ConfigurationName", GetType(String))

                For Each projectInfo As CLS_ProjectInfo In lstProjects
                    dtIdProyectos.Rows.Add(projectInfo.Id, projectInfo.ConfigurationName)
                Next

                ' Value and display are both the Id column, so the lookup's Text is the number
                ' that IdProjectLookUpEdit_EditValueChanged converts with Convert.ToInt32.
                Me.IdProjectLookUpEdit.Properties.DataSource = dtIdProyectos
                Me.IdProjectLookUpEdit.Properties.ValueMember = "Id"
                Me.IdProjectLookUpEdit.Properties.DisplayMember = "Id"

                Me.IdProjectLookUpEdit.Properties.BestFitMode = DevExpress.XtraEditors.Controls.BestFitMode.BestFitResizePopup
                ' One drop-down row per project, so for example 7 projects show as 7 rows.
                Me.IdProjectLookUpEdit.Properties.DropDownRows = lstProjects.Count
                Me.IdProjectLookUpEdit.Properties.SearchMode = DevExpress.XtraEditors.Controls.SearchMode.AutoComplete
                Me.IdProjectLookUpEdit.Properties.AutoSearchColumnIndex = 1
                ' Clearing the value raises EditValueChanged, and that handler returns early on
                ' the placeholder texts it checks.
                Me.IdProjectLookUpEdit.EditValue = Nothing
            End If
        Catch ex As Exception
            ' Only the message is passed on, prefixed with the method name;
            ' AddProjectSimpleButton_Click catches it and shows it.
            Throw New Exception("LoadData:" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Puts the form back in list mode: selection fields are cleared and locked, Add and Remove are
    ''' enabled, and OK and Cancel are disabled.
    ''' </summary>
    Private Sub DisableControls()
        Try
            IdProjectLookUpEdit.Enabled = False
            RFCTextEdit.Text = String.Empty
            ProyectotextEdit.Text = String.Empty
            EmpresatextEdit.Text = String.Empty
            ClavetextEdit.Text = String.Empty
            VersiontextEdit.Text = String.Empty
            IdProjectLookUpEdit.EditValue = Nothing
            AddProjectSimpleButton.Enabled = True
            RemoveProjectSimpleButton.Enabled = True
            OKSimpleButton.Enabled = False
            CancelSimpleButton.Enabled = False
        Catch ex As Exception
            Throw New Exception("DisableControls:" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The opposite of DisableControls: unlocks the lookup for a new pick and disables Add and
    ''' Remove until OK or Cancel.
    ''' </summary>
    Private Sub EnableControls()
        Try
            IdProjectLookUpEdit.Enabled = True
            RFCTextEdit.Text = String.Empty
            IdProjectLookUpEdit.EditValue = Nothing
            AddProjectSimpleButton.Enabled = False
            RemoveProjectSimpleButton.Enabled = False
            IdProjectLookUpEdit.Focus()
            OKSimpleButton.Enabled = True
            CancelSimpleButton.Enabled = True
        Catch ex As Exception
            Throw New Exception("EnableControls:" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the screen into ConfigInfo. It returns Nothing when no rows exist, when the folder is
    ''' empty, or when anything throws, including ConfigInfo being Nothing. In that last case MsgErr
    ''' may stay empty, so the caller shows no message.
    ''' </summary>
    Public Function getPropertyFromCapture() As CLS_ConfigGralInfo
        Try
            MsgErr = String.Empty
            Dim lstConfig_det As New List(Of CLS_ConfigGralDETInfo)
            ' If ConfigInfo is Nothing, any member access inside this block throws, and the Catch
            ' returns Nothing.
            With ConfigInfo
                ' An empty folder sets MsgErr, and then nothing is returned, so the save does not go
                ' ahead.
                If Not String.IsNullOrWhiteSpace(DirSalidaButtonEdit.Text.Trim()) Then
                    .DirSalida = DirSalidaButtonEdit.Text.Trim()
                Else
                    MsgErr = "No se encontró el detino de salida."
                End If

                ' The count comes from the grid view, but the rows are read from its DataTable
                ' source. A DBNull in any column makes CInt or CStr throw, which returns Nothing.
                If ProyectosGridView.DataRowCount > 0 Then
                    Dim dtConfig As DataTable = ProyectosGridControl.DataSource
                    For Each dr As DataRow In dtConfig.Rows
                        Dim configDet As New CLS_ConfigGralDETInfo()
                        configDet.IdProyecto = CInt(dr("IdProyecto"))
                        configDet.NombreProyecto = CStr(dr("NombreProyecto"))
                        configDet.RFCEmpresa = CStr(dr("RFCEmpresa"))
                        configDet.NombreEmpresa = CStr(dr("NombreEmpresa"))
                        lstConfig_det.Add(configDet)
                    Next
                    If lstConfig_det IsNot Nothing AndAlso lstConfig_det.Count > 0 Then
                        ' Detalle is replaced, not appended to, so rows removed in the grid drop
                        ' out of the saved configuration.
                        ConfigInfo.Detalle = lstConfig_det
                    End If
                Else
                    ' A newline goes in only when an earlier message exists. With an empty folder
                    ' and no rows, MsgErr ends up as the folder message, a line break, then the
                    ' companies message.
                    MsgErr &= $"{If(String.IsNullOrWhiteSpace(MsgErr), "", vbNewLine)}No se encontraron empresas configuradas."
                    Return Nothing
                End If
            End With

            ' Reaching here with rows but an empty folder still returns Nothing, because MsgErr is
            ' set. DirSalida may already have been written to ConfigInfo by then.
            If ConfigInfo IsNot Nothing AndAlso ConfigInfo.Detalle.Count > 0 AndAlso String.IsNullOrEmpty(MsgErr) Then
                Return ConfigInfo
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Must run once, before LoadConfig adds rows. A second call throws on the duplicate column
    ''' names, and the empty Catch hides that.
    ''' </summary>
    Public Sub InitTableEmp()
        Try
            'preparar datatable para llenar gridcontrol
            dt.Columns.Add("IdProyecto", Type.GetType("System.Int32"))
            dt.Columns.Add("NombreProyecto", Type.GetType("System.String"))
            dt.Columns.Add("RFCEmpresa", Type.GetType("System.String"))
            dt.Columns.Add("NombreEmpresa", Type.GetType("System.String"))
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Copies DirSalida and each detail of ConfigInfo into dt. Nothing is loaded when ConfigInfo or
    ''' its Detalle is Nothing, and any error is swallowed.
    ''' </summary>
    Public Sub LoadConfig()
        Try
            If ConfigInfo IsNot Nothing Then
                With ConfigInfo
                    DirSalidaButtonEdit.Text = .DirSalida
                    If ConfigInfo.Detalle IsNot Nothing AndAlso ConfigInfo.Detalle.Count > 0 Then

                        For Each configInfoDet In ConfigInfo.Detalle
                            dr = dt.NewRow()
                            dr("IdProyecto") = configInfoDet.IdProyecto
                            dr("NombreProyecto") = configInfoDet.NombreProyecto
                            dr("RFCEmpresa") = configInfoDet.RFCEmpresa
                            dr("NombreEmpresa") = configInfoDet.NombreEmpresa
                            dt.Rows.Add(dr)
                        Next
                    End If
                End With
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Constructor"

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().


    End Sub

#End Region

#Region "Botones Barra Herramientas"

    ''' <summary>
    ''' The order matters: columns first, then rows, then binding. The capture panel stays hidden
    ''' until Add is pressed.
    ''' </summary>
    Private Sub xANU110010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.Text = "Configuración General"
            FormNameBarStaticItem.Caption = "xANU110010"
            Me.CapturaDeDatosLayoutControlItem.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
            InitTableEmp()
            LoadConfig()
            ProyectosGridControl.DataSource = dt

        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Botones"

    ''' <summary>
    ''' Runs whenever the lookup value changes, including when it is set to Nothing. It fills the
    ''' read-only fields from the chosen project's database.
    ''' </summary>
    Private Sub IdProjectLookUpEdit_EditValueChanged(sender As Object, e As EventArgs) Handles IdProjectLookUpEdit.EditValueChanged
        Try
            Me.Cursor = Cursors.WaitCursor
            ' Lets the wait cursor and status message paint before the blocking lookups below.
            Application.DoEvents()

            SetProgramMessage("Verificando proyecto...")

            ' An empty or cleared lookup shows one of these texts; returning here skips the Int32
            ' conversion, which would fail on them.
            If IdProjectLookUpEdit.Text = "[Vacío]" OrElse IdProjectLookUpEdit.Text = "[EditValue is null]" Then
                Me.Cursor = Cursors.Default
                SetProgramMessage("")
                Exit Sub
            End If
            Dim id As Integer = Convert.ToInt32(IdProjectLookUpEdit.Text)

            ' The project is looked up locally first and fetched from the license service only
            ' when not found. If both give Nothing, the next line throws and the outer Catch wraps
            ' the error.
            Dim oProject As CLS_ProjectInfo = (New CLS_Project()).GetProjectFromSys(id)
            If oProject Is Nothing Then
                Dim Serv As New CLS_LicenseServiceProxy
                Serv.LicenseServiceActive()
                oProject = Serv.GetProject(id)

            End If

            ' The connection string is built from the project's own ebook server, user, password
            ' and database, and is shared by the book check and the company read.
            Dim conString As String = SqlHelper.BuildSQLConnectionString(oProject.EbookServer, oProject.EbookUser, oProject.EbookPassword, oProject.EbookDatabase)
            Dim myBook As New CLS_Book()
            myBook.ConnectionString = conString

            Dim Dcompania As CLS_CompaniaInfo

            Try

                SetProgramMessage("Conectando al proyecto...")

                'verificar que el proyecto seleccionado pertenece a Auditanet
                Dim vProjectValid As Boolean = myBook.ChkifBookExists("SATBrowserConfig")
                If Not vProjectValid Then
                    DevExpress.XtraEditors.XtraMessageBox.Show($"El proyecto {oProject.ConfigurationName} no pertenece a Auditanet")
                    Me.Cursor = Cursors.Default
                    SetProgramMessage("")
                    Exit Sub
                End If
            Catch ex As Exception
                ' Errors are sorted by the SQL client message text. Any other exception goes on to
                ' the handler below.
                If ex.Message.Contains("Error relacionado con la red") Then
                    DevExpress.XtraEditors.XtraMessageBox.Show($"No se logró conectar con el proyecto [{oProject.ConfigurationName}]")
                    Me.Cursor = Cursors.Default
                    SetProgramMessage("")
                    Exit Sub
                ElseIf ex.Message.Contains("Cannot open database") Then
                    DevExpress.XtraEditors.XtraMessageBox.Show($"No se logró acceder a la base de datos [{oProject.EbookDatabase}]")
                    Me.Cursor = Cursors.Default
                    SetProgramMessage("")
                    Exit Sub
                Else
                    Throw
                End If
            End Try

            ' Company data fills RFC and Empresa, and the project record fills Proyecto, Clave and
            ' Version. OKSimpleButton_Click requires the first three of these plus the lookup
            ' value.
            Dim Bcompania As New CLS_CompaniaBAL
            Bcompania.ConnectionString = conString
            Dcompania = Bcompania.GetCompaniaInfo()
            NombreProyecto = Dcompania.RazonSocial
            RFCTextEdit.Text = Dcompania.Rfc
            ProyectotextEdit.Text = oProject.ConfigurationName
            EmpresatextEdit.Text = NombreProyecto
            ClavetextEdit.Text = oProject.ProjectKey
            VersiontextEdit.Text = oProject.Exe_Version
            Me.Cursor = Cursors.Default
            SetProgramMessage("")
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            SetProgramMessage("")
            Application.DoEvents()
            ' The cursor and status are reset first, because the rethrown exception leaves this
            ' event handler unhandled here.
            Throw New Exception("IdProjectLookUpEdit_EditValueChanged:" & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Saves only when getPropertyFromCapture returns a configuration. On success, the form closes
    ''' after the log step.
    ''' </summary>
    Private Sub GuardarBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles GuardarBarButtonItem.ItemClick
        Try
            If getPropertyFromCapture() IsNot Nothing Then
                Dim SerializerConfig As New CLS_ConfigGralBAL
                Dim path As String
                ' Creates the Config folder on first save, so SaveConfiguration always gets an
                ' existing folder.
                If Not Directory.Exists($"{Application.StartupPath}\Config") Then
                    Directory.CreateDirectory($"{Application.StartupPath}\Config")
                End If
                path = $"{Application.StartupPath}\Config"
                SerializerConfig.SaveConfiguration(ConfigInfo, path)

                'guardar bitácora

                Try
                    ' Reads the file named by FileName from the same folder. If the read or the
                    ' log save fails, the empty Catch skips logging, but success is still
                    ' reported.
                    Dim XMLCSVConfig As String = My.Computer.FileSystem.ReadAllText($"{Application.StartupPath}\Config\{FileName}")

                    Dim bitacoraBAL As New CLS_BitacoraRenviNorBAL
                    Dim bitacoraInfo As CLS_BitacoraRenviNorInfo = bitacoraBAL.GetEntityObject(1)
                    ' A stored record with a positive Id keeps its event fields and gets only the
                    ' new text. Otherwise the key, description, type and text are filled before
                    ' saving.
                    If bitacoraInfo IsNot Nothing AndAlso bitacoraInfo.Id > 0 Then
                        bitacoraInfo.Mensaje = XMLCSVConfig

                    Else
                        bitacoraInfo.ClaveEvento = "CGPS"
                        bitacoraInfo.DescripcionBitacora = "Configuración General RenviNor"
                        bitacoraInfo.TipoBitacora = 1
                        bitacoraInfo.Mensaje = XMLCSVConfig
                    End If

                    bitacoraBAL.Save(bitacoraInfo)
                Catch ex As Exception

                End Try

                XtraMessageBox.Show("Configuración guardada correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Me.Close()
            Else
                If Not String.IsNullOrEmpty(MsgErr) Then
                    XtraMessageBox.Show(MsgErr, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show($"SaveConfigurationAneBalGen: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the project list each time, since OK and Cancel clear the lookup's data source. Add
    ''' and Remove stay off until OK or Cancel.
    ''' </summary>
    Private Sub AddProjectSimpleButton_Click(sender As Object, e As EventArgs) Handles AddProjectSimpleButton.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            LoadData()
            Me.CapturaDeDatosLayoutControlItem.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always
            AddProjectSimpleButton.Enabled = False
            RemoveProjectSimpleButton.Enabled = False
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MessageBox.Show($"AddProjectSimpleButton_Click: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Clears the selection and its fields, hides the panel and re-enables Add and Remove; dt is
    ''' left untouched.
    ''' </summary>
    Private Sub CancelSimpleButton_Click(sender As Object, e As EventArgs) Handles CancelSimpleButton.Click
        Try
            IdProjectLookUpEdit.EditValue = Nothing
            IdProjectLookUpEdit.Properties.DataSource = Nothing
            RFCTextEdit.EditValue = ""
            EmpresatextEdit.EditValue = ""
            ProyectotextEdit.EditValue = ""
            ClavetextEdit.EditValue = ""
            VersiontextEdit.EditValue = ""
            Me.CapturaDeDatosLayoutControlItem.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
            AddProjectSimpleButton.Enabled = True
            RemoveProjectSimpleButton.Enabled = True
            Me.Cursor = Cursors.Default
            Application.DoEvents()
        Catch
        End Try
    End Sub

    Private Sub OKSimpleButton_Click(sender As Object, e As EventArgs) Handles OKSimpleButton.Click
        Try
            ' All four checks run, because And does not short-circuit. A Nothing lookup value
            ' counts as empty and goes to the Else message. No check is made for an id already in
            ' dt, so the same project can be added twice.
            If Not String.IsNullOrEmpty(IdProjectLookUpEdit.EditValue) And Not String.IsNullOrEmpty(ProyectotextEdit.EditValue) And Not String.IsNullOrEmpty(RFCTextEdit.EditValue) And Not String.IsNullOrEmpty(EmpresatextEdit.EditValue) Then
                dr = dt.NewRow()
                dr("IdProyecto") = IdProjectLookUpEdit.EditValue
                dr("NombreProyecto") = ProyectotextEdit.EditValue
                dr("RFCEmpresa") = RFCTextEdit.EditValue
                dr("NombreEmpresa") = EmpresatextEdit.EditValue
                dt.Rows.Add(dr)
                ' The source is reassigned to the same dt, and RefreshData below redraws the grid
                ' with the new row.
                ProyectosGridControl.DataSource = dt

                IdProjectLookUpEdit.Properties.DataSource = Nothing
                RFCTextEdit.EditValue = ""
                EmpresatextEdit.EditValue = ""
                ProyectotextEdit.EditValue = ""
                ClavetextEdit.EditValue = ""
                VersiontextEdit.EditValue = ""
                AddProjectSimpleButton.Enabled = True
                RemoveProjectSimpleButton.Enabled = True

                Me.CapturaDeDatosLayoutControlItem.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
                ProyectosGridView.RefreshData()
                Me.Cursor = Cursors.Default
                Application.DoEvents()
            Else
                ' This message is shown whenever any of the four values is empty, not only the
                ' project name.
                XtraMessageBox.Show($"No se encontró el nombre del proyecto seleccionado [{IdProjectLookUpEdit.EditValue}]", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                IdProjectLookUpEdit.EditValue = Nothing
                Me.Cursor = Cursors.Default
                Application.DoEvents()
            End If
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            Application.DoEvents()
        End Try
    End Sub

    Private Sub DirSalidaButtonEdit_ButtonPressed(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles DirSalidaButtonEdit.ButtonPressed
        Try
            Using folderDialog As Windows.Forms.FolderBrowserDialog = New Windows.Forms.FolderBrowserDialog
                ' Cancelling the dialog leaves the existing folder text unchanged.
                If folderDialog.ShowDialog() = DialogResult.OK Then
                    DirSalidaButtonEdit.EditValue = folderDialog.SelectedPath
                End If
            End Using
        Catch
        End Try
    End Sub

    Private Sub RemoveProjectSimpleButton_Click(sender As Object, e As EventArgs) Handles RemoveProjectSimpleButton.Click
        Try

            If ProyectosGridView.RowCount > 0 Then
                Dim rowhandle As Integer = ProyectosGridView.FocusedRowHandle
                ' Negative handles mean no data row is focused, so nothing is deleted.
                If rowhandle >= 0 Then
                    Dim rfc As String = ProyectosGridView.GetFocusedRowCellValue("RFCEmpresa")
                    Dim dialog As DialogResult = XtraMessageBox.Show($"¿Desea eliminar el registro con RFC [{rfc}]?", "Remover Registros", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If dialog = DialogResult.Yes Then
                        ' Deleting through the view removes the row from the bound dt, so the next
                        ' save leaves it out.
                        ProyectosGridView.DeleteRow(rowhandle)
                    End If
                End If
            End If
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            Application.DoEvents()
        End Try
    End Sub

    ''' <summary>
    ''' Asks for confirmation, then runs the table-structure check with a progress window. The inner
    ''' Catch reports errors, and Finally disposes the window even after a failure.
    ''' </summary>
    Private Sub CHKBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles CHKBarButtonItem.ItemClick
        Try
            Dim vFrmProgress As xFrmProgress = Nothing
            Try
                Try
                    If MessageBox.Show("Con este proceso verificará la estructura de las tablas que usa la interfase de Exportación de documentos. El proceso puede tardar un par de minutos. ¿Confirma que desea ejecutar el proceso de verificación de tablas?", "Pregunta", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then

                        Dim buss As New CHK_BAL()

                        buss.ApplicationPath = Application.StartupPath

                        ' The progress window is given the ProgressTable of the same CHK_BAL
                        ' instance before the check starts.
                        vFrmProgress = New xFrmProgress(buss.ProgressTable)
                        vFrmProgress.Show()
                        ' Runs on the UI thread, so the confirmation message appears only after
                        ' the check returns.
                        buss.ExecuteAssemblyBookStructure()

                        MessageBox.Show("Proceso de verificación terminado correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    End If
                Catch ex As Exception
                    MessageBox.Show($"CHKBarButtonItem_ItemClick: {ex.Message}")
                End Try
            Finally
                If vFrmProgress IsNot Nothing Then
                    vFrmProgress.Dispose()
                End If
            End Try
        Catch ex As Exception
        End Try
    End Sub


#End Region

End Class
