''' <summary>
''' Builds one document per complement type: payroll ("N"), payment ("P") and transport ("T"). Each
''' starts from Fixture.Open and is filled through a Set call for the complement, followed by Add
''' calls. An Add call attaches to the most recently added parent node, such as the last Percepcion,
''' Pago, DoctoRelacionado or Mercancia. Each test seals the document through Sealed and reads the
''' complement back under cfdi:Complemento. Blank arguments leave no attribute or child, and some
''' arguments come out on child elements rather than on the node being set.
''' </summary>
Public Class ComplementTests
    <Fact>
    Public Sub BuildsAPayrollCfdi()
        Dim h = Open("N")
        ' Version "1.2" is not passed but is written by the call. The second-to-last amount,
        ' "500.00", is read back as TotalDeducciones.
        VXML_SetNomina12(h, "O", "2026-12-15", "2026-12-01", "2026-12-15", "15", "5500.00", "500.00", "100.00")
        ' Only the registro patronal and "IP" are given. "IP" lands on an EntidadSNCF child, not
        ' on the Emisor itself.
        VXML_Nomina12SetEmisor(h, "", "B5510768108", "", "IP", "")
        ' "P310W" is written as Antigüedad, and the last argument "JAL" as ClaveEntFed.
        VXML_Nomina12SetReceptor(h, "XEXX010101HNEXXXA4", "000000", "2020-01-01", "P310W", "01", "No", "01", "02", "120", "", "", "1", "04", "", "", "300.00", "320.00", "JAL")
        ' The last two amounts, 5000.00 and 500.00, add up to the 5500.00 read back as
        ' TotalSueldos. They also equal the amounts of the two Percepcion calls below.
        VXML_Nomina12SetPercepciones(h, "5500.00", "", "", "5000.00", "500.00")
        ' With all overtime arguments blank, this Percepcion gets no child element.
        VXML_Nomina12AddPercepcion(h, "001", "P001", "Sueldo", "5000.00", "0.00", "", "", "", "", "", "")
        ' The four overtime values become one HorasExtra child, with attributes in the order given
        ' here.
        VXML_Nomina12AddPercepcion(h, "019", "P019", "Horas extra", "0.00", "500.00", "2", "Dobles", "4", "500.00", "", "")
        VXML_Nomina12SetDeducciones(h, "", "500.00")
        VXML_Nomina12AddDeduccion(h, "002", "D002", "ISR", "500.00")
        ' The 100.00 subsidy is written as SubsidioCausado on a SubsidioAlEmpleo child of the
        ' OtroPago.
        VXML_Nomina12AddOtroPago(h, "002", "O002", "Subsidio", "100.00", "100.00", "", "", "")
        Dim x = Sealed(h)

        Dim nomina = x.<cfdi:Complemento>.<nomina12:Nomina>.Single()
        Assert.Equal({"1.2", "O", "500.00"}, {nomina.@Version, nomina.@TipoNomina, nomina.@TotalDeducciones})
        Assert.Equal("B5510768108", nomina.<nomina12:Emisor>.@RegistroPatronal)
        Assert.Equal("IP", nomina.<nomina12:Emisor>.<nomina12:EntidadSNCF>.@OrigenRecurso)
        Assert.Equal({"P310W", "JAL"}, {nomina.<nomina12:Receptor>.@Antigüedad, nomina.<nomina12:Receptor>.@ClaveEntFed})
        Assert.Equal("5500.00", nomina.<nomina12:Percepciones>.@TotalSueldos)
        Dim percepciones = nomina.<nomina12:Percepciones>.<nomina12:Percepcion>
        Assert.Equal({"P001", "P019"}, percepciones.Select(Function(e) e.@Clave))
        Assert.Empty(percepciones(0).Elements())
        Assert.Equal({"2", "Dobles", "4", "500.00"}, percepciones(1).<nomina12:HorasExtra>.Attributes().Select(Function(a) a.Value))
        Assert.Equal("500.00", nomina.<nomina12:Deducciones>.@TotalImpuestosRetenidos)
        Assert.Equal("ISR", nomina.<nomina12:Deducciones>.<nomina12:Deduccion>.@Concepto)
        Assert.Equal("100.00", nomina.<nomina12:OtrosPagos>.<nomina12:OtroPago>.<nomina12:SubsidioAlEmpleo>.@SubsidioCausado)
        ' The cadena also covers the complement's attributes, because they are unqualified like
        ' those of the Comprobante.
        Assert.Equal(CadenaOf(x), Value(h, 1))
        VXML_Free(h)
    End Sub

    <Fact>
    Public Sub BuildsAPaymentReceipt()
        Dim h = Open("P")
        ' TotalRetencionesIVA is "20.00". MontoTotalPagos is "332.00", the sum of the two Pago
        ' amounts, 100.00 + 232.00.
        VXML_SetPagos20(h, "20.00", "", "", "200.00", "32.00", "", "", "", "", "", "332.00")
        ' This Pago gets nothing else, so it must be written with no children.
        VXML_Pagos20AddPago(h, "2026-12-01T12:00:00", "03", "MXN", "", "100.00", "", "", "", "", "", "", "", "", "", "")
        ' The second Pago becomes current, and all later DoctoRelacionado and ImpuestosP calls
        ' attach to it.
        VXML_Pagos20AddPago(h, "2026-12-10T12:00:00", "03", "MXN", "1", "232.00", "OP-2", "", "", "", "", "", "", "", "", "")
        VXML_Pagos20AddPagoDoctoRelacionado(h, "D1", "A", "1", "MXN", "", "1", "10.00", "10.00", "0.00", "01")
        VXML_Pagos20AddPagoDoctoRelacionado(h, "D2", "A", "2", "MXN", "", "1", "232.00", "232.00", "0.00", "02")
        ' This tax goes to the latest DoctoRelacionado, D2: 200.00 × 0.16 = 32.00. D1 stays
        ' without children.
        VXML_Pagos20AddPagoDoctoRelacionadoTrasladoDR(h, "200.00", "002", "Tasa", "0.160000", "32.00")
        ' Retention on D2: 200.00 × 0.10 = 20.00.
        VXML_Pagos20AddPagoDoctoRelacionadoRetencionDR(h, "200.00", "001", "Tasa", "0.100000", "20.00")
        ' The payment-level taxes attach to the current Pago, not to a DoctoRelacionado.
        VXML_Pagos20AddPagoImpuestosPTrasladoP(h, "200.00", "002", "Tasa", "0.160000", "32.00")
        VXML_Pagos20AddPagoImpuestosPRetencionP(h, "001", "20.00")
        Dim pagos = Sealed(h).<cfdi:Complemento>.<pago20:Pagos>.Single()
        ' The handle can be freed here because the assertions only read the loaded XElement.
        VXML_Free(h)

        Assert.Equal({"2.0", "20.00", "332.00"}, {pagos.@Version, pagos.<pago20:Totales>.@TotalRetencionesIVA, pagos.<pago20:Totales>.@MontoTotalPagos})
        Dim pago = pagos.<pago20:Pago>
        Assert.Equal({"100.00", "232.00"}, pago.Select(Function(e) e.@Monto))
        Assert.Empty(pago(0).Elements())
        Dim doctos = pago(1).<pago20:DoctoRelacionado>
        Assert.Equal({"D1", "D2"}, doctos.Select(Function(e) e.@IdDocumento))
        Assert.Equal("MXN", doctos(1).@MonedaDR)
        Assert.Empty(doctos(0).Elements())
        Assert.Equal("32.00", doctos(1).<pago20:ImpuestosDR>.<pago20:TrasladosDR>.<pago20:TrasladoDR>.Single().@ImporteDR)
        Assert.Equal("0.100000", doctos(1).<pago20:ImpuestosDR>.<pago20:RetencionesDR>.<pago20:RetencionDR>.Single().@TasaOCuotaDR)
        Assert.Equal("002", pago(1).<pago20:ImpuestosP>.<pago20:TrasladosP>.<pago20:TrasladoP>.Single().@ImpuestoP)
        Assert.Equal("20.00", pago(1).<pago20:ImpuestosP>.<pago20:RetencionesP>.<pago20:RetencionP>.Single().@ImporteP)
    End Sub

    <Fact>
    Public Sub BuildsACartaPorte()
        Dim h = Open("T")
        ' "100" is read back as TotalDistRec.
        VXML_SetCartaPorte31(h, "CCC1", "No", "", "", "", "100", "", "", "")
        ' The street, number and postal code arguments go into a Domicilio child, so the Ubicacion
        ' itself has no Calle attribute.
        VXML_CartaPorte31AddUbicacion(h, "Origen", "OR000001", "EKU9003173C9", "", "", "", "", "", "", "2026-12-15T08:00:00", "", "", "Uno", "10", "", "", "", "", "", "NLE", "MEX", "64000")
        ' 150.0 kg is the sum of the two PesoEnKg values, 50.0 + 100.0, and "2" matches the two
        ' Mercancia calls.
        VXML_CartaPorte31SetMercancias(h, "150.0", "KGM", "", "2", "", "")
        VXML_CartaPorte31AddMercancia(h, "10101500", "", "Cajas", "1", "H87", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "50.0", "", "", "", "", "", "")
        ' The last argument, "Nueva", is written as DescripcionMateria.
        VXML_CartaPorte31AddMercancia(h, "10101500", "", "Tarimas", "2", "H87", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "100.0", "", "", "", "", "", "Nueva")
        ' CantidadTransporta attaches to the latest Mercancia, the second one, so the first stays
        ' without children.
        VXML_CartaPorte31AddMercanciaCantidadTransporta(h, "2", "OR000001", "DE000002", "")
        ' One call yields Autotransporte with IdentificacionVehicular, Seguros and a single
        ' Remolque whose Placa is "REM01".
        VXML_CartaPorte31SetMercanciasAutotransporte(h, "TPAF01", "N1", "VL", "2.0", "ABC123", "2020", "Seguros", "P1", "", "", "", "", "", "", "", "CTR002", "REM01")
        ' The address arguments go into a Domicilio child, and "PT01" into a PartesTransporte
        ' child, leaving no Calle on TiposFigura.
        VXML_CartaPorte31AddFiguraTransporteTiposFigura(h, "01", "EKU9003173C9", "LIC01", "Juan", "", "", "PT01", "Dos", "20", "", "", "", "", "", "JAL", "MEX", "44100")
        Dim cp = Sealed(h).<cfdi:Complemento>.<cartaporte31:CartaPorte>.Single()
        VXML_Free(h)

        Assert.Equal({"3.1", "100"}, {cp.@Version, cp.@TotalDistRec})
        Dim ubicacion = cp.<cartaporte31:Ubicaciones>.<cartaporte31:Ubicacion>.Single()
        Assert.Equal({"OR000001", Nothing, "Uno", "64000"}, {ubicacion.@IDUbicacion, ubicacion.@Calle, ubicacion.<cartaporte31:Domicilio>.@Calle, ubicacion.<cartaporte31:Domicilio>.@CodigoPostal})
        Dim mercancias = cp.<cartaporte31:Mercancias>.Single()
        Assert.Equal("KGM", mercancias.@UnidadPeso)
        Dim mercancia = mercancias.<cartaporte31:Mercancia>
        Assert.Equal({"50.0", "100.0"}, mercancia.Select(Function(e) e.@PesoEnKg))
        Assert.Equal("Nueva", mercancia(1).@DescripcionMateria)
        Assert.Empty(mercancia(0).Elements())
        Assert.Equal("DE000002", mercancia(1).<cartaporte31:CantidadTransporta>.@IDDestino)
        Dim autotransporte = mercancias.<cartaporte31:Autotransporte>
        Assert.Equal({"TPAF01", "ABC123", "P1"}, {autotransporte.@PermSCT, autotransporte.<cartaporte31:IdentificacionVehicular>.@PlacaVM, autotransporte.<cartaporte31:Seguros>.@PolizaRespCivil})
        Assert.Equal("REM01", autotransporte.<cartaporte31:Remolques>.<cartaporte31:Remolque>.Single().@Placa)
        Dim figura = cp.<cartaporte31:FiguraTransporte>.<cartaporte31:TiposFigura>.Single()
        Assert.Equal({"LIC01", Nothing, "PT01", "Dos", "44100"}, {figura.@NumLicencia, figura.@Calle, figura.<cartaporte31:PartesTransporte>.@ParteTransporte, figura.<cartaporte31:Domicilio>.@Calle, figura.<cartaporte31:Domicilio>.@CodigoPostal})
    End Sub
End Class
