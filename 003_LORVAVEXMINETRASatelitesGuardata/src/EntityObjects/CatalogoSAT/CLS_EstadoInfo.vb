Namespace EntityObjects.CatalogoSAT

    ''' <summary>
    ''' A row of the SAT state catalog (c_Estado_ENC); Id is its NUM_DOC.
    ''' </summary>
    Public Class CLS_EstadoInfo

        Public Property Id As Integer
        Public Property C_Estado As String
        Public Property C_Pais As String
        Public Property NombreEstado As String

    End Class

End Namespace
