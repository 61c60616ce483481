// Stand-in for VXML_x86.dll, which is not to be had here: builds, seals and writes the CFDI as
// ../shared/vxml-stub.md lays out; no stamping, no server.
#include <openssl/evp.h>
#include <openssl/pem.h>
#include <openssl/x509.h>
#include <ctime>
#include <fstream>
#include <list>
#include <string>
#include <vector>

using S = const char16_t*;
using str = std::u16string;

struct Node {
    str name;
    std::vector<std::pair<str, str>> attrs;
    std::list<Node> kids;
};

// The document is its cfdi:Comprobante.
struct Doc : Node {
    Doc() : Node{u"cfdi:Comprobante"} {}
    str log, user, server;
    str value[4];  // GetValue 0..3: message, cadena original, Sello, NoCertificado
};

static std::vector<str> split(const str& s, char16_t sep) {
    std::vector<str> parts;
    for (size_t a = 0, b; a <= s.size(); a = b + 1) {
        b = s.find(sep, a);
        if (b == str::npos) b = s.size();
        parts.push_back(s.substr(a, b - a));
    }
    return parts;
}

static void set(Node* n, const str& name, S value) {
    if (!value || !*value) return;
    for (auto& a : n->attrs)
        if (a.first == name) { a.second = value; return; }
    n->attrs.emplace_back(name, value);
}

// Walks path from n: each element is the last child of that name, or made when there is none; with
// fresh, the path's last element is always made new. A name without a prefix takes its parent's.
// Then sets the attributes names (space-separated).
static Node* add(Node* n, const str& path, bool fresh, const str& names, std::initializer_list<S> values) {
    auto steps = path.empty() ? std::vector<str>() : split(path, u'/');
    for (size_t i = 0; i < steps.size(); i++) {
        if (steps[i].find(u':') == str::npos) steps[i] = n->name.substr(0, n->name.find(u':') + 1) + steps[i];
        Node* found = nullptr;
        if (!fresh || i + 1 < steps.size())
            for (auto& k : n->kids)
                if (k.name == steps[i]) found = &k;
        n = found ? found : &n->kids.emplace_back(Node{steps[i]});
    }
    auto v = values.begin();
    for (auto& name : split(names, u' ')) set(n, name, *v++);
    return n;
}

static str escape(const str& s) {
    str out;
    for (char16_t c : s)
        out += c == u'&' ? u"&amp;" : c == u'<' ? u"&lt;" : c == u'>' ? u"&gt;" : c == u'"' ? u"&quot;" : str(1, c);
    return out;
}

static void write(const Node& n, str& out) {
    str inner;
    for (auto& k : n.kids) write(k, inner);
    if (n.attrs.empty() && inner.empty()) return;
    out += u"<" + n.name;
    for (auto& a : n.attrs) out += u" " + a.first + u"=\"" + escape(a.second) + u"\"";
    out += inner.empty() ? u"/>" : u">" + inner + u"</" + n.name + u">";
}

static void cadena(const Node& n, str& out) {
    for (auto& a : n.attrs)
        if (a.first.rfind(u"xmlns", 0) && a.first.rfind(u"xsi:", 0) && a.first != u"Sello" && a.first != u"Certificado")
            out += a.second + u"|";
    for (auto& k : n.kids) cadena(k, out);
}

static std::string utf8(const str& s) {
    std::string o;
    for (size_t i = 0; i < s.size(); i++) {
        char32_t c = s[i];
        if (c >= 0xD800 && c < 0xDC00 && i + 1 < s.size()) c = 0x10000 + ((c - 0xD800) << 10) + (s[++i] - 0xDC00);
        if (c < 0x80) o += char(c);
        else if (c < 0x800) o += {char(0xC0 | c >> 6), char(0x80 | (c & 63))};
        else if (c < 0x10000) o += {char(0xE0 | c >> 12), char(0x80 | (c >> 6 & 63)), char(0x80 | (c & 63))};
        else o += {char(0xF0 | c >> 18), char(0x80 | (c >> 12 & 63)), char(0x80 | (c >> 6 & 63)), char(0x80 | (c & 63))};
    }
    return o;
}

static str text(S s) { return s ? s : u""; }

