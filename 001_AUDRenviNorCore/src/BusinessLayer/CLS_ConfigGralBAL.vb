Imports System.IO
Imports AUD_RenviNorCore.Business
Imports AUD_RenviNorCore.Entity

Namespace BusinessLayer

    ''' <summary>
    ''' The general configuration of the interface: the output folder and the projects to export,
    ''' kept in Config\ConfigInterfaseTXT.xml.
    ''' </summary>
    Public Class CLS_ConfigGralBAL

        Public Const FileName As String = "ConfigInterfaseTXT.xml"

        ''' <summary>
        ''' Reads the configuration file of the folder; an empty configuration when there is none.
        ''' </summary>
        Public Function LoadConfigGral(FullFileName As String) As CLS_ConfigGralInfo
            Return New CLS_Utilerias().LoadConfigGral(FullFileName)
        End Function

        ''' <summary>
        ''' Writes the configuration file into the folder, in the shape LoadConfigGral reads: the
        ''' DataSet InterfaseTXTKiosko with its table InterfaseTXTKiosko (DirSalida) and the table
        ''' InterfaseTXTKioskoDET (one row per project).
        ''' </summary>
        Public Sub SaveConfiguration(ConfigInfo As CLS_ConfigGralInfo, FullFileName As String)
            Try
                Dim ds As New DataSet(CLS_Utilerias.GralConfigName)
                Dim Principal = ds.Tables.Add(CLS_Utilerias.GralConfigName)
                Principal.Columns.Add(CLS_ConfigGralInfo.FieldName.DirSalida)
                Principal.Rows.Add(ConfigInfo.DirSalida)
                Dim Detalle = ds.Tables.Add($"{CLS_Utilerias.GralConfigName}DET")
                For Each Columna In {CLS_ConfigGralDETInfo.FieldName.IdProyecto, CLS_ConfigGralDETInfo.FieldName.NombreProyecto,
                                     CLS_ConfigGralDETInfo.FieldName.RFCEmpresa, CLS_ConfigGralDETInfo.FieldName.NombreEmpresa}
                    Detalle.Columns.Add(Columna)
                Next
                For Each det In If(ConfigInfo.Detalle, New List(Of CLS_ConfigGralDETInfo))
                    Detalle.Rows.Add(det.IdProyecto, det.NombreProyecto, det.RFCEmpresa, det.NombreEmpresa)
                Next
                Directory.CreateDirectory(FullFileName)
                ds.WriteXml(Path.Combine(FullFileName, FileName))
            Catch ex As Exception
                Throw New Exception($"SaveConfiguration: {ex.Message}")
            End Try
        End Sub

    End Class

End Namespace
