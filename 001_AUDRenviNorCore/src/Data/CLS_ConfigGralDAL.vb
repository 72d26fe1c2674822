Imports AUD_RenviNorCore.Entity

Namespace Data

    ''' <summary>
    ''' Maps the rows of the configuration file onto its entities, by the FieldName constants.
    ''' </summary>
    Public Class CLS_ConfigGralDAL

        ''' <summary>
        ''' Missing columns and NULL values both become an empty string, so a file that lacks a
        ''' field still loads.
        ''' </summary>
        Private Shared Function Texto(Row As DataRow, Column As String) As String
            Return If(Row.Table.Columns.Contains(Column) AndAlso Not IsDBNull(Row(Column)), CStr(Row(Column)), String.Empty)
        End Function

        ''' <summary>
        ''' Only DirSalida is taken from the header row of the file.
        ''' </summary>
        Public Function GetEntityObject(Row As DataRow) As CLS_ConfigGralInfo
            Return New CLS_ConfigGralInfo With {.DirSalida = Texto(Row, CLS_ConfigGralInfo.FieldName.DirSalida)}
        End Function

        ''' <summary>
        ''' IdProyecto goes through Texto and then CInt. A missing or empty IdProyecto therefore
        ''' fails the conversion instead of giving 0.
        ''' </summary>
        Public Function GetEntityObjectDET(Row As DataRow) As CLS_ConfigGralDETInfo
            Return New CLS_ConfigGralDETInfo With {
                .IdProyecto = CInt(Texto(Row, CLS_ConfigGralDETInfo.FieldName.IdProyecto)),
                .NombreProyecto = Texto(Row, CLS_ConfigGralDETInfo.FieldName.NombreProyecto),
                .RFCEmpresa = Texto(Row, CLS_ConfigGralDETInfo.FieldName.RFCEmpresa),
                .NombreEmpresa = Texto(Row, CLS_ConfigGralDETInfo.FieldName.NombreEmpresa)}
        End Function

    End Class

End Namespace
