Namespace EntityObjects.CatalogoSAT

    ''' <summary>
    ''' A row of the SAT locality catalog (c_Localidad_ENC); Id is its NUM_DOC.
    ''' </summary>
    Public Class CLS_LocalidadInfo

        Public Property Id As Integer
        Public Property C_Estado As String
        Public Property C_Localidad As String
        Public Property Descripcion As String

    End Class

End Namespace
