' A caller's part: builds a one-concept invoice with 16% IVA, seals it with the CSD given and writes it.
Module Program
    ''' <summary>
    ''' Any argument count other than four prints the usage line and returns 64 before a handle is
    ''' created, so nothing needs freeing on that path.
    ''' </summary>
    Function Main(args As String()) As Integer
        If args.Length <> 4 Then
            Console.Error.WriteLine("usage: dotnet run --project example -- CSD.cer CSD.key PASSWORD out.xml")
            Return 64
        End If
        ' Formats with two decimals and a dot in every culture, so 1000D becomes "1000.00" and
        ' 160D becomes "160.00".
        Dim money = Function(amount As Decimal) amount.ToString("0.00", CultureInfo.InvariantCulture)
        ' With these values, iva is 1000 × 0.16 = 160, so the total passed on the next call is
        ' "1160.00".
        Dim subTotal = 1000D, iva = subTotal * 0.16D
        Dim fecha = DateTime.Now.ToString("yyyy-MM-dd'T'HH:mm:ss", CultureInfo.InvariantCulture)

        Dim h = VXML_New("4.0")
        VXML_SetComprobanteInfo_cfdi40(h, "A", "1", fecha, "01", Nothing, money(subTotal), Nothing, "MXN", Nothing, money(subTotal + iva), "I", "PUE", "64000", Nothing, "01")
        VXML_SetEmisorInfo_cfdi40(h, "EKU9003173C9", "ESCUELA KEMPER URGATE", "601", Nothing)
        VXML_SetReceptorInfo_cfdi40(h, "XAXX010101000", "PUBLICO EN GENERAL", Nothing, Nothing, "S01", "64000", "616")
        VXML_AddConcepto_cfdi40(h, "84111506", Nothing, "1", "E48", "Servicio", "Servicio de facturación", money(subTotal), money(subTotal), Nothing, "02")
        ' The tax for the single concept has base "1000.00" and importe "160.00". These match the
        ' totals set on the next two calls.
        VXML_AddConceptoTraslado_cfdi40(h, money(subTotal), "002", "Tasa", "0.160000", money(iva))
        VXML_SetImpuestosInfo_cfdi40(h, money(iva), Nothing)
        VXML_AddTraslado_cfdi40(h, "002", "Tasa", "0.160000", money(iva), money(subTotal))

        ' The arguments go through in order as certificate file, key file, key password and output
        ' path. A result of 0 means the document was sealed and written.
        Dim result = VXML_ProcesaDocumento(h, args(0), args(1), args(2), args(3))
        Console.WriteLine("Result: " & result)
        If result = 0 Then
            ' The value codes follow the tests: code 3 gives the certificate number, code 2 the
            ' Sello and code 0 the message when processing fails.
            Console.WriteLine("NoCertificado: " & Marshal.PtrToStringUni(VXML_GetValue(h, 3)))
            Console.WriteLine("Sello: " & Marshal.PtrToStringUni(VXML_GetValue(h, 2)))
        Else
            Console.WriteLine("Message: " & Marshal.PtrToStringUni(VXML_GetValue(h, 0)))
        End If
        ' Both strings are read before the handle is freed.
        VXML_Free(h)
        Return result
    End Function
End Module