static str base64(const std::string& bytes) {
    std::string out(4 * ((bytes.size() + 2) / 3) + 1, '\0');
    out.resize(EVP_EncodeBlock((unsigned char*)out.data(), (const unsigned char*)bytes.data(), (int)bytes.size()));
    return str(out.begin(), out.end());
}

static int fail(Doc* d, int code, const str& message) {
    d->value[0] = message;
    return code;
}

static int process(Doc* d, S csd, S key, S keypwd, S outfile) {
    std::ifstream cerfile(utf8(text(csd)), std::ios::binary);
    std::string cer((std::istreambuf_iterator<char>(cerfile)), {});
    auto p = (const unsigned char*)cer.data();
    X509* x = d2i_X509(nullptr, &p, (long)cer.size());
    if (!x) return fail(d, 1, u"The certificate can't be read: " + text(csd));
    auto serial = X509_get_serialNumber(x);
    auto digits = ASN1_STRING_get0_data(serial);
    str noCertificado(digits, digits + ASN1_STRING_length(serial));
    X509_free(x);

    BIO* keyfile = BIO_new_file(utf8(text(key)).c_str(), "rb");
    std::string password = utf8(text(keypwd));
    EVP_PKEY* pkey = keyfile ? d2i_PKCS8PrivateKey_bio(keyfile, nullptr, nullptr, password.data()) : nullptr;
    BIO_free(keyfile);
    if (!pkey) return fail(d, 2, u"The key can't be read or the password is wrong: " + text(key));

    static const str order = u"cfdi:InformacionGlobal cfdi:CfdiRelacionados cfdi:Emisor cfdi:Receptor cfdi:Conceptos cfdi:Impuestos cfdi:Complemento ";
    d->kids.sort([](const Node& a, const Node& b) { return order.find(a.name + u" ") < order.find(b.name + u" "); });
    set(d, u"NoCertificado", noCertificado.c_str());
    str chain = u"||";
    cadena(*d, chain);
    chain += u"|";
    std::string bytes = utf8(chain), signature(EVP_PKEY_get_size(pkey), '\0');
    size_t length = signature.size();
    EVP_MD_CTX* md = EVP_MD_CTX_new();
    bool signed_ = EVP_DigestSignInit(md, nullptr, EVP_sha256(), nullptr, pkey) == 1 &&
        EVP_DigestSign(md, (unsigned char*)signature.data(), &length, (const unsigned char*)bytes.data(), bytes.size()) == 1;
    EVP_MD_CTX_free(md);
    EVP_PKEY_free(pkey);
    if (!signed_) return fail(d, 2, u"The key can't sign: " + text(key));

    d->value[1] = chain;
    d->value[2] = base64(signature.substr(0, length));
    d->value[3] = noCertificado;
    set(d, u"Certificado", base64(cer).c_str());
    set(d, u"Sello", d->value[2].c_str());
    str xml;
    write(*d, xml);
    std::ofstream out(utf8(text(outfile)), std::ios::binary);
    out << "<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n" << utf8(xml);
    out.close();
    return out ? 0 : fail(d, 3, u"The file can't be written: " + text(outfile));
}

// The address of a Ubicacion or a TiposFigura.
static void domicilio(Node* n, S a, S b, S c, S d, S e, S f, S g, S h, S i, S j) {
    add(n, u"Domicilio", true, u"Calle NumeroExterior NumeroInterior Colonia Localidad Referencia Municipio Estado Pais CodigoPostal", {a, b, c, d, e, f, g, h, i, j});
}

#define NOMINA u"Complemento/nomina12:Nomina"
#define PAGOS u"Complemento/pago20:Pagos"
#define PAGO PAGOS u"/Pago"
#define CARTAPORTE u"Complemento/cartaporte31:CartaPorte"
#define MERCANCIAS CARTAPORTE u"/Mercancias"
#define TAXDR u"BaseDR ImpuestoDR TipoFactorDR TasaOCuotaDR ImporteDR"

