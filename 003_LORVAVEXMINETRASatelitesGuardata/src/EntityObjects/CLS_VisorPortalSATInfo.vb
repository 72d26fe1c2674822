Namespace EntityObjects

    ''' <summary>
    ''' One month of the SAT portal's income viewer (book VisorIngresoPortalSAT); Id is its NUM_DOC.
    ''' </summary>
    Public Class CLS_VisorPortalSATInfo

        ''' <summary>
        ''' Id, Ejercicio and the two counts below are Integer, and Periodo is text rather than a
        ''' number, so a month is named by whatever string the book holds next to the numeric
        ''' Ejercicio.
        ''' </summary>
        Public Property Id As Integer
        Public Property Ejercicio As Integer
        Public Property Periodo As String
        Public Property Vigentes As Integer
        Public Property Cancelados As Integer
        ''' <summary>
        ''' Every amount from here on is Double, unlike the Decimal amounts of the payment entities,
        ''' so sums of them can carry binary rounding.
        ''' </summary>
        Public Property Total As Double
        Public Property Subtotal As Double
        Public Property Descuento As Double
        Public Property RetenidoISR As Double
        Public Property RetenidoIVA As Double
        Public Property RetenidoIEPS As Double
        Public Property RetenidoTotal As Double
        Public Property TrasladadoIVA As Double
        Public Property TrasladadoIEPS As Double
        Public Property TrasladadoTotal As Double

    End Class

End Namespace
