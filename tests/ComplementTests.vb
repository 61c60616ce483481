Public Class ComplementTests
    <Fact>
    Public Sub BuildsAPayrollCfdi()
        Dim h = Open("N")
        Wrappers.VXML_SetNomina12(h, "O", "2026-12-15", "2026-12-01", "2026-12-15", "15", "5500.00", "500.00", "100.00")
        Wrappers.VXML_Nomina12SetEmisor(h, "", "B5510768108", "", "IP", "")
        Wrappers.VXML_Nomina12SetReceptor(h, "XEXX010101HNEXXXA4", "000000", "2020-01-01", "P310W", "01", "No", "01", "02", "120", "", "", "1", "04", "", "", "300.00", "320.00", "JAL")
        Wrappers.VXML_Nomina12SetPercepciones(h, "5500.00", "", "", "5000.00", "500.00")
        Wrappers.VXML_Nomina12AddPercepcion(h, "001", "P001", "Sueldo", "5000.00", "0.00", "", "", "", "", "", "")
        Wrappers.VXML_Nomina12AddPercepcion(h, "019", "P019", "Horas extra", "0.00", "500.00", "2", "Dobles", "4", "500.00", "", "")
        Wrappers.VXML_Nomina12SetDeducciones(h, "", "500.00")
        Wrappers.VXML_Nomina12AddDeduccion(h, "002", "D002", "ISR", "500.00")
        Wrappers.VXML_Nomina12AddOtroPago(h, "002", "O002", "Subsidio", "100.00", "100.00", "", "", "")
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
        Assert.Equal(CadenaOf(x), Value(h, 1))
        Wrappers.VXML_Free(h)
    End Sub
End Class
