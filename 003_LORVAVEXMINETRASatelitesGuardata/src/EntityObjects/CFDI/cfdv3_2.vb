Imports System.Xml.Serialization

Namespace EntityObjects.cfdv3_2

    ''' <summary>
    ''' A CFDI 3.2 (SAT schema cfdv32.xsd), with the parts the import reads; other nodes are ignored.
    ''' </summary>
    <XmlRoot("Comprobante", [Namespace]:="http://www.sat.gob.mx/cfd/3")>
    Public Class Comprobante

        <XmlAttribute> Public Property version As String
        ''' <summary>
        ''' A missing descuento attribute leaves the value at 0.
        ''' </summary>
        <XmlAttribute> Public Property descuento As Decimal
        ''' <summary>
        ''' The initialisers keep these nodes from being Nothing when the XML lacks them, so readers
        ''' can walk them without checks.
        ''' </summary>
        Public Property Receptor As New ComprobanteReceptor
        <XmlArray("Conceptos"), XmlArrayItem("Concepto")> Public Property Conceptos As New List(Of ComprobanteConcepto)
        Public Property Impuestos As New ComprobanteImpuestos
        ''' <summary>
        ''' The 3.3 complement type is reused because both versions use the same cfd/3 namespace.
        ''' </summary>
        Public Property Complemento As New cfdv3_3.Complemento

        ''' <summary>
        ''' The file is opened read-only and closed by Using even if deserialization throws. XML
        ''' that does not fit this root and namespace makes XmlSerializer throw.
        ''' </summary>
        Public Shared Function LoadFromFile(FileName As String) As Comprobante
            Using Reader = IO.File.OpenRead(FileName)
                Return CType(New XmlSerializer(GetType(Comprobante)).Deserialize(Reader), Comprobante)
            End Using
        End Function

    End Class

    Public Class ComprobanteReceptor
        ''' <summary>
        ''' Only the receiver's RFC is read.
        ''' </summary>
        <XmlAttribute> Public Property rfc As String
    End Class

    Public Class ComprobanteConcepto
        <XmlAttribute> Public Property descripcion As String
    End Class

    Public Class ComprobanteImpuestos
        ''' <summary>
        ''' Retenciones and Traslados hold the same item type, so a withholding and a transfer read
        ''' alike.
        ''' </summary>
        <XmlArray("Retenciones"), XmlArrayItem("Retencion")> Public Property Retenciones As New List(Of ComprobanteImpuesto)
        <XmlArray("Traslados"), XmlArrayItem("Traslado")> Public Property Traslados As New List(Of ComprobanteImpuesto)
    End Class

    Public Class ComprobanteImpuesto
        <XmlAttribute> Public Property impuesto As String
        <XmlAttribute> Public Property importe As Decimal
    End Class

End Namespace
