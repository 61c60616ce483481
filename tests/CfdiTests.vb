''' <summary>
''' Seals one invoice and checks the written XML, and checks that a failed seal only leaves a log
''' entry. OpenInvoice starts from Fixture.Open without an Emisor and adds the nodes out of schema
''' order. SealsAnInvoiceWithItsValuesInTheirPlaces then checks element order, attribute placement,
''' the cadena and the Sello, and verifies the signature with the certificate's public key.
''' AWrongPasswordWritesNoFileAndLogsTheResult uses a log-enabled handle and a wrong key password,
''' then checks the result code, the message, that no output file exists and the single
''' tab-separated log line.
''' </summary>
Public Class CfdiTests
    ''' <summary>An invoice whose Emisor comes after its Conceptos.</summary>
    Private Shared Function OpenInvoice(Optional log As String = Nothing) As IntPtr
        ' The Emisor is left out here and set after the Conceptos, so the element-order assertion
        ' shows that the written order does not depend on call order.
        Dim h = Open("I", log, emisor:=False)
        VXML_SetInformacionGlobal_cfdi40(h, "01", "12", "2026")
        ' Only the non-empty UUIDs appear in the output. The "" and Nothing arguments leave no
        ' element, so the test expects U1, U2 and then U3 from the next call.
        VXML_AddCfdiRelacionados_cfdi40(h, "04", "U1", "", "U2", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        VXML_AddCfdiRelacionado_cfdi40(h, "U3")
        VXML_AddConcepto_cfdi40(h, "01010101", "", "1", "H87", "Pieza", "Producto A", "100.00", "100.00", "", "02")
        ' Each traslado call follows its concepto, and the per-concepto importes 16.00 and 32.00
        ' come back in that order.
        VXML_AddConceptoTraslado_cfdi40(h, "100.00", "002", "Tasa", "0.160000", "16.00")
        VXML_AddConcepto_cfdi40(h, "01010101", "B-2", "2", "H87", "Pieza", "Producto B", "100.00", "200.00", "", "02")
        VXML_AddConceptoTraslado_cfdi40(h, "200.00", "002", "Tasa", "0.160000", "32.00")
        VXML_SetEmisorInfo_cfdi40(h, "EKU9003173C9", "ESCUELA KEMPER URGATE", "601", "")
        ' Global totals: 16.00 + 32.00 = 48.00 in tax over a base of 100.00 + 200.00 = 300.00.
        VXML_SetImpuestosInfo_cfdi40(h, "48.00", "")
        VXML_AddTraslado_cfdi40(h, "002", "Tasa", "0.160000", "48.00", "300.00")
        Return h
    End Function

    <Fact>
    Public Sub SealsAnInvoiceWithItsValuesInTheirPlaces()
        Dim h = OpenInvoice()
        Dim x = Sealed(h)

        Assert.Equal({"InformacionGlobal", "CfdiRelacionados", "Emisor", "Receptor", "Conceptos", "Impuestos"}, x.Elements().Select(Function(e) e.Name.LocalName))
        Assert.Equal({"4.0", "01", "PUE", Serial}, {x.@Version, x.@FormaPago, x.@MetodoPago, x.@NoCertificado})
        Assert.Equal({"2026", "04", "EKU9003173C9", "S01", "48.00", Nothing, Nothing}, {x.<cfdi:InformacionGlobal>.@Año, x.<cfdi:CfdiRelacionados>.@TipoRelacion, x.<cfdi:Emisor>.@Rfc, x.<cfdi:Receptor>.@UsoCFDI, x.<cfdi:Impuestos>.@TotalImpuestosTrasladados, x.@Descuento, x.@Confirmacion})
        Assert.Equal({"U1", "U2", "U3"}, x.<cfdi:CfdiRelacionados>.<cfdi:CfdiRelacionado>.Select(Function(e) e.@UUID))
        Assert.Equal({"16.00", "32.00"}, x.<cfdi:Conceptos>.<cfdi:Concepto>.Select(Function(e) e.<cfdi:Impuestos>.<cfdi:Traslados>.<cfdi:Traslado>.Single().@Importe))
        Dim traslado = x.<cfdi:Impuestos>.<cfdi:Traslados>.<cfdi:Traslado>.Single()
        ' The arguments were given as impuesto, tipo, tasa, importe and base, but the written
        ' attributes start with Base "300.00".
        Assert.Equal({"300.00", "002", "Tasa", "0.160000", "48.00"}, traslado.Attributes().Select(Function(a) a.Value))

        Dim cadena = Value(h, 1)
        ' The cadena from code 1 must equal the one rebuilt from the file's unqualified
        ' attributes, which leaves out Sello and Certificado.
        Assert.Equal(CadenaOf(x), cadena)
        Assert.Equal(x.@Sello, Value(h, 2))
        Assert.Equal(Serial, Value(h, 3))
        Using publicKey = X509CertificateLoader.LoadCertificateFromFile(Cer).GetRSAPublicKey()
            ' The Sello is an RSA PKCS#1 SHA-256 signature over the UTF-8 bytes of the cadena,
            ' checked against the certificate Fixture wrote.
            Assert.True(publicKey.VerifyData(Encoding.UTF8.GetBytes(cadena), Convert.FromBase64String(x.@Sello), HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1))
        End Using
        VXML_Free(h)
    End Sub

    <Fact>
    Public Sub AWrongPasswordWritesNoFileAndLogsTheResult()
        Dim log = NewFile() & ".log", file = NewFile()
        Dim h = OpenInvoice(log)
        ' These two values reappear as the second and third log fields.
        VXML_SetUserInfo(h, "facturacion", "srv01")

        ' A wrong key password gives result 2.
        Assert.Equal(2, VXML_ProcesaDocumento(h, Cer, Key, "wrong", file))
        Dim message = Value(h, 0)
        Assert.False(String.IsNullOrEmpty(message))
        Assert.False(IO.File.Exists(file))
        ' Exactly one log line is expected. The first field is not checked, and the rest are user,
        ' host, target file, result code and message.
        Dim fields = Assert.Single(IO.File.ReadAllLines(log)).Split(vbTab)
        Assert.Equal({"facturacion", "srv01", file, "2", message}, fields.Skip(1))
        VXML_Free(h)
    End Sub
End Class
