' Registers a dashboard record and the button that opens it, then supplies the helpers they rely
' on. Dashboard XML may arrive AES256-encrypted as Base64, so GetDashVersion decrypts it through
' GetDecryptData before reading the version tag, which becomes a prefix on the saved description.
' The button path reuses an existing button's Id and icon when one matches, and
' GetResourceIconPath writes a bundled icon image into a G_Icons folder under the working
' directory when no stored icon file exists.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects

Namespace DataLayer

    Public Class CLS_Dashboards_DAL

        ''' <summary>
        ''' Returns the dashboard Id, or 0 when nothing is saved and no stored record exists.
        ''' </summary>
        Public Function GetOrCreateDefaultDashboard(dashboardName As String, dashboardData As String, dashboardQuestions As List(Of CLS_DashboardQuestionInfo), _
                                                    Optional dashboardDescription As String = "") As Integer
            Try
                Dim dashboardId = 0
                Dim dashboardBAL As New CLS_DashboardBAL
                ' A name with no stored record yields Nothing or an Id of 0; both cases start a
                ' fresh entity.
                Dim dashboard = dashboardBAL.GetEntityObject(dashboardBAL.GetId(dashboardName))
                If dashboard Is Nothing OrElse Not dashboard.Id > 0 Then
                    dashboard = New CLS_DashboardInfo
                End If

                dashboard.Name = dashboardName
                ' A dashboard tagged v2.1.0 with description "Sales" becomes "(v2.1.0) Sales"; an
                ' empty description leaves "(v2.1.0)" after Trim.
                dashboard.Description = String.Format("({0}) {1}", GetDashVersion(dashboardData), dashboardDescription).Trim
                dashboard.XMLName = $"{dashboardName}.xml"
                dashboard.XMLContent = dashboardData
                dashboard.DashboardType = CLS_DashboardInfo.eDashboardType.Dashboard
                ' Save runs only when UpdateByChk is true; otherwise an existing record keeps its
                ' stored content, and its Id is still returned on the next line.
                If dashboard.UpdateByChk Then dashboardId = dashboardBAL.Save(dashboard, dashboardQuestions)
                If dashboard.Id > 0 Then dashboardId = dashboard.Id

                Return dashboardId
            Catch ex As Exception
                ' Rethrows with the class and method name prefixed to the message; the original
                ' exception is not attached as the inner exception.
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, Environment.NewLine))
            End Try
        End Function

        ''' <summary>
        ''' Returns the Id produced by saving the button.
        ''' </summary>
        Public Function GetOrCreateProcessIntoDashboard(iconName As String, dataInfo As CLS_ButtonInfo) As Integer
            Try
                Dim oId As Integer = 0
                Dim buttonBAL As New CLS_Button

                ' These values are written onto the caller's object, and buttonInfo below is that
                ' same object, so every later change is visible to the caller.
                With dataInfo
                    .ProgramName = "Consoft"
                    .ProgramSectionName = "Dashboard"
                End With

                ' A match needs the same configuration, prompt, program and section; only the
                ' first match is used.
                Dim buttonList = New CLS_Button().FindBy(New CLS_ButtonInfo With {.IdConfiguracion = dataInfo.IdConfiguracion, .Prompt = dataInfo.Prompt, .ProgramName = dataInfo.ProgramName, .ProgramSectionName = dataInfo.ProgramSectionName})
                Dim buttonInfo = dataInfo
                If buttonList IsNot Nothing AndAlso buttonList.Any() Then
                    buttonInfo.Id = buttonList.First.Id
                    buttonInfo.IconPath = buttonList.First.IconPath
                End If

                ' The "&USR &PASS " prefix is added on every call, in front of whatever parameters
                ' the caller passed.
                buttonInfo.ExeParameters = $"&USR &PASS {dataInfo.ExeParameters}"
                buttonInfo.ConsoftOptionType = CLS_OptionTypeInfo.eConsoftElement.dashboars
                buttonInfo.Enabled = True

                'Loading the appropriate icon
                Dim btnIcon = GetResourceIconPath(iconName, buttonInfo.IconPath)
                ' The old path is kept so that the upload runs only when GetResourceIconPath
                ' produced a new file rather than reusing the stored one.
                Dim prevIconPath = buttonInfo.IconPath
                buttonInfo.IconPath = btnIcon
                oId = buttonBAL.Save(buttonInfo)
                If btnIcon <> prevIconPath Then buttonBAL.UploadIconImageFile(oId, btnIcon, LORVAVEX.PROCNASA.GLOBAL.gUsuario.Iniciales)

                Return oId
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, Environment.NewLine))
            End Try
        End Function

        'Funcion que obtiene la version de la consulta
        Public Function GetDashVersion(Resource As String) As String
            Dim query As String = GetDecryptData(Resource)
            ' The pattern requires a literal VERSION_DASH name followed by a quoted, single-quoted
            ' version such as 'v1.2.3'.
            Dim regexQueryVersion = Regex.Match(query, "Name=""VERSION_DASH""\sExpression=""'[vV]\d{1,}.\d{1,}.\d{1,}'""", RegexOptions.Singleline)
            Dim iniSplit = regexQueryVersion.Value.Split("="c)
            ' For a match, the last "=" piece is the quoted value, for example "'v2.10.3'" (11
            ' characters), and Substring(2, 7) leaves v2.10.3; with no match the piece is empty,
            ' has no quote, and "v1.0.0" is returned.
            Dim val = iniSplit.Last()
            Return If(val.Contains("'"), val.Substring(2, val.Length - 4), "v1.0.0")
        End Function

        'Funcion que aplica una desencriptacion al valor dado
        Public Function GetDecryptData(Resource As String) As String
            ' Only input that passes the Base64 check is decrypted; anything else is returned
            ' unchanged.
            Return If(PROCNASA.Funciones.IsBase64String(Resource), PROCNASA.BusinessLayer.CLS_Encryption.AES256_Decrypt(Resource), Resource)
        End Function

        Public Function GetResourceIconPath(btnName As String, prevPath As String) As String
            Try
                ' The stored path is relative to the working directory, matching the relative path
                ' this method returns below.
                If Not String.IsNullOrEmpty(prevPath) AndAlso IO.File.Exists(IO.Path.Combine(Environment.CurrentDirectory, prevPath)) Then Return prevPath
                'Icon path folder
                Dim folderPath = IO.Path.Combine(Environment.CurrentDirectory, "G_Icons")
                If Not IO.Directory.Exists(folderPath) Then IO.Directory.CreateDirectory(folderPath)
                ' The second-resolution timestamp keeps each new file name distinct from earlier
                ' icons for the same button name.
                Dim iconFileName = $"{btnName}_{Date.Now:yyyyMMddHHmmss}.png"
                Dim completePath = IO.Path.Combine(folderPath, iconFileName)

                Select Case btnName
                    Case "PDF"
                        My.Resources.pdf_v.Save(completePath)
                    Case "XML"
                        My.Resources.xml.Save(completePath)
                    Case "LUPA"
                        My.Resources.open.Save(completePath)
                    Case "CLOUD"
                        My.Resources.sync.Save(completePath)
                    Case "CFDI"
                        My.Resources.cfdi.Save(completePath)
                    Case "INTERNET"
                        My.Resources.internet.Save(completePath)
                End Select

                ' The path is returned relative to the working directory so that it can be stored
                ' on the button and resolved again on the next call.
                Return $"G_Icons{IO.Path.DirectorySeparatorChar}{iconFileName}"
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, Environment.NewLine))
            End Try
        End Function

    End Class

End Namespace
