Namespace Entity

    ''' <summary>
    ''' A record of the interface's log (table BitacoraRenviNor); Id 0 is a record not yet saved.
    ''' </summary>
    Public Class CLS_BitacoraRenviNorInfo

        Public Property Id As Integer
        Public Property ClaveEvento As String
        Public Property DescripcionBitacora As String
        Public Property TipoBitacora As Integer
        Public Property Mensaje As String

    End Class

End Namespace
