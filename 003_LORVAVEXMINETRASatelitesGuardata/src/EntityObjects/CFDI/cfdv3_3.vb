Imports System.Xml
Imports System.Xml.Serialization

Namespace EntityObjects.cfdv3_3

    ''' <summary>
    ''' A CFDI 3.3 (SAT schema cfdv33.xsd), with the parts the import reads; other nodes are ignored.
    ''' </summary>
    <XmlRoot("Comprobante", [Namespace]:="http://www.sat.gob.mx/cfd/3")>
    Public Class Comprobante

        <XmlAttribute> Public Property Version As String
        <XmlAttribute> Public Property Descuento As Decimal
        ''' <summary>
        ''' The attribute text must match a member name exactly, otherwise deserialization throws. A
        ''' missing attribute leaves I, the first member.
        ''' </summary>
        <XmlAttribute> Public Property TipoDeComprobante As c_TipoDeComprobante
        <XmlAttribute> Public Property LugarExpedicion As String
        ''' <summary>
        ''' The initialisers keep these nodes from being Nothing when the XML lacks them.
        ''' </summary>
        <XmlArray("Conceptos"), XmlArrayItem("Concepto")> Public Property Conceptos As New List(Of ComprobanteConcepto)
        Public Property Impuestos As New ComprobanteImpuestos
        Public Property Complemento As New Complemento

        ''' <summary>
        ''' The file is opened read-only and closed by Using even if deserialization throws.
        ''' </summary>
        Public Shared Function LoadFromFile(FileName As String) As Comprobante
            Using Reader = IO.File.OpenRead(FileName)
                Return CType(New XmlSerializer(GetType(Comprobante)).Deserialize(Reader), Comprobante)
            End Using
        End Function

    End Class

    Public Enum c_TipoDeComprobante
        I
        E
        T
        N
        P
    End Enum

    Public Class ComprobanteConcepto
        <XmlAttribute> Public Property Descripcion As String
        ''' <summary>
        ''' A concept's own discount reads as 0 when the attribute is missing.
        ''' </summary>
        <XmlAttribute> Public Property Descuento As Decimal
    End Class

    Public Class ComprobanteImpuestos
        ''' <summary>
        ''' Retenciones and Traslados hold the same item type, so a withholding and a transfer are
        ''' read alike.
        ''' </summary>
        <XmlArray("Retenciones"), XmlArrayItem("Retencion")> Public Property Retenciones As New List(Of ComprobanteImpuesto)
        <XmlArray("Traslados"), XmlArrayItem("Traslado")> Public Property Traslados As New List(Of ComprobanteImpuesto)
    End Class

    Public Class ComprobanteImpuesto
        <XmlAttribute> Public Property Impuesto As String
        <XmlAttribute> Public Property Importe As Decimal
    End Class

    ''' <summary>
    ''' The complements (timbre, local taxes, payroll, payments...), as XML.
    ''' </summary>
    Public Class Complemento
        ''' <summary>
        ''' Each child element is kept whole as an XmlElement, whatever its namespace, so callers
        ''' find and parse the complement they need themselves.
        ''' </summary>
        <XmlAnyElement> Public Property Any As New List(Of XmlElement)
    End Class

End Namespace
