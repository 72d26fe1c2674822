Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace BusinessLayer

    ''' <summary>
    ''' The voucher data of the stored CFDI.
    ''' </summary>
    Public Class CLS_gComprobanteBAL

        Public m_gComprobanteDAL As New CLS_gComprobanteDAL

        Public Property ConnectionString As String
            Get
                Return m_gComprobanteDAL.ConnectionString
            End Get
            Set(value As String)
                m_gComprobanteDAL.ConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' Stores the voucher (a new one when its Id is 0); returns its Id.
        ''' </summary>
        Public Function Save(Info As CLS_gComprobanteInfo) As Integer
            If Info Is Nothing Then Throw New Exception($"{Me.GetType().Name}.Save: Sin datos en la entidad")
            If Info.Id = 0 Then Return m_gComprobanteDAL.Insert(Info)
            m_gComprobanteDAL.Update(Info)
            Return Info.Id
        End Function

        Public Function GetEntityObject(Id As Integer) As CLS_gComprobanteInfo
            Return m_gComprobanteDAL.GetEntityObject(Id)
        End Function

    End Class

End Namespace
