''' <summary>
''' What the tests share: a test CSD pair made once in a temporary folder, the opening of a document
''' with its Comprobante, Receptor and Emisor, and its sealing into a new file there.
''' </summary>
Public Module Fixture
    Public Const Password As String = "12345678a"
    Public Const Serial As String = "30001000000500003416"
    Public ReadOnly Folder As String = Directory.CreateTempSubdirectory("vxml").FullName
    Public ReadOnly Cer As String = Path.Combine(Folder, "CSD.cer")
    Public ReadOnly Key As String = MakeCsd(Path.Combine(Folder, "CSD.key"))

    Private Function MakeCsd(keyFile As String) As String
        Using rsa As RSA = RSA.Create(2048)
            Dim name As New X500DistinguishedName("CN=CSD de prueba")
            Dim request As New CertificateRequest(name, rsa, HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1)
            Dim cert = request.Create(name, X509SignatureGenerator.CreateForRSA(rsa, RSASignaturePadding.Pkcs1), DateTimeOffset.Now.AddDays(-1), DateTimeOffset.Now.AddYears(1), Encoding.ASCII.GetBytes(Serial))
            File.WriteAllBytes(Cer, cert.RawData)
            File.WriteAllBytes(keyFile, rsa.ExportEncryptedPkcs8PrivateKey(Password, New PbeParameters(PbeEncryptionAlgorithm.Aes256Cbc, HashAlgorithmName.SHA256, 10000)))
        End Using
        Return keyFile
    End Function

    Public Function Open(tipo As String, Optional log As String = Nothing, Optional emisor As Boolean = True) As IntPtr
        Dim h = If(log Is Nothing, VXML_New("4.0"), VXML_NewWithLog("4.0", log))
        VXML_SetComprobanteInfo_cfdi40(h, "A", "1", "2026-12-15T10:00:00", "01", "", "300.00", "", "MXN", Nothing, "348.00", tipo, "PUE", "64000", Nothing, "01")
        VXML_SetReceptorInfo_cfdi40(h, "XAXX010101000", "PUBLICO EN GENERAL", "", "", "S01", "64000", "616")
        If emisor Then VXML_SetEmisorInfo_cfdi40(h, "EKU9003173C9", "ESCUELA KEMPER URGATE", "601", "")
        Return h
    End Function

    Public Function NewFile() As String
        Return Path.Combine(Folder, Guid.NewGuid().ToString() & ".xml")
    End Function

    ''' <summary>Seals the document into a new file and reads it back.</summary>
    Public Function Sealed(h As IntPtr) As XElement
        Dim file = NewFile()
        Assert.Equal(0, VXML_ProcesaDocumento(h, Cer, Key, Password, file))
        Return XDocument.Load(file).Root
    End Function

    ''' <summary>The cadena original that the design asks for, taken from the written document.</summary>
    Public Function CadenaOf(root As XElement) As String
        Dim values = From a In root.DescendantsAndSelf().Attributes()
                     Where a.Name.NamespaceName = "" AndAlso a.Name <> "Sello" AndAlso a.Name <> "Certificado"
                     Select a.Value
        Return "||" & String.Join("|", values) & "||"
    End Function

    Public Function Value(h As IntPtr, code As Integer) As String
        Return Marshal.PtrToStringUni(VXML_GetValue(h, code))
    End Function
End Module
