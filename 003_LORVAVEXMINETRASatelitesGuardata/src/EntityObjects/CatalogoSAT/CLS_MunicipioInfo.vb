Namespace EntityObjects.CatalogoSAT

    ''' <summary>
    ''' A row of the SAT municipality catalog (c_Municipio_ENC); Id is its NUM_DOC.
    ''' </summary>
    Public Class CLS_MunicipioInfo

        Public Property Id As Integer
        Public Property C_Estado As String
        Public Property C_Municipio As String
        Public Property Descripcion As String

    End Class

End Namespace
