Imports System.Xml.Serialization

Namespace EntityObjects.cfdv2_2

    ''' <summary>
    ''' A CFD 2.2 (SAT schema cfdv22.xsd), with the parts the import reads; other nodes are ignored.
    ''' </summary>
    <XmlRoot("Comprobante", [Namespace]:="http://www.sat.gob.mx/cfd/2")>
    Public Class Comprobante

        <XmlAttribute> Public Property version As String
        <XmlArray("Conceptos"), XmlArrayItem("Concepto")> Public Property Conceptos As New List(Of cfdv3_2.ComprobanteConcepto)
        Public Property Impuestos As New cfdv3_2.ComprobanteImpuestos

        Public Shared Function LoadFromFile(FileName As String) As Comprobante
            Using Reader = IO.File.OpenRead(FileName)
                Return CType(New XmlSerializer(GetType(Comprobante)).Deserialize(Reader), Comprobante)
            End Using
        End Function

    End Class

End Namespace