extern "C" {

Doc* VXML_NewW(S szVersion) {
    Doc* doc = new Doc;
    add(doc, u"", false, u"xmlns:cfdi xmlns:xsi xsi:schemaLocation Version", {u"http://www.sat.gob.mx/cfd/4", u"http://www.w3.org/2001/XMLSchema-instance", u"http://www.sat.gob.mx/cfd/4 http://www.sat.gob.mx/sitio_internet/cfd/4/cfdv40.xsd", szVersion});
    return doc;
}

void VXML_SetLogFileW(Doc* doc, S NombreLog) { doc->log = text(NombreLog); }

Doc* VXML_NewWithLogW(S szVersion, S cNombreLog) {
    Doc* doc = VXML_NewW(szVersion);
    VXML_SetLogFileW(doc, cNombreLog);
    return doc;
}

void VXML_SetUserInfoW(Doc* doc, S szUser, S servidor) {
    doc->user = text(szUser);
    doc->server = text(servidor);
}

void VXML_FreeW(Doc* doc) { delete doc; }

int VXML_ProcesaDocumentoW(Doc* doc, S csd, S key, S keypwd, S outfile) {
    for (auto& v : doc->value) v.clear();
    int result = process(doc, csd, key, keypwd, outfile);
    if (!doc->log.empty()) {
        std::time_t now = std::time(nullptr);
        char when[32];
        std::strftime(when, sizeof when, "%Y-%m-%d %H:%M:%S", std::localtime(&now));
        std::ofstream(utf8(doc->log), std::ios::app) << when << '\t' << utf8(doc->user) << '\t' << utf8(doc->server) << '\t'
            << utf8(text(outfile)) << '\t' << result << '\t' << (result ? utf8(doc->value[0]) : "OK") << '\n';
    }
    return result;
}

S VXML_GetValueW(Doc* doc, int value) {
    return value >= 0 && value < 4 && !doc->value[value].empty() ? doc->value[value].c_str() : nullptr;
}

void VXML_SetComprobanteInfo_cfdi40W(Doc* doc, S a, S b, S c, S d, S e, S f, S g, S h, S i, S j, S k, S l, S m, S n, S o) {
    add(doc, u"", false, u"Serie Folio Fecha FormaPago CondicionesDePago SubTotal Descuento Moneda TipoCambio Total TipoDeComprobante MetodoPago LugarExpedicion Confirmacion Exportacion", {a, b, c, d, e, f, g, h, i, j, k, l, m, n, o});
}

void VXML_SetInformacionGlobal_cfdi40W(Doc* doc, S a, S b, S c) {
    add(doc, u"InformacionGlobal", false, u"Periodicidad Meses Año", {a, b, c});
}

void VXML_AddCfdiRelacionados_cfdi40W(Doc* doc, S TipoRelacion, S a, S b, S c, S d, S e, S f, S g, S h, S i, S j) {
    Node* n = add(doc, u"CfdiRelacionados", true, u"TipoRelacion", {TipoRelacion});
    for (S uuid : {a, b, c, d, e, f, g, h, i, j})
        add(n, u"CfdiRelacionado", true, u"UUID", {uuid});
}

void VXML_AddCfdiRelacionado_cfdi40W(Doc* doc, S UUID) {
    add(doc, u"CfdiRelacionados/CfdiRelacionado", true, u"UUID", {UUID});
}

void VXML_SetEmisorInfo_cfdi40W(Doc* doc, S a, S b, S c, S d) {
    add(doc, u"Emisor", false, u"Rfc Nombre RegimenFiscal FacAtrAdquirente", {a, b, c, d});
}

void VXML_SetReceptorInfo_cfdi40W(Doc* doc, S a, S b, S c, S d, S e, S f, S g) {
    add(doc, u"Receptor", false, u"Rfc Nombre ResidenciaFiscal NumRegIdTrib UsoCFDI DomicilioFiscalReceptor RegimenFiscalReceptor", {a, b, c, d, e, f, g});
}

void VXML_AddConcepto_cfdi40W(Doc* doc, S a, S b, S c, S d, S e, S f, S g, S h, S i, S j) {
    add(doc, u"Conceptos/Concepto", true, u"ClaveProdServ NoIdentificacion Cantidad ClaveUnidad Unidad Descripcion ValorUnitario Importe Descuento ObjetoImp", {a, b, c, d, e, f, g, h, i, j});
}

void VXML_AddConceptoTraslado_cfdi40W(Doc* doc, S a, S b, S c, S d, S e) {
    add(doc, u"Conceptos/Concepto/Impuestos/Traslados/Traslado", true, u"Base Impuesto TipoFactor TasaOCuota Importe", {a, b, c, d, e});
}

void VXML_SetImpuestosInfo_cfdi40W(Doc* doc, S a, S b) {
    add(doc, u"Impuestos", false, u"TotalImpuestosTrasladados TotalImpuestosRetenidos", {a, b});
}

void VXML_AddTraslado_cfdi40W(Doc* doc, S Impuesto, S TipoFactor, S TasaOCuota, S Importe, S Base) {
    add(doc, u"Impuestos/Traslados/Traslado", true, u"Base Impuesto TipoFactor TasaOCuota Importe", {Base, Impuesto, TipoFactor, TasaOCuota, Importe});
}


void VXML_SetNomina12W(Doc* doc, S a, S b, S c, S d, S e, S f, S g, S h) {
    add(doc, NOMINA, false, u"xmlns:nomina12 Version TipoNomina FechaPago FechaInicialPago FechaFinalPago NumDiasPagados TotalPercepciones TotalDeducciones TotalOtrosPagos", {u"http://www.sat.gob.mx/nomina12", u"1.2", a, b, c, d, e, f, g, h});
}

void VXML_Nomina12SetEmisorW(Doc* doc, S a, S b, S c, S d, S e) {
    Node* n = add(doc, NOMINA u"/Emisor", false, u"Curp RegistroPatronal RfcPatronOrigen", {a, b, c});
    add(n, u"EntidadSNCF", false, u"OrigenRecurso MontoRecursoPropio", {d, e});
}

void VXML_Nomina12SetReceptorW(Doc* doc, S a, S b, S c, S d, S e, S f, S g, S h, S i, S j, S k, S l, S m, S n, S o, S p, S q, S r) {
    add(doc, NOMINA u"/Receptor", false, u"Curp NumSeguridadSocial FechaInicioRelLaboral Antigüedad TipoContrato Sindicalizado TipoJornada TipoRegimen NumEmpleado Departamento Puesto RiesgoPuesto PeriodicidadPago Banco CuentaBancaria SalarioBaseCotApor SalarioDiarioIntegrado ClaveEntFed", {a, b, c, d, e, f, g, h, i, j, k, l, m, n, o, p, q, r});
}

void VXML_Nomina12SetPercepcionesW(Doc* doc, S a, S b, S c, S d, S e) {
    add(doc, NOMINA u"/Percepciones", false, u"TotalSueldos TotalSeparacionIndemnizacion TotalJubilacionPensionRetiro TotalGravado TotalExento", {a, b, c, d, e});
}

void VXML_Nomina12AddPercepcionW(Doc* doc, S a, S b, S c, S d, S e, S Dias, S TipoHoras, S HorasExtra, S ImportePagado, S ValorMercado, S PrecioAlOtorgarse) {
    Node* n = add(doc, NOMINA u"/Percepciones/Percepcion", true, u"TipoPercepcion Clave Concepto ImporteGravado ImporteExento", {a, b, c, d, e});
    add(n, u"AccionesOTitulos", true, u"ValorMercado PrecioAlOtorgarse", {ValorMercado, PrecioAlOtorgarse});
    add(n, u"HorasExtra", true, u"Dias TipoHoras HorasExtra ImportePagado", {Dias, TipoHoras, HorasExtra, ImportePagado});
}

void VXML_Nomina12SetDeduccionesW(Doc* doc, S a, S b) {
    add(doc, NOMINA u"/Deducciones", false, u"TotalOtrasDeducciones TotalImpuestosRetenidos", {a, b});
}

void VXML_Nomina12AddDeduccionW(Doc* doc, S a, S b, S c, S d) {
    add(doc, NOMINA u"/Deducciones/Deduccion", true, u"TipoDeduccion Clave Concepto Importe", {a, b, c, d});
}

void VXML_Nomina12AddOtroPagoW(Doc* doc, S a, S b, S c, S d, S SubsidioCausado, S SaldoAFavor, S Year, S RemanenteSalFav) {
    Node* n = add(doc, NOMINA u"/OtrosPagos/OtroPago", true, u"TipoOtroPago Clave Concepto Importe", {a, b, c, d});
    add(n, u"SubsidioAlEmpleo", true, u"SubsidioCausado", {SubsidioCausado});
    add(n, u"CompensacionSaldosAFavor", true, u"SaldoAFavor Año RemanenteSalFav", {SaldoAFavor, Year, RemanenteSalFav});
}


void VXML_SetPagos20W(Doc* doc, S a, S b, S c, S d, S e, S f, S g, S h, S i, S j, S k) {
    add(doc, PAGOS, false, u"xmlns:pago20 Version", {u"http://www.sat.gob.mx/Pagos20", u"2.0"});
    add(doc, PAGOS u"/Totales", false, u"TotalRetencionesIVA TotalRetencionesISR TotalRetencionesIEPS TotalTrasladosBaseIVA16 TotalTrasladosImpuestoIVA16 TotalTrasladosBaseIVA8 TotalTrasladosImpuestoIVA8 TotalTrasladosBaseIVA0 TotalTrasladosImpuestoIVA0 TotalTrasladosBaseIVAExento MontoTotalPagos", {a, b, c, d, e, f, g, h, i, j, k});
}

void VXML_Pagos20AddPagoW(Doc* doc, S a, S b, S c, S d, S e, S f, S g, S h, S i, S j, S k, S l, S m, S n, S o) {
    add(doc, PAGO, true, u"FechaPago FormaDePagoP MonedaP TipoCambioP Monto NumOperacion RfcEmisorCtaOrd NomBancoOrdExt CtaOrdenante RfcEmisorCtaBen CtaBeneficiario TipoCadPago CertPago CadPago SelloPago", {a, b, c, d, e, f, g, h, i, j, k, l, m, n, o});
}

void VXML_Pagos20AddPagoDoctoRelacionadoW(Doc* doc, S a, S b, S c, S d, S e, S f, S g, S h, S i, S j) {
    add(doc, PAGO u"/DoctoRelacionado", true, u"IdDocumento Serie Folio MonedaDR EquivalenciaDR NumParcialidad ImpSaldoAnt ImpPagado ImpSaldoInsoluto ObjetoImpDR", {a, b, c, d, e, f, g, h, i, j});
}

void VXML_Pagos20AddPagoDoctoRelacionadoRetencionDRW(Doc* doc, S a, S b, S c, S d, S e) {
    add(doc, PAGO u"/DoctoRelacionado/ImpuestosDR/RetencionesDR/RetencionDR", true, TAXDR, {a, b, c, d, e});
}

void VXML_Pagos20AddPagoDoctoRelacionadoTrasladoDRW(Doc* doc, S a, S b, S c, S d, S e) {
    add(doc, PAGO u"/DoctoRelacionado/ImpuestosDR/TrasladosDR/TrasladoDR", true, TAXDR, {a, b, c, d, e});
}

void VXML_Pagos20AddPagoImpuestosPRetencionPW(Doc* doc, S a, S b) {
    add(doc, PAGO u"/ImpuestosP/RetencionesP/RetencionP", true, u"ImpuestoP ImporteP", {a, b});
}

void VXML_Pagos20AddPagoImpuestosPTrasladoPW(Doc* doc, S a, S b, S c, S d, S e) {
    add(doc, PAGO u"/ImpuestosP/TrasladosP/TrasladoP", true, u"BaseP ImpuestoP TipoFactorP TasaOCuotaP ImporteP", {a, b, c, d, e});
}


void VXML_SetCartaPorte31W(Doc* doc, S a, S b, S c, S d, S e, S f, S g, S h, S i) {
    add(doc, CARTAPORTE, false, u"xmlns:cartaporte31 Version IdCCP TranspInternac EntradaSalidaMerc PaisOrigenDestino ViaEntradaSalida TotalDistRec RegistroISTMO UbicacionPoloOrigen UbicacionPoloDestino", {u"http://www.sat.gob.mx/CartaPorte31", u"3.1", a, b, c, d, e, f, g, h, i});
}

void VXML_CartaPorte31AddUbicacionW(Doc* doc, S a, S b, S c, S d, S e, S f, S g, S h, S i, S j, S k, S l, S m, S n, S o, S p, S q, S r, S s, S t, S u, S v) {
    Node* x = add(doc, CARTAPORTE u"/Ubicaciones/Ubicacion", true, u"TipoUbicacion IDUbicacion RFCRemitenteDestinatario NombreRemitenteDestinatario NumRegIdTrib ResidenciaFiscal NumEstacion NombreEstacion NavegacionTrafico FechaHoraSalidaLlegada TipoEstacion DistanciaRecorrida", {a, b, c, d, e, f, g, h, i, j, k, l});
    domicilio(x, m, n, o, p, q, r, s, t, u, v);
}

void VXML_CartaPorte31SetMercanciasW(Doc* doc, S a, S b, S c, S d, S e, S f) {
    add(doc, MERCANCIAS, false, u"PesoBrutoTotal UnidadPeso PesoNetoTotal NumTotalMercancias CargoPorTasacion LogisticaInversaRecoleccionDevolucion", {a, b, c, d, e, f});
}

void VXML_CartaPorte31AddMercanciaW(Doc* doc, S a, S b, S c, S d, S e, S f, S g, S h, S i, S j, S k, S l, S m, S n, S o, S p, S q, S r, S s, S t, S u, S v, S w, S x, S y, S z,
                                    S A, S B, S C, S D, S E, S F, S G, S H, S I, S J, S K, S L) {
    add(doc, MERCANCIAS u"/Mercancia", true, u"BienesTransp ClaveSTCC Descripcion Cantidad ClaveUnidad Unidad Dimensiones MaterialPeligroso CveMaterialPeligroso Embalaje DescripEmbalaje SectorCOFEPRIS NombreIngredienteActivo NomQuimico DenominacionGenericaProd DenominacionDistintivaProd Fabricante FechaCaducidad LoteMedicamento FormaFarmaceutica CondicionesEspTransp RegistroSanitarioFolioAutorizacion PermisoImportacion FolioImpoVUCEM NumCAS RazonSocialEmpImp NumRegSanPlagCOFEPRIS DatosFabricante DatosFormulador DatosMaquilador UsoAutorizado PesoEnKg ValorMercancia Moneda FraccionArancelaria UUIDComercioExt TipoMateria DescripcionMateria",
        {a, b, c, d, e, f, g, h, i, j, k, l, m, n, o, p, q, r, s, t, u, v, w, x, y, z, A, B, C, D, E, F, G, H, I, J, K, L});
}

void VXML_CartaPorte31AddMercanciaCantidadTransportaW(Doc* doc, S a, S b, S c, S d) {
    add(doc, MERCANCIAS u"/Mercancia/CantidadTransporta", true, u"Cantidad IDOrigen IDDestino CvesTransporte", {a, b, c, d});
}

void VXML_CartaPorte31SetMercanciasAutotransporteW(Doc* doc, S a, S b, S c, S d, S e, S f, S g, S h, S i, S j, S k, S l, S m, S n, S o, S p, S q) {
    Node* x = add(doc, MERCANCIAS u"/Autotransporte", false, u"PermSCT NumPermisoSCT", {a, b});
    add(x, u"IdentificacionVehicular", false, u"ConfigVehicular PesoBrutoVehicular PlacaVM AnioModeloVM", {c, d, e, f});
    add(x, u"Seguros", false, u"AseguraRespCivil PolizaRespCivil AseguraMedAmbiente PolizaMedAmbiente AseguraCarga PolizaCarga PrimaSeguro", {g, h, i, j, k, l, m});
    add(x, u"Remolques/Remolque", true, u"SubTipoRem Placa", {n, o});
    add(x, u"Remolques/Remolque", true, u"SubTipoRem Placa", {p, q});
}

void VXML_CartaPorte31AddFiguraTransporteTiposFiguraW(Doc* doc, S a, S b, S c, S d, S e, S f, S g, S h, S i, S j, S k, S l, S m, S n, S o, S p, S q) {
    Node* x = add(doc, CARTAPORTE u"/FiguraTransporte/TiposFigura", true, u"TipoFigura RFCFigura NumLicencia NombreFigura NumRegIdTribFigura ResidenciaFiscalFigura", {a, b, c, d, e, f});
    add(x, u"PartesTransporte", true, u"ParteTransporte", {g});
    domicilio(x, h, i, j, k, l, m, n, o, p, q);
}

}
