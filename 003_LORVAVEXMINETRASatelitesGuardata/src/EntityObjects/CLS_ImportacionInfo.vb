Namespace EntityObjects

    ''' <summary>
    ''' The import log entry of a CFDI: the master row it created and the import's message.
    ''' </summary>
    Public Class CLS_BitacoraInfo
        Public Property IdgMaestra As Integer
        Public Property Message As String
    End Class

    ''' <summary>
    ''' A transferred tax of a stored CFDI (table gTraslados); Tipo is Federal or Local.
    ''' </summary>
    Public Class CLS_gTrasladosInfo
        Public Property IdgMaestra As Integer
        Public Property Tipo As String
        Public Property Impuesto As String
        Public Property Tasa As Decimal
        Public Property Importe As Decimal
    End Class

    ''' <summary>
    ''' A withheld tax of a stored CFDI (table gRetenciones); Tipo is Federal or Local.
    ''' </summary>
    Public Class CLS_gRetencionesInfo
        Public Property IdgMaestra As Integer
        Public Property Tipo As String
        Public Property Impuesto As String
        Public Property Tasa As Decimal
        Public Property Importe As Decimal
    End Class

    ''' <summary>
    ''' A grouping of stored CFDI.
    ''' </summary>
    Public Class CLS_AgrupacionesInfo
        Public Property Id As Integer
        Public Property Nombre As String
    End Class

    ''' <summary>
    ''' The text of a CFDI while the import trims it.
    ''' </summary>
    Public Class CLS_ComprobanteInfo
        Public Property CFDXML As String
    End Class

    ''' <summary>
    ''' A company that keeps its CFDI in a database of its own (table gCompCon).
    ''' </summary>
    Public Class CLS_CompConInfo
        Public Property RFC As String
        Public Property Conn As String
    End Class

    ''' <summary>
    ''' The import settings (table gConfiguracionGeneral).
    ''' </summary>
    Public Class CLS_GeneralConfigInfo
        ''' <summary>
        ''' The date whose year and month file a CFDI: 0 the invoice date, 1 the stamping date.
        ''' </summary>
        Public Property TipoFecha As Integer
        ''' <summary>
        ''' The folder that receives the files that cannot be imported.
        ''' </summary>
        Public Property ImportErrorPath As String
        ''' <summary>
        ''' The output file name format of exported CFDI (see CLS_gMaestraBAL.GetMaestraOutputFileName).
        ''' </summary>
        Public Property ExportNameFormat As String
        Public Property MostrarImpuestos As Boolean
        Public Property MostrarImpuestosDet As Boolean
        Public Property MostrarImpuestosSum As Boolean
        ''' <summary>
        ''' The Espirit project the documents are loaded into, and whether they are.
        ''' </summary>
        Public Property IDProyEspirit As String
        Public Property ImportarEspirit As Boolean
        Public Property TipoMigracion As Integer
    End Class

End Namespace
