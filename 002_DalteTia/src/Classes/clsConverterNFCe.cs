/*
 * Turns an NFC-e XML file into the XML of a CF-e-SAT sale. ConverterNFCeXml must run first: it
 * loads the NFC-e and keeps the company data and the destination path in fields, which
 * ConverterSAT then reads. ConverterSAT builds a new document in a fixed order (ide, emit, dest,
 * one det per NFC-e item, total, pgto, infAdic) and saves it. Each value is looked up by local
 * name at any depth and in any namespace, and a value that is missing or empty leaves its element
 * out of the CF-e.
 */
using DalteTia.Basicos;
using System.Globalization;
using System.Xml;

namespace DalteTia.Classes {
    /// <summary>
    /// Converte o XML da NFC-e (layout 4.00, modelo 65) no XML de venda do CF-e-SAT
    /// </summary>
    public class clsConverterNFCe {

        /// <summary>
        /// Loaded NFC-e. It stays null until ConverterNFCeXml runs, so calling ConverterSAT first
        /// fails on a null reference.
        /// </summary>
        private XmlDocument _nfce;
        private Empresa _emp;
        private string _arquivoDestino;
        /// <summary>
        /// Document that ConverterSAT is building. Every element-creating Add call uses it, so
        /// those helpers are valid only during ConverterSAT.
        /// </summary>
        private XmlDocument _cfe;

        /// <summary>
        /// Lê a NFC-e e guarda a empresa e o arquivo de destino para ConverterSAT
        /// </summary>
        public void ConverterNFCeXml(string arquivoNFCe, Empresa emp, string arquivoDestino) {
            _nfce = new XmlDocument();
            _nfce.Load(arquivoNFCe);
            _emp = emp;
            _arquivoDestino = arquivoDestino;
        }

        /// <summary>
        /// Grava no destino o CF-e de venda no layout informado (padrão 0.08); CEST só a partir do 0.08
        /// </summary>
        public void ConverterSAT(string versao) {
            // A null or empty layout is taken as 0.08. That value also decides in Item whether
            // CEST is written.
            if (string.IsNullOrEmpty(versao)) versao = "0.08";
            _cfe = new XmlDocument();
            _cfe.AppendChild(_cfe.CreateXmlDeclaration("1.0", "UTF-8", null));
            XmlElement infCFe = Add(Add(_cfe, "CFe"), "infCFe");
            infCFe.SetAttribute("versaoDadosEnt", versao);

            XmlElement ide = Add(infCFe, "ide");
            Add(ide, "CNPJ", _emp.CNPJSoftwareHouse);
            Add(ide, "signAC", _emp.SignACSAT);
            Add(ide, "numeroCaixa", _emp.NumeroCaixa);

            XmlElement nfeEmit = Elem(_nfce.DocumentElement, "emit"), emit = Add(infCFe, "emit");
            Add(emit, "CNPJ", Val(nfeEmit, "CNPJ"));
            Add(emit, "IE", Val(nfeEmit, "IE"));
            Add(emit, "IM", Val(nfeEmit, "IM"));
            // Compares the company's state code with the description of SatUF.CE, which is "CE".
            // Any other state gets no cRegTribISSQN.
            if (_emp.UnidadeFederativaCodigo == SatUF.CE.GetDescription())
                Add(emit, "cRegTribISSQN", _emp.RegTribISSQNSAT.ToString());
            Add(emit, "indRatISSQN", _emp.IndRatISSQNSAT ? "S" : "N");

            // When the NFC-e has no dest, Elem gives null and each Val gives "". The CF-e then
            // still holds an empty dest element, which the tests rely on.
            XmlElement nfeDest = Elem(_nfce.DocumentElement, "dest"), dest = Add(infCFe, "dest");
            Add(dest, "CNPJ", Val(nfeDest, "CNPJ"));
            Add(dest, "CPF", Val(nfeDest, "CPF"));
            Add(dest, "xNome", Val(nfeDest, "xNome"));

            // The "*" namespace matches det in the NFC-e's own namespace. Items come in document
            // order and keep their nItem.
            foreach (XmlElement det in _nfce.GetElementsByTagName("det", "*"))
                Item(infCFe, det, versao);

            XmlElement total = Add(infCFe, "total");
            // A missing or zero vTotTrib leaves vCFeLei12741 out, because the value is optional.
            Add(total, "vCFeLei12741", Num(Val(Elem(_nfce.DocumentElement, "ICMSTot"), "vTotTrib"), "0.00", true));

            XmlElement pgto = Add(infCFe, "pgto");
            // Each tPag becomes one MP, and its amount is the vPag under the same parent. Example:
            // two detPag with 01/10.00 and 03/18.99 give two MP elements in that order.
            foreach (XmlElement tPag in _nfce.GetElementsByTagName("tPag", "*")) {
                XmlElement mp = Add(pgto, "MP");
                Add(mp, "cMP", tPag.InnerText);
                Add(mp, "vMP", Num(Val((XmlElement)tPag.ParentNode, "vPag"), "0.00"));
            }

            // Without an infAdic in the NFC-e, the CF-e still gets an empty infAdic, but no
            // infCpl.
            Add(Add(infCFe, "infAdic"), "infCpl", Val(Elem(_nfce.DocumentElement, "infAdic"), "infCpl"));
            _cfe.Save(_arquivoDestino);
        }

