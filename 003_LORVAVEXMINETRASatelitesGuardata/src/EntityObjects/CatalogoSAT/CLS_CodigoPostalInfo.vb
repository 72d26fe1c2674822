Namespace EntityObjects.CatalogoSAT

    ''' <summary>
    ''' A row of the SAT postal-code catalog (c_CodigoPostal_ENC); Id is its NUM_DOC.
    ''' </summary>
    Public Class CLS_CodigoPostalInfo

        Public Property Id As Integer
        Public Property C_CodigoPostal As String
        Public Property C_Estado As String
        Public Property C_Localidad As String
        Public Property C_Municipio As String
        Public Property EstimuloFranjaFronteriza As Boolean

    End Class

End Namespace
