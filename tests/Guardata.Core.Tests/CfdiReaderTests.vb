Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Public Class CfdiReaderTests
    Inherits TestDatabase

    ''' <summary>
    ''' Builds an empty table whose columns, all String by default, are the names GetXmlFileInfo
    ''' fills. The test reads the returned row by these names.
    ''' </summary>
    Private Shared Function NewFiles() As DataTable
        Dim Files As New DataTable()
        For Each Column In {"FechaFacturacion", "FechaTimbrado", "IsValid", "Origen", "uuid", "Serie", "RFCEmisor", "RFCReceptor", "RazonSocialEmisor", "RazonSocialReceptor",
                            "Subtotal", "FullFileName", "Iva", "Total", "XML", "Folio", "TipoComprobante", "ResultMessage", "FileName", "IdBitacora", "Anio", "Mes",
                            "Moneda", "TipoCambio", "Sucursal", "Version", "FormaDePago", "MetodoDePago", "IdgMaestra"}
            Files.Columns.Add(Column)
        Next
        Return Files
    End Function

    <Fact>
    Public Sub FileDataFollowsTheChosenDateAndRejectsWhatIsNoCfdi()
        Dim Cfdi = Path.Combine(Folder, "egreso.xml")
        ' Dated 31 December 2023 but stamped 1 January 2024, so Anio 2024 and Mes 1 show that the
        ' stamp date is used. The lower-case RFC and UUID come back upper-case, and the 002
        ' transfer gives Iva 1.60.
        File.WriteAllText(Cfdi, "<cfdi:Comprobante xmlns:cfdi=""http://www.sat.gob.mx/cfd/3"" Version=""3.3"" Fecha=""2023-12-31T23:00:00"" SubTotal=""10"" Total=""11.60"" TipoDeComprobante=""E"">" &
                          "<cfdi:Emisor Rfc=""pro010101aa1"" /><cfdi:Receptor Rfc=""EDE010101AB1"" />" &
                          "<cfdi:Impuestos><cfdi:Traslados><cfdi:Traslado Impuesto=""002"" Importe=""1.60"" /></cfdi:Traslados></cfdi:Impuestos>" &
                          "<cfdi:Complemento><tfd:TimbreFiscalDigital xmlns:tfd=""http://www.sat.gob.mx/TimbreFiscalDigital"" UUID=""abc-1"" FechaTimbrado=""2024-01-01T00:10:00"" /></cfdi:Complemento></cfdi:Comprobante>")
        Dim Bitacora As New CLS_BitacoraInfo()
        ' The same Bitacora goes to both calls, so its Message can be checked after each.
        Dim Row = New CLS_IoXMLBAL().GetXmlFileInfo(1, Cfdi, Path.Combine(Folder, "Errores"), NewFiles(), Bitacora)
        Assert.Equal({"ABC-1", "egreso", "PRO010101AA1", "Proveedores", "1.60", "2024", "1", "MXN"},
                     {Row("uuid"), Row("TipoComprobante"), Row("RFCEmisor"), Row("Origen"), Row("Iva"), Row("Anio"), Row("Mes"), Row("Moneda")})
        ' A valid file leaves the Bitacora message empty.
        Assert.Equal("", Bitacora.Message)

        Dim Texto = Path.Combine(Folder, "nota.xml")
        File.WriteAllText(Texto, "<nota>no es un comprobante</nota>")
        ' Well-formed XML that is not a Comprobante is rejected. The message is put both in
        ' ResultMessage and in the Bitacora, and a file of that name is expected in Errores.
        Row = New CLS_IoXMLBAL().GetXmlFileInfo(0, Texto, Path.Combine(Folder, "Errores"), NewFiles(), Bitacora)
        Assert.StartsWith("El archivo nota.xml no es un CFDI válido", CStr(Row("ResultMessage")))
        Assert.Equal(Row("ResultMessage"), Bitacora.Message)
        Assert.True(File.Exists(Path.Combine(Folder, "Errores", "nota.xml")))

        ' Movexml puts the suffix before the extension and moves the file, so nothing is left at
        ' the source path.
        CLS_IoXMLBAL.Movexml(Cfdi, Path.Combine(Folder, "Procesados"), "_202312")
        Assert.True(File.Exists(Path.Combine(Folder, "Procesados", "egreso_202312.xml")))
        Assert.False(File.Exists(Cfdi))
    End Sub

End Class
