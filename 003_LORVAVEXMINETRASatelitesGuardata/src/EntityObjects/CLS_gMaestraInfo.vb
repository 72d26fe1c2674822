Namespace EntityObjects

    ''' <summary>
    ''' One stored CFDI of the master book (table gMaestra); ID is its NUM_DOC and XML the document.
    ''' </summary>
    Public Class CLS_gMaestraInfo

        Public Property ID As Integer
        Public Property uuid As String
        Public Property XML As String
        Public Property VersionCFDI As String
        Public Property Serie As String
        Public Property Folio As String
        ''' <summary>
        ''' Clientes, Proveedores, Recibos de Nómina...
        ''' </summary>
        Public Property Origen As String
        ''' <summary>
        ''' ingreso, egreso, pago, traslado or nomina.
        ''' </summary>
        Public Property TipoComprobante As String
        Public Property FechaFacturacion As Date
        Public Property FechaPago As Date
        Public Property RFCEmisor As String
        Public Property RFCReceptor As String
        Public Property RazonSocialReceptor As String
        Public Property LugarExpedicion As String
        Public Property Subtotal As Double
        Public Property Descuento As Double
        Public Property Total As Double
        Public Property Moneda As String
        Public Property TipoDeCambio As Double
        Public Property SeConvirtioMXN As Boolean
        Public Property MontoPago As Decimal
        Public Property IsValid As Boolean
        ''' <summary>
        ''' Whether the CFDI was cancelled before the SAT.
        ''' </summary>
        Public Property Cancelado As Boolean
        ''' <summary>
        ''' The local lodging tax (ISH) the CFDI transfers.
        ''' </summary>
        Public Property ISH As Double
        Public Property IdPDF As Integer
        Public Property AcuseCancelado As String
        Public Property ClaveNomina As String
        Public Property TipoNomina As String
        Public Property PeriodicidadPago As String

        ''' <summary>
        ''' The columns of the master table that the queries filter on.
        ''' </summary>
        Public Class FieldNames
            Public ReadOnly Property Id As String = "NUM_DOC"
            Public ReadOnly Property Uuid As String = "UUID"
            Public ReadOnly Property Origen As String = "ORIGEN"
            Public ReadOnly Property TipoComprobante As String = "TIPO_COMPROBANTE"
            Public ReadOnly Property RFCEmisor As String = "RFC_EMISOR"
            Public ReadOnly Property RFCReceptor As String = "RFC_RECEPTOR"
            ''' <summary>
            ''' The date the CFDI was registered in the book.
            ''' </summary>
            Public ReadOnly Property FechaAlta As String = "FHA_ALTA"
        End Class

    End Class

End Namespace
