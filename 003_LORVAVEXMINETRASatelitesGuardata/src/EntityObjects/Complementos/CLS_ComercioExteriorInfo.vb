Namespace EntityObjects.Complementos

    ''' <summary>
    ''' The foreign trade complement of a CFDI (cce11:ComercioExterior); OperacionId is its master row.
    ''' </summary>
    Public Class CLS_ComercioExteriorInfo
        Public Property OperacionId As Integer
        Public Property TipoOperacion As String
        Public Property ClaveDePedimento As String
        Public Property Incoterm As String
        Public Property TipoCambioUSD As Decimal
        Public Property TotalUSD As Decimal
        Public Property Mercancias As New List(Of CLS_Mercancia)
    End Class

    ''' <summary>
    ''' A good of the complement; OperacionId is its complement row.
    ''' </summary>
    Public Class CLS_Mercancia
        Public Property OperacionId As Integer
        Public Property NoIdentificacion As String
        Public Property FraccionArancelaria As String
        Public Property CantidadAduana As Decimal
        Public Property ValorDolares As Decimal
        Public Property DescripcionesEspecificas As New List(Of CLS_DescripcionEspecifica)
    End Class

    ''' <summary>
    ''' The specific description of a good; OperacionId is its good.
    ''' </summary>
    Public Class CLS_DescripcionEspecifica
        Public Property OperacionId As Integer
        Public Property Marca As String
        Public Property Modelo As String
        Public Property NumeroSerie As String
    End Class

End Namespace
