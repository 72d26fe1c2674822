Imports System.Globalization
Imports System.Text.RegularExpressions
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace BusinessLayer

    ''' <summary>
    ''' The CFDI master book: stored documents with their XML.
    ''' </summary>
    Public Class CLS_gMaestraBAL

        Public gMaestraDAL As New CLS_gMaestraDAL

        Public Property ConnectionString As String
            Get
                Return gMaestraDAL.ConnectionString
            End Get
            Set(value As String)
                gMaestraDAL.ConnectionString = value
            End Set
        End Property

        Public Function ExistComprobante(Uuid As String) As Boolean
            Return gMaestraDAL.GetEntityObjectByUUID(Uuid) IsNot Nothing
        End Function

        ''' <summary>
        ''' Stores the CFDI (a new one when its ID is 0), taking its XML from the file when it has
        ''' none; returns its ID. The import passes no transaction.
        ''' </summary>
        Public Function Save(Info As CLS_gMaestraInfo, FullFileName As String, Transaction As NetLib.CLS_SqlCommandWithTransaction) As Integer
            Try
                If Info Is Nothing Then Throw New Exception("Sin datos en la entidad")
                If String.IsNullOrEmpty(Info.XML) AndAlso Not String.IsNullOrEmpty(FullFileName) AndAlso IO.File.Exists(FullFileName) Then Info.XML = IO.File.ReadAllText(FullFileName)
                If Info.ID = 0 Then
                    Info.ID = gMaestraDAL.Insert(Info)
                Else
                    gMaestraDAL.Update(Info)
                End If
                Return Info.ID
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function

        Public Function GetEntityObject(Id As Integer) As CLS_gMaestraInfo
            Return gMaestraDAL.GetEntityObject(Id)
        End Function

        ''' <summary>
        ''' The stored XML of the CFDI with that UUID, or Nothing.
        ''' </summary>
        Public Function GetGenericXML(Uuid As String) As String
            Return gMaestraDAL.GetEntityObjectByUUID(Uuid)?.XML
        End Function

        Public Function GetAcuseCancelado(Id As Integer) As String
            Return gMaestraDAL.GetEntityObject(Id)?.AcuseCancelado
        End Function

        ''' <summary>
        ''' The output file name (without extension) of a CFDI: the format with each {Property} of the
        ''' CFDI put in its place, e.g. "{RFCEmisor}_{Serie}{Folio}"; the UUID when there is no format.
        ''' </summary>
        Public Function GetMaestraOutputFileName(Info As CLS_gMaestraInfo, Format As String) As String
            If String.IsNullOrWhiteSpace(Format) Then Return Info.uuid
            Dim Name = Regex.Replace(Format, "\{(\w+)\}", Function(m) Convert.ToString(GetType(CLS_gMaestraInfo).GetProperty(m.Groups(1).Value)?.GetValue(Info), CultureInfo.InvariantCulture))
            Return String.Concat(Name.Split(IO.Path.GetInvalidFileNameChars()))
        End Function

    End Class

End Namespace