        /// <summary>
        /// Um det da NFC-e: prod e os grupos de ICMS, PIS e COFINS do CF-e pelo CST/CSOSN
        /// </summary>
        private void Item(XmlElement infCFe, XmlElement nfeDet, string versao) {
            XmlElement det = Add(infCFe, "det"), nfeProd = Elem(nfeDet, "prod"), prod = Add(det, "prod");
            det.SetAttribute("nItem", nfeDet.GetAttribute("nItem"));
            Add(prod, "cProd", Val(nfeProd, "cProd"));
            string cEAN = Val(nfeProd, "cEAN");
            // The NFC-e marker "SEM GTIN" (no barcode) becomes empty, so cEAN is left out.
            Add(prod, "cEAN", cEAN == "SEM GTIN" ? "" : cEAN);
            Add(prod, "xProd", Val(nfeProd, "xProd"));
            Add(prod, "NCM", Val(nfeProd, "NCM"));
            // Ordinal string comparison of the layout versions. "0.07" is less than "0.08", so a
            // 0.07 CF-e has no CEST.
            if (string.CompareOrdinal(versao, "0.08") >= 0) Add(prod, "CEST", Val(nfeProd, "CEST"));
            Add(prod, "CFOP", Val(nfeProd, "CFOP"));
            Add(prod, "uCom", Val(nfeProd, "uCom"));
            Add(prod, "qCom", Num(Val(nfeProd, "qCom"), "0.0000"));
            // The format keeps two to three decimals. Example: 4.5 gives "4.50", and 4.5678 gives
            // "4.568".
            Add(prod, "vUnCom", Num(Val(nfeProd, "vUnCom"), "0.00#"));
            Add(prod, "indRegra", "A");
            Add(prod, "vDesc", Num(Val(nfeProd, "vDesc"), "0.00", true));
            Add(prod, "vOutro", Num(Val(nfeProd, "vOutro"), "0.00", true));

            XmlElement nfeImposto = Elem(nfeDet, "imposto"), imposto = Add(det, "imposto");
            Add(imposto, "vItem12741", Num(Val(nfeImposto, "vTotTrib"), "0.00", true));

            XmlElement nfeICMS = Grupo(nfeImposto, "ICMS");
            if (nfeICMS != null) {
                string cst = Val(nfeICMS, "CST"), csosn = Val(nfeICMS, "CSOSN");
                // CSOSN 900 maps to ICMSSN900 and any other CSOSN to ICMSSN102. Without a CSOSN,
                // CST 00, 20 and 90 map to ICMS00 and every other CST to ICMS40. A CSOSN, when
                // present, takes precedence over the CST.
                string nome = csosn != "" ? (csosn == "900" ? "ICMSSN900" : "ICMSSN102")
                            : (cst == "00" || cst == "20" || cst == "90" ? "ICMS00" : "ICMS40");
                XmlElement icms = Add(Add(imposto, "ICMS"), nome);
                Add(icms, "Orig", Val(nfeICMS, "orig"));
                Add(icms, csosn != "" ? "CSOSN" : "CST", csosn != "" ? csosn : cst);
                // Only ICMS00 and ICMSSN900 carry a rate.
                if (nome == "ICMS00" || nome == "ICMSSN900") Add(icms, "pICMS", Num(Val(nfeICMS, "pICMS"), "0.00"));
            }
            Contribuicao(imposto, Grupo(nfeImposto, "PIS"), "PIS");
            Contribuicao(imposto, Grupo(nfeImposto, "COFINS"), "COFINS");

            Add(det, "infAdProd", Val(nfeDet, "infAdProd"));
        }

