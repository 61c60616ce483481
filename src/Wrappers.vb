' Declares platform-invoke entry points into the native VXML_x86.dll library, which builds an XML
' document behind an opaque handle and then processes it. VXML_New and VXML_NewWithLog return an
' IntPtr handle. Every other declaration takes an IntPtr as its first argument, and VXML_Free
' takes one to release it. Between creation and release, Set and Add calls pass field values, all
' as strings, and VXML_ProcesaDocumento takes csd, key, keypwd and outfile strings and returns an
' Integer. No state is kept on the managed side, so all document state lives behind the handle the
' caller carries between calls.
Imports System.Runtime.InteropServices
''' <summary>
''' Holds only Shared declarations with empty bodies. The runtime binds each one to its export on
''' first call, so a missing DLL or export shows up as DllNotFoundException or
''' EntryPointNotFoundException at that call, not at startup.
''' </summary>
Public Class Wrappers
    ''' <summary>
    ''' Each declaration pairs CharSet.Unicode with an EntryPoint ending in W, so String arguments
    ''' cross as null-terminated UTF-16 pointers and Nothing crosses as a null pointer. The returned
    ''' IntPtr is not wrapped in a SafeHandle, so the caller must pair it with VXML_Free, including
    ''' on exception paths.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_NewW")>
    Public Shared Function VXML_New(ByVal szVersion As String) As IntPtr
    End Function

    ''' <summary>
    ''' Takes the handle as hXml, the same name VXML_ProcesaDocumento and VXML_GetValue use. The
    ''' other calls name it p, but the type and position are the same.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_SetUserInfoW")>
    Public Shared Sub VXML_SetUserInfo(ByVal hXml As IntPtr, ByVal szUser As String, ByVal servidor As String)
    End Sub

    ''' <summary>
    ''' Fixed ten-slot form: the export always receives exactly ten UUID pointers, so a caller with
    ''' fewer values still supplies all ten arguments. VXML_AddCfdiRelacionado_cfdi40 below passes a
    ''' single UUID per call.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_AddCfdiRelacionados_cfdi40W")>
    Public Shared Sub VXML_AddCfdiRelacionados_cfdi40(ByVal p As IntPtr, ByVal TipoRelacion As String, ByVal UUID1 As String, ByVal UUID2 As String, ByVal UUID3 As String, ByVal UUID4 As String, ByVal UUID5 As String, ByVal UUID6 As String, ByVal UUID7 As String, ByVal UUID8 As String, ByVal UUID9 As String, ByVal UUID10 As String)
    End Sub

    ''' <summary>
    ''' Single-UUID counterpart of the ten-slot declaration above.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_AddCfdiRelacionado_cfdi40W")>
    Public Shared Sub VXML_AddCfdiRelacionado_cfdi40(ByVal p As IntPtr, ByVal UUID As String)
    End Sub

    ''' <summary>
    ''' Amounts such as SubTotal, Descuento, TipoCambio and Total are strings, so their formatting
    ''' is set by the caller and forwarded unchanged. For example, 1234.5D.ToString() under a
    ''' comma-decimal culture gives "1234,5", while ToString(CultureInfo.InvariantCulture) gives
    ''' "1234.5".
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_SetComprobanteInfo_cfdi40W")>
    Public Shared Sub VXML_SetComprobanteInfo_cfdi40(ByVal p As IntPtr, ByVal Serie As String, ByVal Folio As String, ByVal Fecha As String, ByVal FormaDePago As String, ByVal CondicionesDePago As String, ByVal SubTotal As String, ByVal Descuento As String, ByVal Moneda As String, ByVal TipoCambio As String, ByVal Total As String, ByVal TipoDeComprobante As String, ByVal MetodoDePago As String, ByVal LugarExpedicion As String, ByVal Confirmacion As String, ByVal Exportacion As String)
    End Sub

    ''' <summary>
    ''' Binding to the export is positional and every argument is a String, so swapping RFC and
    ''' Nombre at a call site compiles and marshals without any error.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_SetEmisorInfo_cfdi40W")>
    Public Shared Sub VXML_SetEmisorInfo_cfdi40(ByVal p As IntPtr, ByVal RFC As String, ByVal Nombre As String, ByVal RegimenFiscal As String, ByVal FacAtrAdquirente As String)
    End Sub

    ''' <summary>
    ''' Seven strings after the handle, in the fixed order the export expects.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_SetReceptorInfo_cfdi40W")>
    Public Shared Sub VXML_SetReceptorInfo_cfdi40(ByVal p As IntPtr, ByVal RFC As String, ByVal Nombre As String, ByVal ResidenciaFiscal As String, ByVal NumRegIdTrib As String, ByVal UsoCFDI As String, ByVal DomicilioFiscalReceptor As String, ByVal RegimenFiscalReceptor As String)
    End Sub

    ''' <summary>
    ''' Ten positional strings of the same type, so the compiler cannot catch a misordered call.
    ''' Named arguments (ClaveProdServ:=...) at call sites keep them aligned.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_AddConcepto_cfdi40W")>
    Public Shared Sub VXML_AddConcepto_cfdi40(ByVal p As IntPtr, ByVal ClaveProdServ As String, ByVal NoIdentificacion As String, ByVal Cantidad As String, ByVal ClaveUnidad As String, ByVal Unidad As String, ByVal Descripcion As String, ByVal ValorUnitario As String, ByVal Importe As String, ByVal Descuento As String, ByVal ObjetoImp As String)
    End Sub

    ''' <summary>
    ''' Argument order here is Base, Impuesto, Tipofactor, TasaOCuota, Importe.
    ''' VXML_AddTraslado_cfdi40 puts Base last, so code copied between the two call sites must be
    ''' reordered.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_AddConceptoTraslado_cfdi40W")>
    Public Shared Sub VXML_AddConceptoTraslado_cfdi40(ByVal p As IntPtr, ByVal Base As String, ByVal Impuesto As String, ByVal Tipofactor As String, ByVal TasaOCuota As String, ByVal Importe As String)
    End Sub

    ''' <summary>
    ''' Two totals passed as text. Formatting follows the same caller-side rule as the other amount
    ''' strings.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_SetImpuestosInfo_cfdi40W")>
    Public Shared Sub VXML_SetImpuestosInfo_cfdi40(ByVal p As IntPtr, ByVal totalImpuestosTrasladados As String, ByVal totalImpuestosRetenidos As String)
    End Sub

    ''' <summary>
    ''' Base is the last argument here, unlike VXML_AddConceptoTraslado_cfdi40, where it comes
    ''' first.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_AddTraslado_cfdi40W")>
    Public Shared Sub VXML_AddTraslado_cfdi40(ByVal p As IntPtr, ByVal Impuesto As String, ByVal TipoFactor As String, ByVal TasaOCuota As String, ByVal Importe As String, ByVal Base As String)
    End Sub

    ''' <summary>
    ''' Besides VXML_GetValue, this is the only declaration with a return value. The Integer is the
    ''' sole status surfaced at this boundary, and its meaning is defined by the native library. The
    ''' Sub declarations return nothing to managed code.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_ProcesaDocumentoW")>
    Public Shared Function VXML_ProcesaDocumento(ByVal hXml As IntPtr, ByVal csd As String, ByVal key As String, ByVal keypwd As String, ByVal outfile As String) As Integer
    End Function

    ''' <summary>
    ''' CharSet has no effect here because there are no string parameters. The handle is passed by
    ''' value, so the caller's IntPtr still holds the old address afterwards, and clearing it to
    ''' IntPtr.Zero is the caller's job.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_FreeW")>
    Public Shared Sub VXML_Free(ByVal p As IntPtr)
    End Sub

    ''' <summary>
    ''' Seventeen strings after the handle. The last ten (Calle through CodigoPostal) use the same
    ''' order as the trailing address fields of VXML_CartaPorte31AddUbicacion.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_CartaPorte31AddFiguraTransporteTiposFiguraW")>
    Public Shared Sub VXML_CartaPorte31AddFiguraTransporteTiposFigura(ByVal p As IntPtr, ByVal TipoFigura As String, ByVal RFCFigura As String, ByVal NumLicencia As String, ByVal NombreFigura As String, ByVal NumRegIdTribFigura As String, ByVal ResidenciaFiscalFigura As String, ByVal ParteTransporte As String, ByVal Calle As String, ByVal NumeroExterior As String, ByVal NumeroInterior As String, ByVal Colonia As String, ByVal Localidad As String, ByVal Referencia As String, ByVal Municipio As String, ByVal Estado As String, ByVal Pais As String, ByVal CodigoPostal As String)
    End Sub

    ''' <summary>
    ''' The widest declaration: 38 strings after the handle, from BienesTransp to
    ''' DescripcionMateria. With this many same-typed positional arguments, named arguments at call
    ''' sites are the practical way to keep each value in its slot.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_CartaPorte31AddMercanciaW")>
    Public Shared Sub VXML_CartaPorte31AddMercancia(ByVal p As IntPtr, ByVal BienesTransp As String, ByVal ClaveSTCC As String, ByVal Descripcion As String, ByVal Cantidad As String, ByVal ClaveUnidad As String, ByVal Unidad As String, ByVal Dimensiones As String, ByVal MaterialPeligroso As String, ByVal CveMaterialPeligroso As String, ByVal Embalaje As String, ByVal DescripEmbalaje As String, ByVal SectorCOFEPRIS As String, ByVal NombreIngredienteActivo As String, ByVal NomQuimico As String, ByVal DenominacionGenericaProd As String, ByVal DenominacionDistintivaProd As String, ByVal Fabricante As String, ByVal FechaCaducidad As String, ByVal LoteMedicamento As String, ByVal FormaFarmaceutica As String, ByVal CondicionesEspTransp As String, ByVal RegistroSanitarioFolioAutorizacion As String, ByVal PermisoImportacion As String, ByVal FolioImpoVUCEM As String, ByVal NumCAS As String, ByVal RazonSocialEmpImp As String, ByVal NumRegSanPlagCOFEPRIS As String, ByVal DatosFabricante As String, ByVal DatosFormulador As String, ByVal DatosMaquilador As String, ByVal UsoAutorizado As String, ByVal PesoEnKg As String, ByVal ValorMercancia As String, ByVal Moneda As String, ByVal FraccionArancelaria As String, ByVal UUIDComercioExt As String, ByVal TipoMateria As String, ByVal DescripcionMateria As String)
    End Sub

    ''' <summary>
    ''' Four strings after the handle: Cantidad, IDOrigen, IDDestino and CvesTransporte.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_CartaPorte31AddMercanciaCantidadTransportaW")>
    Public Shared Sub VXML_CartaPorte31AddMercanciaCantidadTransporta(ByVal p As IntPtr, ByVal Cantidad As String, ByVal IDOrigen As String, ByVal IDDestino As String, ByVal CvesTransporte As String)
    End Sub

    ''' <summary>
    ''' Twenty-two strings. The first twelve are specific to this call, and the final ten are
    ''' address fields ordered as in VXML_CartaPorte31AddFiguraTransporteTiposFigura.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_CartaPorte31AddUbicacionW")>
    Public Shared Sub VXML_CartaPorte31AddUbicacion(ByVal p As IntPtr, ByVal TipoUbicacion As String, ByVal IDUbicacion As String, ByVal RFCRemitenteDestinatario As String, ByVal NombreRemitenteDestinatario As String, ByVal NumRegIdTrib As String, ByVal ResidenciaFiscal As String, ByVal NumEstacion As String, ByVal NombreEstacion As String, ByVal NavegacionTrafico As String, ByVal FechaHoraSalidaLlegada As String, ByVal TipoEstacion As String, ByVal DistanciaRecorrida As String, ByVal Calle As String, ByVal NumeroExterior As String, ByVal NumeroInterior As String, ByVal Colonia As String, ByVal Localidad As String, ByVal Referencia As String, ByVal Municipio As String, ByVal Estado As String, ByVal Pais As String, ByVal CodigoPostal As String)
    End Sub

    ''' <summary>
    ''' Six strings, including PesoBrutoTotal, PesoNetoTotal and NumTotalMercancias, all passed as
    ''' text.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_CartaPorte31SetMercanciasW")>
    Public Shared Sub VXML_CartaPorte31SetMercancias(ByVal p As IntPtr, ByVal PesoBrutoTotal As String, ByVal UnidadPeso As String, ByVal PesoNetoTotal As String, ByVal NumTotalMercancias As String, ByVal CargoPorTasacion As String, ByVal LogisticaInversaRecoleccionDevolucion As String)
    End Sub

    ''' <summary>
    ''' The signature has exactly two fixed pairs, SubTipoRem1/Placa1 and SubTipoRem2/Placa2. A
    ''' third pair cannot be passed through this declaration.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_CartaPorte31SetMercanciasAutotransporteW")>
    Public Shared Sub VXML_CartaPorte31SetMercanciasAutotransporte(ByVal p As IntPtr, ByVal PermSCT As String, ByVal NumPermisoSCT As String, ByVal ConfigVehicular As String, ByVal PesoBrutoVehicular As String, ByVal PlacaVM As String, ByVal AnioModeloVM As String, ByVal AseguraRespCivil As String, ByVal PolizaRespCivil As String, ByVal AseguraMedAmbiente As String, ByVal PolizaMedAmbiente As String, ByVal AseguraCarga As String, ByVal PolizaCarga As String, ByVal PrimaSeguro As String, ByVal SubTipoRem1 As String, ByVal Placa1 As String, ByVal SubTipoRem2 As String, ByVal Placa2 As String)
    End Sub

    ''' <summary>
    ''' Alternative to VXML_New that also takes cNombreLog. VXML_SetLogFile further down takes a log
    ''' name for a handle that already exists.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_NewWithLogW")>
    Public Shared Function VXML_NewWithLog(ByVal szVersion As String, ByVal cNombreLog As String) As IntPtr
    End Function

    ''' <summary>
    ''' Four strings per call: TipoDeduccion, Clave, Concepto and Importe.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_Nomina12AddDeduccionW")>
    Public Shared Sub VXML_Nomina12AddDeduccion(ByVal p As IntPtr, ByVal TipoDeduccion As String, ByVal Clave As String, ByVal Concepto As String, ByVal Importe As String)
    End Sub

    ''' <summary>
    ''' Eight strings. The parameter called Year is forwarded positionally like the others.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_Nomina12AddOtroPagoW")>
    Public Shared Sub VXML_Nomina12AddOtroPago(ByVal p As IntPtr, ByVal TipoOtroPago As String, ByVal Clave As String, ByVal Concepto As String, ByVal Importe As String, ByVal SubsidioCausado As String, ByVal SaldoAFavor As String, ByVal Year As String, ByVal RemanenteSalFav As String)
    End Sub

    ''' <summary>
    ''' Eleven strings. ImporteGravado and ImporteExento are separate arguments, so each one is
    ''' formatted by the caller.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_Nomina12AddPercepcionW")>
    Public Shared Sub VXML_Nomina12AddPercepcion(ByVal p As IntPtr, ByVal TipoPercepcion As String, ByVal Clave As String, ByVal Concepto As String, ByVal ImporteGravado As String, ByVal ImporteExento As String, ByVal Dias As String, ByVal TipoHoras As String, ByVal HorasExtra As String, ByVal ImportePagado As String, ByVal ValorMercado As String, ByVal PrecioAlOtorgarse As String)
    End Sub

    ''' <summary>
    ''' Two totals passed as text.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_Nomina12SetDeduccionesW")>
    Public Shared Sub VXML_Nomina12SetDeducciones(ByVal p As IntPtr, ByVal TotalOtrasDeducciones As String, ByVal TotalImpuestosRetenidos As String)
    End Sub

    ''' <summary>
    ''' Five strings after the handle.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_Nomina12SetEmisorW")>
    Public Shared Sub VXML_Nomina12SetEmisor(ByVal p As IntPtr, ByVal Curp As String, ByVal RegistroPatronal As String, ByVal RfcPatronOrigen As String, ByVal OrigenRecurso As String, ByVal MontoRecursoPropio As String)
    End Sub

    ''' <summary>
    ''' Five totals passed as text. Managed parameter names do not reach the native side, but
    ''' renaming them breaks any call site that uses named arguments.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_Nomina12SetPercepcionesW")>
    Public Shared Sub VXML_Nomina12SetPercepciones(ByVal p As IntPtr, ByVal TotalSueldos As String, ByVal TotalSeparacionIndeminizacion As String, ByVal TotalJubilacionPensionRetiro As String, ByVal TotalGravado As String, ByVal TotalExento As String)
    End Sub

    ''' <summary>
    ''' Eighteen strings in a fixed order, from Curp through ClaveEntFec.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_Nomina12SetReceptorW")>
    Public Shared Sub VXML_Nomina12SetReceptor(ByVal p As IntPtr, ByVal Curp As String, ByVal NumSeguridadSocial As String, ByVal FechaInicioRelLaboral As String, ByVal Antiguedad As String, ByVal TipoContrato As String, ByVal Sindicalizado As String, ByVal TipoJornada As String, ByVal TipoRegimen As String, ByVal NumEmpleado As String, ByVal Departamento As String, ByVal Puesto As String, ByVal RiesgoPuesto As String, ByVal PeriodicidadPago As String, ByVal Banco As String, ByVal CuentaBancaria As String, ByVal SalarioBaseCotApor As String, ByVal SalarioDiarioIntegrado As String, ByVal ClaveEntFec As String)
    End Sub

    ''' <summary>
    ''' Fifteen strings. The last four are TipoCadPago, CertPago, CadPago and SelloPago.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_Pagos20AddPagoW")>
    Public Shared Sub VXML_Pagos20AddPago(ByVal p As IntPtr, ByVal FechaPago As String, ByVal FormaDePagoP As String, ByVal MonedaP As String, ByVal TipoCambioP As String, ByVal Monto As String, ByVal NumOperacion As String, ByVal RfcEmisorCtaOrd As String, ByVal NomBancoOrdExt As String, ByVal CtaOrdenante As String, ByVal RfcEmisorCtaBen As String, ByVal CtaBeneficiario As String, ByVal TipoCadPago As String, ByVal CertPago As String, ByVal CadPago As String, ByVal SelloPago As String)
    End Sub

    ''' <summary>
    ''' Ten strings, from idDocumento through ObjetoImpDR.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_Pagos20AddPagoDoctoRelacionadoW")>
    Public Shared Sub VXML_Pagos20AddPagoDoctoRelacionado(ByVal p As IntPtr, ByVal idDocumento As String, ByVal Serie As String, ByVal Folio As String, ByVal MonedadDR As String, ByVal EquivalenciaDR As String, ByVal NumParcialidad As String, ByVal ImpSaldoAnt As String, ByVal ImpPagado As String, ByVal ImpSaldoInsoluto As String, ByVal ObjetoImpDR As String)
    End Sub

    ''' <summary>
    ''' Same signature as VXML_Pagos20AddPagoDoctoRelacionadoTrasladoDR below. Calling one in place
    ''' of the other compiles and runs with no type error, so the method name is the only thing that
    ''' tells them apart.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_Pagos20AddPagoDoctoRelacionadoRetencionDRW")>
    Public Shared Sub VXML_Pagos20AddPagoDoctoRelacionadoRetencionDR(ByVal p As IntPtr, ByVal BaseDR As String, ByVal ImpuestoDR As String, ByVal TipoFactorDR As String, ByVal TasaOCuotaDR As String, ByVal ImporteDR As String)
    End Sub

    ''' <summary>
    ''' Same argument order as the RetencionDR declaration: BaseDR, ImpuestoDR, TipoFactorDR,
    ''' TasaOCuotaDR, ImporteDR.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_Pagos20AddPagoDoctoRelacionadoTrasladoDRW")>
    Public Shared Sub VXML_Pagos20AddPagoDoctoRelacionadoTrasladoDR(ByVal p As IntPtr, ByVal BaseDR As String, ByVal ImpuestoDR As String, ByVal TipoFactorDR As String, ByVal TasaOCuotaDR As String, ByVal ImporteDR As String)
    End Sub

    ''' <summary>
    ''' Only two strings, ImpuestoP and ImporteP, with no base, factor or rate arguments.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_Pagos20AddPagoImpuestosPRetencionPW")>
    Public Shared Sub VXML_Pagos20AddPagoImpuestosPRetencionP(ByVal p As IntPtr, ByVal ImpuestoP As String, ByVal ImporteP As String)
    End Sub

    ''' <summary>
    ''' Five strings, with BaseP first, matching the order of the DR declarations above.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_Pagos20AddPagoImpuestosPTrasladoPW")>
    Public Shared Sub VXML_Pagos20AddPagoImpuestosPTrasladoP(ByVal p As IntPtr, ByVal BaseP As String, ByVal ImpuestoP As String, ByVal TipoFactorP As String, ByVal TasaOCuotaP As String, ByVal ImporteP As String)
    End Sub

    ''' <summary>
    ''' Nine strings after the handle, from IdCCP through UbicacionPoloDestino.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_SetCartaPorte31W")>
    Public Shared Sub VXML_SetCartaPorte31(ByVal p As IntPtr, ByVal IdCCP As String, ByVal TranspInternac As String, ByVal EntradaSalidaMerc As String, ByVal PaisOrigenDestino As String, ByVal ViaEntradaSalida As String, ByVal TotalDistRec As String, ByVal RegistroITSMO As String, ByVal UbicacionPoloOrigen As String, ByVal UbicacionPoloDestino As String)
    End Sub

    ''' <summary>
    ''' Three strings: Periodicidad, Meses and Year.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_SetInformacionGlobal_cfdi40W")>
    Public Shared Sub VXML_SetInformacionGlobal_cfdi40(ByVal p As IntPtr, ByVal Periodicidad As String, ByVal Meses As String, ByVal Year As String)
    End Sub

    ''' <summary>
    ''' Takes a log name for an existing handle, in contrast to VXML_NewWithLog, which takes it at
    ''' creation.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_SetLogFileW")>
    Public Shared Sub VXML_SetLogFile(ByVal p As IntPtr, ByVal NombreLog As String)
    End Sub

    ''' <summary>
    ''' Eight strings, including three dates and three totals, all passed as text.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_SetNomina12W")>
    Public Shared Sub VXML_SetNomina12(ByVal p As IntPtr, ByVal TipoNomina As String, ByVal FechaPago As String, ByVal FechaInicialPago As String, ByVal FechaFinalPago As String, ByVal NumDiasPagados As String, ByVal TotalPercepciones As String, ByVal TotalDeduciones As String, ByVal TotalOtrosPagos As String)
    End Sub

    ''' <summary>
    ''' Eleven strings. Base and impuesto totals for each IVA rate are separate arguments, ending
    ''' with MontoTotalPagos.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_SetPagos20W")>
    Public Shared Sub VXML_SetPagos20(ByVal p As IntPtr, ByVal TotalRetencionesIVA As String, ByVal TotalRetencionesISR As String, ByVal TotalRetencionesIEPS As String, ByVal TotalTrasladosBaseIVA16 As String, ByVal TotalTrasladosImpuestoIVA16 As String, ByVal TotalTrasladosBaseIVA8 As String, ByVal TotalTrasladosImpuestoIVA8 As String, ByVal TotalTrasladosBaseIVA0 As String, ByVal TotalTrasladosImpuestoIVA0 As String, ByVal TotalTrasladosBaseIVAExento As String, ByVal MontoTotalPagos As String)
    End Sub

    ''' <summary>
    ''' Returns IntPtr rather than String, so the marshaler neither copies nor frees the native
    ''' buffer. If it were declared As String, the marshaler would free the returned pointer with
    ''' CoTaskMemFree. The caller decodes the pointer with a Marshal method, and value is passed as
    ''' a plain Integer selector.
    ''' </summary>
    <DllImport("VXML_x86.dll", CharSet:=CharSet.Unicode, EntryPoint:="VXML_GetValueW")>
    Public Shared Function VXML_GetValue(ByVal hXml As IntPtr, ByVal value As Integer) As IntPtr
    End Function
End Class
