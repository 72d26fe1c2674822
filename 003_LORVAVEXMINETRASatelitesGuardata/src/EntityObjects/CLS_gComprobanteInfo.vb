Namespace EntityObjects

    ''' <summary>
    ''' The voucher data of a stored CFDI (table gComprobante); Id is its NUM_DOC.
    ''' </summary>
    Public Class CLS_gComprobanteInfo

        Public Property Id As Integer
        Public Property IdgMaestra As Integer
        Public Property UUID As String
        Public Property InvoiceDate As Date
        Public Property Subtotal As Double
        Public Property Descuento As Double
        Public Property Total As Double
        Public Property SelloCFD As String

    End Class

End Namespace