        /// <summary>
        /// PIS ou COFINS pelo CST: Aliq (01, 02, 05), Qtde (03), NT (04, 06-09), SN (49), Outr (demais);
        /// a alíquota em percentual da NFC-e vira fração no CF-e
        /// </summary>
        private void Contribuicao(XmlElement imposto, XmlElement nfeGrupo, string tributo) {
            if (nfeGrupo == null) return;
            string cst = Val(nfeGrupo, "CST");
            string tipo = cst == "01" || cst == "02" || cst == "05" ? "Aliq" : cst == "03" ? "Qtde"
                        : cst == "04" || cst == "06" || cst == "07" || cst == "08" || cst == "09" ? "NT"
                        : cst == "49" ? "SN" : "Outr";
            XmlElement grupo = Add(Add(imposto, tributo), tributo + tipo);
            Add(grupo, "CST", cst);
            string aliquota = Val(nfeGrupo, "p" + tributo);
            // An Outr group that has a rate takes the percent branch, and one without a rate takes
            // the quantity branch. NT and SN groups get only the CST.
            if (tipo == "Aliq" || (tipo == "Outr" && aliquota != "")) {
                Add(grupo, "vBC", Num(Val(nfeGrupo, "vBC"), "0.00"));
                // Example: pPIS 1.65 (percent) becomes 1.65 / 100 = "0.0165".
                Add(grupo, "p" + tributo, (Dec(aliquota) / 100).ToString("0.0000", CultureInfo.InvariantCulture));
            } else if (tipo == "Qtde" || tipo == "Outr") {
                Add(grupo, "qBCProd", Num(Val(nfeGrupo, "qBCProd"), "0.0000"));
                Add(grupo, "vAliqProd", Num(Val(nfeGrupo, "vAliqProd"), "0.0000"));
            }
        }

        /// <summary>
        /// The element is created in the CF-e document, so the parent must belong to _cfe.
        /// </summary>
        private XmlElement Add(XmlNode pai, string nome) {
            XmlElement e = _cfe.CreateElement(nome);
            pai.AppendChild(e);
            return e;
        }

        /// <summary>
        /// Elemento com texto; um valor vazio não entra no CF-e
        /// </summary>
        private void Add(XmlElement pai, string nome, string valor) {
            // A null or empty value adds nothing, so a missing NFC-e tag just drops out of the
            // CF-e.
            if (!string.IsNullOrEmpty(valor)) Add(pai, nome).InnerText = valor;
        }

        /// <summary>
        /// Returns the first match at any depth below pai, not only among its direct children, and
        /// gives null when pai is null or nothing matches.
        /// </summary>
        private static XmlElement Elem(XmlElement pai, string nome) =>
            pai?.GetElementsByTagName(nome, "*").Count > 0 ? (XmlElement)pai.GetElementsByTagName(nome, "*")[0] : null;

        /// <summary>
        /// Trimmed text of that element, or "" when the element is absent.
        /// </summary>
        private static string Val(XmlElement pai, string nome) => Elem(pai, nome)?.InnerText.Trim() ?? "";

        /// <summary>
        /// O grupo por CST dentro de ICMS, PIS ou COFINS (ICMS00, PISAliq, ...)
        /// </summary>
        private static XmlElement Grupo(XmlElement imposto, string tributo) => Elem(imposto, tributo)?.FirstChild as XmlElement;

        /// <summary>
        /// Parses with a point decimal, and with thousands separators and a sign allowed. Text that
        /// is not a number throws FormatException.
        /// </summary>
        private static decimal Dec(string valor) => decimal.Parse(valor, NumberStyles.Number, CultureInfo.InvariantCulture);

        /// <summary>
        /// Número da NFC-e (ponto decimal) no formato do CF-e; zero opcional vira vazio
        /// </summary>
        private static string Num(string valor, string formato, bool opcional = false) {
            // An empty input stays empty. With opcional set, a zero such as "0.00" also becomes
            // "", so Add skips the element.
            if (valor == "") return "";
            decimal d = Dec(valor);
            return opcional && d == 0 ? "" : d.ToString(formato, CultureInfo.InvariantCulture);
        }
    }
}
