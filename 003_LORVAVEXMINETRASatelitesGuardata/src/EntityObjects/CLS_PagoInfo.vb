Namespace EntityObjects

    ''' <summary>
    ''' A payment of a CFDI's payments complement (pago10:Pago); OperacionId is the master row it
    ''' belongs to.
    ''' </summary>
    Public Class CLS_Pago
        Public Property OperacionId As Integer
        Public Property FechaPago As Date
        Public Property FormaDePagoP As String
        Public Property MonedaP As String
        Public Property Monto As Decimal
        Public Property Documentos As New List(Of CLS_DoctoRelacionado)
        Public Property Impuestos As New List(Of CLS_Impuestos)
    End Class

    ''' <summary>
    ''' A document the payment settles; OperacionId is the payment.
    ''' </summary>
    Public Class CLS_DoctoRelacionado
        Public Property OperacionId As Integer
        Public Property IdDocumento As String
        Public Property NumParcialidad As Integer
        Public Property ImpSaldoAnt As Decimal
        Public Property ImpPagado As Decimal
        Public Property ImpSaldoInsoluto As Decimal
    End Class

    ''' <summary>
    ''' The taxes of a payment; OperacionId is the payment.
    ''' </summary>
    Public Class CLS_Impuestos
        Public Property OperacionId As Integer
        Public Property Retenciones As New List(Of CLS_Retencion)
        Public Property Traslados As New List(Of CLS_Traslado)
    End Class

    Public Class CLS_Retencion
        Public Property OperacionId As Integer
        Public Property Impuesto As String
        Public Property Importe As Decimal
    End Class

    Public Class CLS_Traslado
        Public Property OperacionId As Integer
        Public Property Impuesto As String
        Public Property TipoFactor As String
        Public Property TasaOCuota As Decimal
        Public Property Importe As Decimal
    End Class

End Namespace
