' A plain data holder for one viewer record: invoice direction, CFDI type, regime, fiscal year,
' viewer kind and two optional dates. Nested constant classes pair each property, by identical
' member name, with a database column name and a form caption.
Namespace EntityObjects

    Public Class CLS_VisoresSATDataInfo

#Region "PROPIEDADES"

        Public Property Id As Integer
        Public Property FacturaDireccion As String
        Public Property CFDITipo As String
        Public Property Regimen As String
        Public Property Ejercicio As Integer
        Public Property VisorTipo As String
        ''' <summary>
        ''' Both dates are Nullable(Of Date), so a record can carry no cut-off or generation date
        ''' instead of the default Date value.
        ''' </summary>
        Public Property FechaDeCorte As Nullable(Of Date)
        Public Property FechaDeGeneracion As Nullable(Of Date)

#End Region

#Region "ENUMs"

        Public Enum TipoVisorEnum
            RegSimplificadoConfianzaER = 0
            RegGeneralI = 1

        End Enum
#End Region

#Region "Constantes"

        'Campos de Base de Datos
        Public Class DBField
            ''' <summary>
            ''' Id is paired with column NUM_DOC, not a column named ID, while its form caption is
            ''' "ID".
            ''' </summary>
            Public Const Id As String = "NUM_DOC"
            Public Const FacturaDireccion As String = "FACTURA_DIRECCION"
            Public Const CFDITipo As String = "CFDI_TIPO"
            Public Const Regimen As String = "REGIMEN"
            Public Const Ejercicio As String = "EJERCICIO"
            Public Const VisorTipo As String = "VISOR_TIPO"
            Public Const FechaDeCorte As String = "FECHA_CORTE"
            Public Const FechaDeGeneracion As String = "FECHA_GENERACION"
        End Class
        'Nombres para formularios
        Public Class FormField
            Public Const Id As String = "ID"
            Public Const FacturaDireccion As String = "Consulta de Factura"
            Public Const CFDITipo As String = "Tipo de Comprobante"
            Public Const Regimen As String = "Regimen"
            Public Const Ejercicio As String = "Ejercicio Fiscal"
            Public Const VisorTipo As String = "Tipo de Visor"
            Public Const FechaDeCorte As String = "Fecha de Corte"
            Public Const FechaDeGeneracion As String = "Fecha de Generación"
        End Class

#End Region

    End Class
End Namespace
