/*
 * Drives a SAT fiscal device and a fiscal integrator that works through exchanged files, for
 * issuing, cancelling and paying sales. Device calls build an IxledorSat from FabricanteSAT and
 * CodigoAtivacao, then read its pipe-delimited reply by position through LeRetorno. Integrator
 * calls build an Integrador XML message and hand it to EnviaXmlIntegrador. That method archives
 * the message under FolderXml, drops it into FolderInputMFe and polls FolderOutputMFe for the
 * reply carrying the same Identificador. The public properties must be set before any call, and
 * the device methods share the strRetorno field, which their error messages quote.
 */
using DalteTia.Basicos;
using DalteTia.Classes;
using System;
using System.IO;
using System.Text;
using System.Threading;
using System.Xml;

namespace DalteTia
{
    /// <summary>
    /// Holds no connection between calls: every public method creates what it needs (an IxledorSat
    /// instance or a new integrator exchange), so the configuration properties can be changed
    /// between calls and take effect on the next one.
    /// </summary>
    public class clsDalteTia
    {
        /// <summary>
        /// Código de Ativação do Sat Produção
        /// </summary>
        public string CodigoAtivacao { get; set; }
        /// <summary>
        /// Cnpj do Desenvolvedor
        /// </summary>
        public string CNPJSoftwareHouse { get; set; }
        /// <summary>
        /// Assinatura da Aplicação Comercial
        /// </summary>
        public string SignAC { get; set; }
        /// <summary>
        /// Código do Caixa Produção
        /// </summary>
        public int CodigoCaixa { get; set; }
        /// <summary>
        /// Escolher o fabricante Produção
        /// </summary>
        public int FabricanteSAT { get; set; }
        /// <summary>
        /// Informar se o valor do(s) item(ns) compõe o montante sobre o qual devem ser calculadas as retenções do PIS/COFINS. Em situação de item apurado exclusivamente pelo Regime Cumulativo de PIS e COFINS, o item não ¿compõe¿ a base de cálculo dos tributos em questão, desta forma o valor do item não deve compor o montante sobre o qual o tributo será calculado.
        /// </summary>
        public bool IndRatISSQN { get; set; }

        /// <summary>
        /// Read only by MontaCFe, and only copied to the Empresa when the emitting state is
        /// SatUF.CE; for any other state this value is ignored.
        /// </summary>
        public int RegTribISSQNSAT { get; set; }
        /// <summary>
        /// Pasta onde será salvos os arquivos XML
        /// </summary>
        public string FolderXml { get; set; }
        /// <summary>
        /// Pasta de Entrada de XML para o integrador
        /// </summary>
        public string FolderInputMFe { get; set; }
        /// <summary>
        /// Pasta de Retorno de XML para o integrador
        /// </summary>
        public string FolderOutputMFe { get; set; }

        #region Definições
        /// <summary>
        /// Replaced with a new instance by every device call (and by MontaCFe), so it always
        /// reflects the FabricanteSAT and CodigoAtivacao values current at that call.
        /// </summary>
        IxledorSat _ixledorSAT = null;
        /// <summary>
        /// Last raw reply from the device or integrator; CancelamentoCFe, ConfiguraRedeSat and
        /// EnviarCFe append it to the message of the exception they rethrow, and the contingency
        /// methods also assign it.
        /// </summary>
        string strRetorno = string.Empty;
        #endregion
        #region Cancelamento CF-e
        /// <summary>
        /// Cancels a sale on the SAT by building a CFeCanc XML for the given key and passing it to
        /// IxledorSat.CancelarUltimaVenda; an empty or blank reply yields a retCFe with no fields
        /// filled.
        /// </summary>
        public retCFe CancelamentoCFe(string strChCFe)
        {
            try
            {
                retCFe ret = new retCFe();
                StringBuilder strArqXmlCanc = new StringBuilder();
                // Placeholder {0} receives the key, which the template and the call below both
                // prefix with "CFe"; the CNPJ is reduced with LimpaNumeros and the register number
                // is padded to three digits, e.g. CodigoCaixa 7 gives "007", while 1234 stays
                // "1234".
                strArqXmlCanc.AppendFormat(@"<?xml version=""1.0"" encoding=""UTF-8""?>
                                 <CFeCanc>
	                                 <infCFe chCanc=""CFe{0}"">
		                                 <ide>
			                                 <CNPJ>{1}</CNPJ>
			                                 <signAC>{2}</signAC>
			                                 <numeroCaixa>{3}</numeroCaixa>
		                                 </ide>
		                                 <emit/>
		                                 <dest/>
		                                 <total/>
		                                 <infAdic/>
	                                 </infCFe>
                                 </CFeCanc>", strChCFe, clsFuncoes.LimpaNumeros(this.CNPJSoftwareHouse), this.SignAC, string.Format("{0:000}", this.CodigoCaixa));

                // The enum cast does no range check, so FabricanteSAT must hold a value defined in
                // IxledorFabricante for the intended device.
                _ixledorSAT = new IxledorSat((IxledorFabricante)this.FabricanteSAT, CodigoAtivacao);
                strRetorno = _ixledorSAT.CancelarUltimaVenda("CFe" + strChCFe, strArqXmlCanc.ToString());
                // Only a non-blank reply is parsed; the positions read below are fixed, and
                // LeRetorno returns "" for any position past the end of a shorter reply.
                if (strRetorno.Trim() != "")
                {
                    // The reply is split on '|' into positional fields: 0 session, 1 status, 2
                    // alert, 3 message, 4 code, 5 authority message, 6 encoded CFe, 7 emission
                    // time, 8 key, 9 total, 10 CPF/CNPJ, 11 QR code.
                    string[] mtzRetorno = strRetorno.Split('|');

                    ret.NumeroSessao = LeRetorno(mtzRetorno, 0);
                    ret.Status = LeRetorno(mtzRetorno, 1);
                    ret.Alerta = LeRetorno(mtzRetorno, 2);
                    ret.Mensagem = LeRetorno(mtzRetorno, 3);
                    ret.Codigo = LeRetorno(mtzRetorno, 4);
                    ret.MensagemSEFAZ = LeRetorno(mtzRetorno, 5);
                    // Field 6 is passed through clsFuncoes.Base64Decode before it is stored, so
                    // ArquivoCFe holds XML text rather than the encoded string.
                    ret.ArquivoCFe = clsFuncoes.Base64Decode(LeRetorno(mtzRetorno, 6));
                    ret.DataHoraEmis = LeRetorno(mtzRetorno, 7);
                    // The key keeps only what LimpaNumeros leaves, so the caller gets it without
                    // the "CFe" prefix used when cancelling.
                    ret.ChaveCFe = clsFuncoes.LimpaNumeros(LeRetorno(mtzRetorno, 8));
                    ret.ValorTotalCFe = LeRetorno(mtzRetorno, 9);
                    ret.CPFCNPJ = LeRetorno(mtzRetorno, 10);
                    ret.QrCode = LeRetorno(mtzRetorno, 11);
                }

                return ret;
            }
            catch (Exception ex)
            {
                // The original exception stays as InnerException; the message adds whatever
                // strRetorno holds at that moment, which helps when parsing fails after a reply
                // arrived.
                throw new Exception(ex.Message + "\nRetornoSAT: " + strRetorno, ex);
            }
        }
        #endregion
        #region ConfiguraRedeSat
        /// <summary>
        /// Sends a fixed network configuration to the SAT (Ethernet interface, DHCP addressing,
        /// proxy 0); no property of this class affects the configuration XML, only which device
        /// receives it.
        /// </summary>
        public retCFe ConfiguraRedeSat()
        {
            try
            {
                retCFe ret = new retCFe();
                StringBuilder strParametros = new StringBuilder();
                // AppendFormat has no arguments here, so the template must contain no braces, or
                // the call would throw a FormatException.
                strParametros.AppendFormat(@"<?xml version=""1.0"" encoding=""UTF-8""?>
                                    <config>
	                                    <tipoInter>ETHE</tipoInter>
	                                    <tipoLan>DHCP</tipoLan>
	                                    <proxy>0</proxy>
                                    </config>");

                _ixledorSAT = new IxledorSat((IxledorFabricante)this.FabricanteSAT, CodigoAtivacao);
                strRetorno = _ixledorSAT.ConfigurarInterfaceDeRede(strParametros.ToString());
                // Parsed with the same positional layout as the other device calls; for a network
                // configuration most trailing positions are usually absent and come back as "".
                if (strRetorno.Trim() != "")
                {
                    string[] mtzRetorno = strRetorno.Split('|');

                    ret.NumeroSessao = LeRetorno(mtzRetorno, 0);
                    ret.Status = LeRetorno(mtzRetorno, 1);
                    ret.Alerta = LeRetorno(mtzRetorno, 2);
                    ret.Mensagem = LeRetorno(mtzRetorno, 3);
                    ret.Codigo = LeRetorno(mtzRetorno, 4);
                    ret.MensagemSEFAZ = LeRetorno(mtzRetorno, 5);
                    ret.ArquivoCFe = clsFuncoes.Base64Decode(LeRetorno(mtzRetorno, 6));
                    ret.DataHoraEmis = LeRetorno(mtzRetorno, 7);
                    ret.ChaveCFe = clsFuncoes.LimpaNumeros(LeRetorno(mtzRetorno, 8));
                    ret.ValorTotalCFe = LeRetorno(mtzRetorno, 9);
                    ret.CPFCNPJ = LeRetorno(mtzRetorno, 10);
                    ret.QrCode = LeRetorno(mtzRetorno, 11);
                }
                return ret;
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message + "\nRetornoSAT: " + strRetorno, ex);
            }
        }
        #endregion
        #region EnviarCFe
        /// <summary>
        /// Converts the NFC-e XML at strArqXML into a batch file at strDirXmlLote, sends it to the
        /// SAT, and on success overwrites strArqXML with the CFe XML the device returns. The same
        /// path is therefore both input and output.
        /// </summary>
        public retCFe EnviarCFe(string strArqXML = "", string strDirXmlLote = "", SatUF emissorUF = SatUF.SP, string versao = "")
        {
            try
            {
                retCFe ret = new retCFe();
                StreamReader objReader = null;
                string ArqConv = string.Empty;

                // MontaCFe must run first: it deletes any old batch file and creates the
                // _ixledorSAT instance used below.
                MontaCFe(strArqXML, strDirXmlLote, emissorUF, versao);
                // The reader is closed once read, so the next call can delete the batch file.
                objReader = File.OpenText(strDirXmlLote);

                // The whole batch file is sent as one string; its encoding is whatever
                // File.OpenText detects, which is UTF-8 when there is no byte order mark.
                ArqConv = objReader.ReadToEnd();
                objReader.Close();

                // _ixledorSAT here is the instance MontaCFe has just created, so it carries the
                // current manufacturer and activation code.
                strRetorno = _ixledorSAT.EnviarDadosVenda(ArqConv);
                if (strRetorno.Trim() != "")
                {
                    string[] mtzRetorno = strRetorno.Split('|');

                    ret.NumeroSessao = LeRetorno(mtzRetorno, 0);
                    ret.Status = LeRetorno(mtzRetorno, 1);
                    ret.Alerta = LeRetorno(mtzRetorno, 2);
                    ret.Mensagem = LeRetorno(mtzRetorno, 3);
                    ret.Codigo = LeRetorno(mtzRetorno, 4);
                    ret.MensagemSEFAZ = LeRetorno(mtzRetorno, 5);
                    ret.ArquivoCFe = clsFuncoes.Base64Decode(LeRetorno(mtzRetorno, 6));
                    ret.DataHoraEmis = LeRetorno(mtzRetorno, 7);
                    ret.ChaveCFe = clsFuncoes.LimpaNumeros(LeRetorno(mtzRetorno, 8));
                    ret.ValorTotalCFe = LeRetorno(mtzRetorno, 9);
                    ret.CPFCNPJ = LeRetorno(mtzRetorno, 10);
                    ret.QrCode = LeRetorno(mtzRetorno, 11);

                    // Only a reply with a non-empty decoded CFe replaces the input file; on a
                    // rejected sale, strArqXML keeps the NFC-e XML it was converted from.
                    if (ret.ArquivoCFe != "")
                    {
                        XmlDocument xml = new XmlDocument();
                        xml.LoadXml(ret.ArquivoCFe);

                        // LoadXml above must succeed first, so a malformed reply throws before the
                        // existing file is deleted; the file is removed only right before the
                        // save.
                        if (File.Exists(strArqXML)) File.Delete(strArqXML);
                        xml.Save(strArqXML);
                    }
                }

                return ret;
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message + "\nRetornoSAT: " + strRetorno, ex);
            }
        }
        #endregion
        #region ConsultarStatusSAT
        /// <summary>
        /// Asks the SAT for its operational status and returns true only when reply field 1 equals
        /// "10000". Otherwise it returns false and puts a message in strMensagem, which is left
        /// untouched on success.
        /// </summary>
        public bool ConsultarStatusSAT(ref string strMensagem)
        {
            // This local shadows the strRetorno field, so a status query never changes the text
            // that the other device methods quote in their exceptions.
            string strRetorno = string.Empty;
            bool retorno = false;

            _ixledorSAT = new IxledorSat((IxledorFabricante)this.FabricanteSAT, CodigoAtivacao);
            strRetorno = _ixledorSAT.ConsultarStatusOperacional();

            // A blank reply is treated as failure with a fixed message; a non-blank reply lacking
            // field 2 gives strMensagem "" through LeRetorno.
            if (strRetorno.Trim() == "")
            {
                strMensagem = "Não foi possivel consultar o status operacional do SAT.";
                return false;
            }
            else
            {
                string[] mtzRetorno = strRetorno.Split('|');
                // Any other value at field 1, including a missing field (read as ""), counts as a
                // failed status.
                if (LeRetorno(mtzRetorno, 1) == "10000")
                {
                    retorno = true;
                }
                else
                {
                    strMensagem = LeRetorno(mtzRetorno, 2);
                    retorno = false;
                }
            }
            return retorno;
        }
        #endregion

        /// <summary>
        /// Bounds-safe read of one pipe-delimited field: for "a|b" index 1 gives "b" and index 5
        /// gives "", so replies with fewer fields never throw here.
        /// </summary>
        string LeRetorno(string[] mtzRetorno, int intCol)
        {
            string strRetorno = string.Empty;
            if (mtzRetorno.Length > intCol) strRetorno = mtzRetorno[intCol];
            return strRetorno;
        }

        /// <summary>
        /// Copies this object's settings into an Empresa and runs clsConverterNFCe on it, writing
        /// the converted batch to strDirXmlLote. It also creates the IxledorSat instance that
        /// EnviarCFe uses next, so EnviarCFe depends on this running first.
        /// </summary>
        void MontaCFe(string strArqXML, string strDirXmlLote, SatUF emissorUF, string versao)
        {
            Empresa emp = new Empresa();
            clsConverterNFCe converter = new clsConverterNFCe();

            // Any previous batch file is removed before conversion, so a conversion that writes
            // nothing leaves no stale batch for EnviarCFe to read.
            if (File.Exists(strDirXmlLote)) File.Delete(strDirXmlLote);

            emp.CNPJSoftwareHouse = clsFuncoes.LimpaNumeros(this.CNPJSoftwareHouse);
            emp.SignACSAT = this.SignAC;
            emp.CodigoAtivacaoSAT = this.CodigoAtivacao;
            // Same three-digit padding as in the cancellation XML, so both the sale and the cancel
            // identify the register as e.g. "007".
            emp.NumeroCaixa = string.Format("{0:000}", this.CodigoCaixa);
            emp.IndRatISSQNSAT = this.IndRatISSQN;
            // The state code comes from the Description of the SatUF value through the
            // GetDescription extension, not from the enum's numeric value.
            emp.UnidadeFederativaCodigo = emissorUF.GetDescription();
            emp.UtilizaConversaoCFe = false;
            // Only SatUF.CE copies RegTribISSQNSAT; for other states the Empresa keeps its default
            // value for that field.
            if (emissorUF == SatUF.CE)
            {
                emp.RegTribISSQNSAT = this.RegTribISSQNSAT;
            }

            // The two calls are ordered: ConverterNFCeXml reads strArqXML with the Empresa data
            // and targets strDirXmlLote, and ConverterSAT then applies the requested layout
            // version.
            converter.ConverterNFCeXml(strArqXML, emp, strDirXmlLote);
            converter.ConverterSAT(versao);
            _ixledorSAT = new IxledorSat((IxledorFabricante)this.FabricanteSAT, CodigoAtivacao);
        }
        #region GetNumeroSessao
        /// <summary>
        /// Returns the seconds elapsed since local midnight, rounded up, for use as an integrator
        /// session number. Example: at 00:01:05.2 the difference is 65.2 s and Ceiling gives 66;
        /// values range from 0 to 86400.
        /// </summary>
        int GetNumeroSessao()
        {
            DateTime t = DateTime.Now;
            // t is used only to get today's midnight; the elapsed time is measured against a
            // second DateTime.Now read.
            double ss = Math.Ceiling((DateTime.Now - new DateTime(t.Year, t.Month, t.Day)).TotalSeconds);

            return Convert.ToInt32(ss);
        }
        #endregion
        #region EnviarCancCFeContingencia
        /// <summary>
        /// Sends an NFC-e cancellation event through the integrator in contingency. The event XML
        /// at strDirXmlCanc is wrapped in a SOAP 1.2 envelope, Base64-encoded and placed in an
        /// Integrador message for the NFCE component. The method returns the decoded XML from reply
        /// field 6 and throws if the integrator reports an error.
        /// </summary>
        public string EnviarCancCFeContingencia(string strDirXmlCanc, int tpAmb, int _cUF, long nNF, string chNF, string dhEmi, double vNF)
        {
            StringBuilder stb = new StringBuilder();
            XmlDocument xd = new XmlDocument();

            string strXmlRetorno = "";
            string strEnvio = "";
            string strChaveNFCe = "";
            string strAutorizador = "";
            string strTrans = "";
            string strVersao = "";
            int _CodigoUF = 0;

            // The file must contain well-formed XML, or Load throws before any message is built or
            // written.
            xd.Load(strDirXmlCanc);
            // Drops the document's first child node; when the file starts with an XML declaration,
            // this keeps the declaration out of the SOAP body it is embedded in.
            xd.RemoveChild(xd.FirstChild);
            strEnvio = xd.OuterXml;

            stb.Clear();
            // The envelope is built as text, and the event XML is inserted unescaped inside
            // nfeDadosMsg, so it becomes real child markup of the body.
            stb.Append(@"<soap12:Envelope xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"" xmlns:soap12=""http://www.w3.org/2003/05/soap-envelope"">");
            stb.Append(@"<soap12:Body>");
            stb.Append(@"<nfeDadosMsg xmlns=""http://www.portalfiscal.inf.br/nfe/wsdl/NFeRecepcaoEvento4"">");
            stb.Append((strEnvio ?? ""));
            stb.Append(@"</nfeDadosMsg>");
            stb.Append(@"</soap12:Body>");
            stb.Append(@"</soap12:Envelope>");
            strEnvio = stb.ToString();

            // tpAmb 1 selects "RecepcaoEvento"; any other value, including 0 or 2, selects the
            // "H"-prefixed method name.
            strAutorizador = (tpAmb == 1 ? "RecepcaoEvento" : "HRecepcaoEvento");

            // The NFC-e number becomes the message Identificador; EnviaXmlIntegrador uses it to
            // pick the matching reply out of the output folder.
            strTrans = nNF.ToString();
            // Encoding the envelope lets it travel as plain text inside the Valor element, so its
            // markup cannot clash with the Integrador XML around it.
            strEnvio = clsFuncoes.Base64Encode(strEnvio);

            strVersao = "4.00";

            _CodigoUF = _cUF;
            strChaveNFCe = chNF;

            // Convert.ToDateTime parses with the current culture; the result is then rewritten as
            // 14 digits in yyyyMMddHHmmss form.
            DateTime dtAux = Convert.ToDateTime(dhEmi);
            string strDataEmissao = string.Format("{0:yyyyMMddHHmmss}", dtAux);

            // N2 uses the current culture with group separators, so 1234.5 becomes "1.234,50"
            // under pt-BR and "1,234.50" under en-US.
            string strVNF = string.Format("{0:N2}", vNF);
            // Computed once per call; here it is only sent as a parameter, while the Identificador
            // uses the NFC-e number instead.
            string _numeroSessao = GetNumeroSessao().ToString();

            stb.Clear();
            // Every value is concatenated raw, so none may contain '<' or '&'; otherwise the
            // LoadXml in EnviaXmlIntegrador throws before the message is written.
            stb.Append(@"<Integrador>");
            stb.Append(@"	<Identificador>");
            stb.Append(@"	    <Valor>" + strTrans + @"</Valor>");
            stb.Append(@"	</Identificador>");
            stb.Append(@"	<Componente Nome=""NFCE"">");
            stb.Append(@"		<Metodo Nome=""" + strAutorizador + @""">");
            stb.Append(@"			<Parametros>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>dados</Nome>");
            stb.Append(@"					<Valor>" + strEnvio + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>numeroSessao</Nome>");
            stb.Append(@"					<Valor>" + _numeroSessao + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>versaoDados</Nome>");
            stb.Append(@"					<Valor>" + strVersao + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>cUF</Nome>");
            stb.Append(@"					<Valor>" + _CodigoUF + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>NumeroNFCe</Nome>");
            stb.Append(@"					<Valor>" + strChaveNFCe + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>DataHoraNFCeGerado</Nome>");
            stb.Append(@"					<Valor>" + strDataEmissao + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>ValorNFCe</Nome>");
            stb.Append(@"					<Valor>" + strVNF + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"			</Parametros>");
            stb.Append(@"		</Metodo>");
            stb.Append(@"	</Componente>");
            stb.Append(@"</Integrador>");

            // Blocks the calling thread for up to about 63 seconds while waiting for the
            // integrator's reply file.
            XmlDocument xmlWSResult = EnviaXmlIntegrador(stb.ToString(), strTrans, "canc");

            // The reply payload is the text of the first Resposta element, a pipe-delimited string
            // read positionally like the device replies.
            strRetorno = xmlWSResult.DocumentElement.GetElementsByTagName("Resposta").Item(0).InnerText;
            if (strRetorno.Trim() == "") throw new Exception("NFCe em contingência. \nNão foi retornado nenhuma resposta pelo integrador fiscal.");

            string[] mtzResp = strRetorno.Split('|');
            // A reply whose field 3 contains "INTEGRADOR" in any letter case is treated as an
            // integrator-side failure, and its field 6 is shown raw in the exception.
            if (LeRetorno(mtzResp, 3).ToUpper().Contains("INTEGRADOR"))
            {
                throw new Exception("Não foi possível emitir o cancelamento da NFCe. \nRetorno do Integrador: " + LeRetorno(mtzResp, 6));
            }

            // On success field 6 is passed through Base64Decode; when the reply has fewer than
            // seven fields LeRetorno supplies "" for it.
            strXmlRetorno = clsFuncoes.Base64Decode(LeRetorno(mtzResp, 6));

            return strXmlRetorno;
        }
        #endregion
        #region EnviarCFeContingencia
        /// <summary>
        /// Sends an NFC-e authorization batch through the integrator in contingency, following the
        /// same build, send and parse sequence as EnviarCancCFeContingencia. It differs in the web
        /// service namespace, the authorizer method name and the position of the "dados" parameter.
        /// </summary>
        public string EnviarCFeContingencia(string strDirXmlLote, int tpAmb, int _cUF, int nNF, string chNF, string dhEmi, double vNF)
        {
            StringBuilder stb = new StringBuilder();

            XmlDocument xd = new XmlDocument();

            string strXmlRetorno = "";
            string strEnvio = "";
            string strChaveNFCe = "";
            string strAutorizador = "";
            string strTrans = "";
            string strVersao = "";
            int _CodigoUF = 0;

            xd.Load(strDirXmlLote);
            xd.RemoveChild(xd.FirstChild);
            strEnvio = xd.OuterXml;

            stb.Clear();
            stb.Append(@"<soap12:Envelope xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"" xmlns:soap12=""http://www.w3.org/2003/05/soap-envelope"">");
            stb.Append(@"<soap12:Body>");
            // The authorization namespace differs from the event namespace used for cancellations;
            // the wrapped batch must match the service it names.
            stb.Append(@"<nfeDadosMsg xmlns=""http://www.portalfiscal.inf.br/nfe/wsdl/NFeAutorizacao4"">");
            stb.Append((strEnvio ?? ""));
            stb.Append(@"</nfeDadosMsg>");
            stb.Append(@"</soap12:Body>");
            stb.Append(@"</soap12:Envelope>");
            strEnvio = stb.ToString();

            // tpAmb 1 selects "NfeAutorizacaoLote12"; every other value selects the "H"-prefixed
            // name, as in the cancellation method.
            strAutorizador = (tpAmb == 1 ? "NfeAutorizacaoLote12" : "HNfeAutorizacaoLote12");

            strTrans = nNF.ToString();
            strEnvio = clsFuncoes.Base64Encode(strEnvio);

            strVersao = "4.00";

            _CodigoUF = _cUF;
            strChaveNFCe = chNF;

            DateTime dtAux = Convert.ToDateTime(dhEmi);
            string strDataEmissao = string.Format("{0:yyyyMMddHHmmss}", dtAux);

            string strVNF = string.Format("{0:N2}", vNF);
            string _numeroSessao = GetNumeroSessao().ToString();

            // Here the encoded "dados" parameter is appended last, whereas the cancellation
            // message places it first.
            stb.Clear();
            stb.Append(@"<Integrador>");
            stb.Append(@"	<Identificador>");
            stb.Append(@"       <Valor>" + strTrans + @"</Valor>");
            stb.Append(@"	</Identificador>");
            stb.Append(@"	<Componente Nome=""NFCE"">");
            stb.Append(@"		<Metodo Nome=""" + strAutorizador + @""">");
            stb.Append(@"			<Parametros>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>numeroSessao</Nome>");
            stb.Append(@"					<Valor>" + _numeroSessao + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>versaoDados</Nome>");
            stb.Append(@"					<Valor>" + strVersao + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>cUF</Nome>");
            stb.Append(@"					<Valor>" + _CodigoUF + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>NumeroNFCe</Nome>");
            stb.Append(@"					<Valor>" + strChaveNFCe + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>DataHoraNFCeGerado</Nome>");
            stb.Append(@"					<Valor>" + strDataEmissao + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>ValorNFCe</Nome>");
            stb.Append(@"					<Valor>" + strVNF + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>dados</Nome>");
            stb.Append(@"					<Valor>" + strEnvio + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"			</Parametros>");
            stb.Append(@"		</Metodo>");
            stb.Append(@"	</Componente>");
            stb.Append(@"</Integrador>");

            // The "cfe" tag only changes the archived file names (…-cfe-env.xml and
            // …-cfe-ret.xml); matching still relies on the NFC-e number in Identificador.
            XmlDocument xmlWSResult = EnviaXmlIntegrador(stb.ToString(), strTrans, "cfe");

            strRetorno = xmlWSResult.DocumentElement.GetElementsByTagName("Resposta").Item(0).InnerText;
            if (strRetorno.Trim() == "") throw new Exception("NFCe em contingência. \nNão foi retornado nenhuma resposta pelo integrador fiscal.");

            string[] mtzResp = strRetorno.Split('|');
            if (LeRetorno(mtzResp, 3).ToUpper().Contains("INTEGRADOR"))
            {
                throw new Exception("Não foi possível emitir a NFCe. \nRetorno do Integrador: " + LeRetorno(mtzResp, 6));
            }

            strXmlRetorno = clsFuncoes.Base64Decode(LeRetorno(mtzResp, 6));

            return strXmlRetorno;
        }
        #endregion
        #region EnviarPagamento
        /// <summary>
        /// Asks the integrator's VFP-e component to start a card payment and returns
        /// "IdPagamento|Mensagem" from the reply. An Erro element, or a reply without Resposta,
        /// raises an exception instead.
        /// </summary>
        public string EnviarPagamento(string _ChvValidador, string _ChvRequisicao, string _Estabelecimento, string _SerialPos, string _Cnpj, double _IcmsBase, double _ValorVenda)
        {
            StringBuilder stb = new StringBuilder();

            // For payment calls the session number also serves as the Identificador, so two calls
            // in the same second would share one identifier.
            string _numeroSessao = GetNumeroSessao().ToString();

            string strChaveAcessoValidador = _ChvValidador;
            string strChaveRequisicao = _ChvRequisicao;
            string strEstabelecimento = _Estabelecimento;
            string strSerialPos = _SerialPos;
            string strCnpj = _Cnpj;
            string strIcmsBase = string.Format("{0:N2}", _IcmsBase);
            string strValorTotalVenda = string.Format("{0:N2}", _ValorVenda);

            // These five settings are fixed for every payment request: multiple payments on,
            // anti-fraud control off, currency BRL, origin "PDVNFCe", and no coupon issued by the
            // integrator.
            string strMultiplosPagamentos = "true";
            string strAntiFraude = "false";
            string strCodigoMoeda = "BRL";
            string strOrigemPagamento = "PDVNFCe";
            string strEmitirCupom = "false";

            stb.Clear();
            stb.Append(@"<Integrador>");
            stb.Append(@"	<Identificador>");
            // The session number placed here is the value EnviaXmlIntegrador compares against each
            // output file's Identificador text.
            stb.Append(@"     <Valor>" + _numeroSessao + @"</Valor>");
            stb.Append(@"	</Identificador>");
            stb.Append(@"	<Componente Nome=""VFP-e"">");
            stb.Append(@"		<Metodo Nome=""EnviarPagamento"">");
            stb.Append(@"			<Construtor>");
            stb.Append(@"				<Parametros>");
            stb.Append(@"					<Parametro>");
            stb.Append(@"						<Nome>chaveAcessoValidador</Nome>");
            stb.Append(@"                     <Valor>" + strChaveAcessoValidador + @"</Valor>");
            stb.Append(@"					</Parametro>");
            stb.Append(@"				</Parametros>");
            stb.Append(@"			</Construtor>");
            stb.Append(@"			<Parametros>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>ChaveRequisicao</Nome>");
            stb.Append(@"                 <Valor>" + strChaveRequisicao + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>Estabelecimento</Nome>");
            stb.Append(@"                 <Valor>" + strEstabelecimento + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>SerialPos</Nome>");
            stb.Append(@"                 <Valor>" + strSerialPos + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>Cnpj</Nome>");
            stb.Append(@"                 <Valor>" + strCnpj + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>IcmsBase</Nome>");
            stb.Append(@"                 <Valor>" + strIcmsBase + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>ValorTotalVenda</Nome>");
            stb.Append(@"                 <Valor>" + strValorTotalVenda + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>HabilitarMultiplosPagamentos</Nome>");
            stb.Append(@"                 <Valor>" + strMultiplosPagamentos + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>HabilitarControleAntiFraude</Nome>");
            stb.Append(@"                 <Valor>" + strAntiFraude + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>CodigoMoeda</Nome>");
            stb.Append(@"                 <Valor>" + strCodigoMoeda + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>OrigemPagamento</Nome>");
            stb.Append(@"                 <Valor>" + strOrigemPagamento + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>EmitirCupomNFCE</Nome>");
            stb.Append(@"                 <Valor>" + strEmitirCupom + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"			</Parametros>");
            stb.Append(@"		</Metodo>");
            stb.Append(@"	</Componente>");
            stb.Append(@"</Integrador>");

            XmlDocument xmlWSResult = EnviaXmlIntegrador(stb.ToString(), _numeroSessao, "pag");

            // An Erro element anywhere in the reply takes precedence; its Valor child text becomes
            // the exception message, and Resposta is not read.
            if (xmlWSResult.DocumentElement.GetElementsByTagName("Erro").Count > 0)
            {
                throw new Exception("Retorno do Integrador: \n" + xmlWSResult.DocumentElement.GetElementsByTagName("Erro").Item(0).SelectSingleNode("Valor").InnerText);
            }

            if (xmlWSResult.DocumentElement.GetElementsByTagName("Resposta").Count > 0)
            {
                XmlNode xnResp = xmlWSResult.DocumentElement.GetElementsByTagName("Resposta").Item(0);

                // Both child elements must exist under the first Resposta; the caller receives
                // them joined by '|' and can split them again on that character.
                return xnResp.SelectSingleNode("IdPagamento").InnerText + "|" + xnResp.SelectSingleNode("Mensagem").InnerText;
            }
            else
                throw new Exception("Envio de Pagamento. \nNão foi retornado nenhuma resposta pelo integrador fiscal.");
        }
        #endregion
        #region VerificarStatusValidador
        /// <summary>
        /// Queries the VFP-e validator for the payment identified by the queue id and returns ten
        /// reply fields joined by '|'. The order is authorization code, bin, card holder, expiry,
        /// institution, installments, last four digits, payment code, amount and type.
        /// </summary>
        public string VerificarStatusValidador(string _ChvValidador, string _idFila, string _Cnpj)
        {
            StringBuilder stb = new StringBuilder();

            string _numeroSessao = GetNumeroSessao().ToString();

            string strChaveAcessoValidador = _ChvValidador;
            string strIdFila = _idFila;
            string strCnpj = _Cnpj;

            stb.Clear();
            stb.Append(@"<Integrador>");
            stb.Append(@"	<Identificador>");
            stb.Append(@"     <Valor>" + _numeroSessao + @"</Valor>");
            stb.Append(@"	</Identificador>");
            stb.Append(@"	<Componente Nome=""VFP-e"">");
            stb.Append(@"		<Metodo Nome=""VerificarStatusValidador"">");
            stb.Append(@"			<Construtor>");
            stb.Append(@"				<Parametros>");
            stb.Append(@"					<Parametro>");
            stb.Append(@"						<Nome>chaveAcessoValidador</Nome>");
            stb.Append(@"                     <Valor>" + strChaveAcessoValidador + @"</Valor>");
            stb.Append(@"					</Parametro>");
            stb.Append(@"				</Parametros>");
            stb.Append(@"			</Construtor>");
            stb.Append(@"			<Parametros>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>idFila</Nome>");
            stb.Append(@"                 <Valor>" + strIdFila + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>cnpj</Nome>");
            stb.Append(@"                 <Valor>" + strCnpj + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"			</Parametros>");
            stb.Append(@"		</Metodo>");
            stb.Append(@"	</Componente>");
            stb.Append(@"</Integrador>");

            // The "conspag" tag only names the archived request and reply files; it does not
            // affect matching or parsing.
            XmlDocument xmlWSResult = EnviaXmlIntegrador(stb.ToString(), _numeroSessao, "conspag");

            if (xmlWSResult.DocumentElement.GetElementsByTagName("Erro").Count > 0)
            {
                throw new Exception("Retorno do Integrador: \n" + xmlWSResult.DocumentElement.GetElementsByTagName("Erro").Item(0).SelectSingleNode("Valor").InnerText);
            }
            if (xmlWSResult.DocumentElement.GetElementsByTagName("Resposta").Count > 0)
            {
                XmlNode xnResp = xmlWSResult.DocumentElement.GetElementsByTagName("Resposta").Item(0);

                // Each of the ten child elements must be present under the first Resposta; the
                // joined order differs from the parameter order of EnviarStatusPagamento, so
                // callers must split by this order.
                return xnResp.SelectSingleNode("CodigoAutorizacao").InnerText + "|" +
                       xnResp.SelectSingleNode("Bin").InnerText + "|" +
                       xnResp.SelectSingleNode("DonoCartao").InnerText + "|" +
                       xnResp.SelectSingleNode("DataExpiracao").InnerText + "|" +
                       xnResp.SelectSingleNode("InstituicaoFinanceira").InnerText + "|" +
                       xnResp.SelectSingleNode("Parcelas").InnerText + "|" +
                       xnResp.SelectSingleNode("UltimosQuatroDigitos").InnerText + "|" +
                       xnResp.SelectSingleNode("CodigoPagamento").InnerText + "|" +
                       xnResp.SelectSingleNode("ValorPagamento").InnerText + "|" +
                       xnResp.SelectSingleNode("Tipo").InnerText;
            }
            else
                throw new Exception("Verifica status Validador. \nNão foi retornado nenhuma resposta pelo integrador fiscal.");
        }
        #endregion
        #region RespostaFiscal
        /// <summary>
        /// Sends the fiscal response for a card payment (NSU, approval number, brand, acquirer,
        /// access key and print text) to VFP-e. Returns the trimmed text of the reply's retorno
        /// element, or throws when the reply reports an error.
        /// </summary>
        public string RespostaFiscal(string _ChvValidador, string _idFila, string _ChvAcesso, string _Cnpj, string _nsu, string _nrAutorizacao, string _bandeira, string _adquirente, string _nrDoc, string _ImpressaoFiscal)
        {
            StringBuilder stb = new StringBuilder();

            string _numeroSessao = GetNumeroSessao().ToString();

            string strChaveAcessoValidador = _ChvValidador;
            string strIdFila = _idFila;
            string strChaveAcesso = _ChvAcesso;
            string strNsu = _nsu;
            string strNumeroAutorizacao = _nrAutorizacao;
            string strBandeira = _bandeira;
            string strAdquirente = _adquirente;
            string strCnpj = _Cnpj;
            string strImpressaoFiscal = _ImpressaoFiscal;
            string strNumeroDocumento = _nrDoc;

            // Only an exact empty string is replaced with the default print text; a null value is
            // left as is and concatenated as empty.
            if (strImpressaoFiscal == "") strImpressaoFiscal = "Impressao fiscal";

            stb.Clear();
            stb.Append(@"<Integrador>");
            stb.Append(@"	<Identificador>");
            stb.Append(@"     <Valor>" + _numeroSessao + @"</Valor>");
            stb.Append(@"	</Identificador>");
            stb.Append(@"	<Componente Nome=""VFP-e"">");
            stb.Append(@"		<Metodo Nome=""RespostaFiscal"">");
            stb.Append(@"			<Construtor>");
            stb.Append(@"				<Parametros>");
            stb.Append(@"					<Parametro>");
            stb.Append(@"						<Nome>chaveAcessoValidador</Nome>");
            stb.Append(@"                     <Valor>" + strChaveAcessoValidador + @"</Valor>");
            stb.Append(@"					</Parametro>");
            stb.Append(@"				</Parametros>");
            stb.Append(@"			</Construtor>");
            stb.Append(@"			<Parametros>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>idFila</Nome>");
            stb.Append(@"                 <Valor>" + strIdFila + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>ChaveAcesso</Nome>");
            stb.Append(@"                 <Valor>" + strChaveAcesso + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>Nsu</Nome>");
            stb.Append(@"                 <Valor>" + strNsu + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>NumerodeAprovacao</Nome>");
            stb.Append(@"                 <Valor>" + strNumeroAutorizacao + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>Bandeira</Nome>");
            stb.Append(@"                 <Valor>" + strBandeira + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>Adquirente</Nome>");
            stb.Append(@"                 <Valor>" + strAdquirente + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>Cnpj</Nome>");
            stb.Append(@"                 <Valor>" + strCnpj + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>ImpressaoFiscal</Nome>");
            // The print text goes inside CDATA, so line breaks and characters such as '<' or '&'
            // in a receipt survive LoadXml without escaping.
            stb.Append(@"                 <Valor><![CDATA[" + strImpressaoFiscal + @"]]></Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>NumeroDocumento</Nome>");
            stb.Append(@"                 <Valor>" + strNumeroDocumento + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"			</Parametros>");
            stb.Append(@"		</Metodo>");
            stb.Append(@"	</Componente>");
            stb.Append(@"</Integrador>");

            XmlDocument xmlWSResult = EnviaXmlIntegrador(stb.ToString(), _numeroSessao, "respfisc");

            if (xmlWSResult.DocumentElement.GetElementsByTagName("Erro").Count > 0)
            {
                throw new Exception("Retorno do Integrador: \n" + xmlWSResult.DocumentElement.GetElementsByTagName("Erro").Item(0).SelectSingleNode("Valor").InnerText);
            }

            // Checked after Erro: an IntegradorResposta whose Codigo is "EE" makes the retorno
            // text of the first Resposta the exception message.
            if (xmlWSResult.DocumentElement.GetElementsByTagName("IntegradorResposta").Count > 0)
            {
                if (xmlWSResult.DocumentElement.GetElementsByTagName("IntegradorResposta").Item(0).SelectSingleNode("Codigo").InnerText == "EE")
                {
                    throw new Exception(xmlWSResult.DocumentElement.GetElementsByTagName("Resposta").Item(0).SelectSingleNode("retorno").InnerText);
                }
            }

            // Reached when there is no Erro and no "EE" code; the retorno text is trimmed because
            // the integrator may pad it with whitespace.
            if (xmlWSResult.DocumentElement.GetElementsByTagName("Resposta").Count > 0)
            {
                XmlNode xnResp = xmlWSResult.DocumentElement.GetElementsByTagName("Resposta").Item(0);

                return xnResp.SelectSingleNode("retorno").InnerText.Trim();
            }
            else
                throw new Exception("Resposta Fiscal. \nNão foi retornado nenhuma resposta pelo integrador fiscal.");
        }
        #endregion
        #region EnviarStatusPagamento
        /// <summary>
        /// Reports the outcome of a card payment (authorization, card data, installments, amount,
        /// type) back to VFP-e for a queue id. Errors are checked in the same order as
        /// RespostaFiscal, and it returns the trimmed retorno text.
        /// </summary>
        public string EnviarStatusPagamento(string _ChvValidador, string _idFila, string _cdAutr, string _bin, string _donoCartao, string _dtExp, string _instFinan, string _parc, string _cdPag, string _valorPag, string _tipo, string _ultDig)
        {
            StringBuilder stb = new StringBuilder();

            string _numeroSessao = GetNumeroSessao().ToString();

            string strChaveAcessoValidador = _ChvValidador;
            string strCodigoAutorizacao = _cdAutr;
            string strBin = _bin;
            string strDonoCartao = _donoCartao;
            string strDataExpiracao = _dtExp;
            string strInstFinanceira = _instFinan;
            string strParcelas = _parc;
            string strCodigoPagamento = _cdPag;
            string strValorPagamento = _valorPag;
            string strIdFila = _idFila;
            string strTipo = _tipo;
            string strUltimos4Digitos = _ultDig;

            stb.Clear();
            stb.Append(@"<Integrador>");
            stb.Append(@"	<Identificador>");
            stb.Append(@"     <Valor>" + _numeroSessao + @"</Valor>");
            stb.Append(@"	</Identificador>");
            stb.Append(@"	<Componente Nome=""VFP-e"">");
            stb.Append(@"		<Metodo Nome=""EnviarStatusPagamento"">");
            stb.Append(@"			<Construtor>");
            stb.Append(@"				<Parametros>");
            stb.Append(@"					<Parametro>");
            stb.Append(@"						<Nome>chaveAcessoValidador</Nome>");
            stb.Append(@"                     <Valor>" + strChaveAcessoValidador + @"</Valor>");
            stb.Append(@"					</Parametro>");
            stb.Append(@"				</Parametros>");
            stb.Append(@"			</Construtor>");
            stb.Append(@"			<Parametros>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>CodigoAutorizacao</Nome>");
            stb.Append(@"                 <Valor>" + strCodigoAutorizacao + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>Bin</Nome>");
            stb.Append(@"                 <Valor>" + strBin + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>DonoCartao</Nome>");
            stb.Append(@"                 <Valor>" + strDonoCartao + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>DataExpiracao</Nome>");
            stb.Append(@"                 <Valor>" + strDataExpiracao + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>InstituicaoFinanceira</Nome>");
            stb.Append(@"                 <Valor>" + strInstFinanceira + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>Parcelas</Nome>");
            stb.Append(@"                 <Valor>" + strParcelas + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>CodigoPagamento</Nome>");
            stb.Append(@"                 <Valor>" + strCodigoPagamento + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>ValorPagamento</Nome>");
            stb.Append(@"                 <Valor>" + strValorPagamento + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>IdFila</Nome>");
            stb.Append(@"                 <Valor>" + strIdFila + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>Tipo</Nome>");
            stb.Append(@"                 <Valor>" + strTipo + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"				<Parametro>");
            stb.Append(@"					<Nome>UltimosQuatroDigitos</Nome>");
            stb.Append(@"                 <Valor>" + strUltimos4Digitos + @"</Valor>");
            stb.Append(@"				</Parametro>");
            stb.Append(@"			</Parametros>");
            stb.Append(@"		</Metodo>");
            stb.Append(@"	</Componente>");
            stb.Append(@"</Integrador>");

            // Values are sent as the caller's strings without formatting, unlike EnviarPagamento,
            // which formats its amounts with N2.
            XmlDocument xmlWSResult = EnviaXmlIntegrador(stb.ToString(), _numeroSessao, "stspag");

            if (xmlWSResult.DocumentElement.GetElementsByTagName("Erro").Count > 0)
            {
                throw new Exception("Retorno do Integrador: \n" + xmlWSResult.DocumentElement.GetElementsByTagName("Erro").Item(0).SelectSingleNode("Valor").InnerText);
            }

            if (xmlWSResult.DocumentElement.GetElementsByTagName("IntegradorResposta").Count > 0)
            {
                if (xmlWSResult.DocumentElement.GetElementsByTagName("IntegradorResposta").Item(0).SelectSingleNode("Codigo").InnerText == "EE")
                {
                    throw new Exception(xmlWSResult.DocumentElement.GetElementsByTagName("Resposta").Item(0).SelectSingleNode("retorno").InnerText);
                }
            }

            // Same success path as RespostaFiscal: the first Resposta must contain a retorno
            // element.
            if (xmlWSResult.DocumentElement.GetElementsByTagName("Resposta").Count > 0)
            {
                XmlNode xnResp = xmlWSResult.DocumentElement.GetElementsByTagName("Resposta").Item(0);

                return xnResp.SelectSingleNode("retorno").InnerText.Trim();
            }
            else
                throw new Exception("Envia status do pagamento. \nNão foi retornado nenhuma resposta pelo integrador fiscal.");
        }
        #endregion

        #region EnviaXmlIntegrador
        /// <summary>
        /// Performs one file-based exchange with the integrator. It archives the request, clears
        /// both integrator folders, copies the request into Input, then polls Output for an XML
        /// whose first Identificador element matches Identificador. The matching document is
        /// returned and its file is deleted.
        /// </summary>
        XmlDocument EnviaXmlIntegrador(string strXml, string Identificador, string strExt)
        {
            // Archives go to FolderXml/yyyyMMdd/MFe, so each day gets its own folder of request
            // and reply copies.
            string strArq = Path.Combine(this.FolderXml, string.Format("{0:yyyyMMdd}", DateTime.Now));
            // The name has second precision plus the strExt tag; two calls of the same kind in the
            // same second produce the same name, and File.Copy below throws when that target
            // already exists.
            string strAquivoEnvio = DateTime.Now.ToString("yyyyMMddHHmmss") + "-" + strExt + "-env.xml";

            // CreateDirectory would also create missing parents, so the two checks only avoid
            // redundant calls.
            if (!Directory.Exists(strArq)) Directory.CreateDirectory(strArq);
            if (!Directory.Exists(Path.Combine(strArq, "MFe"))) Directory.CreateDirectory(Path.Combine(strArq, "MFe"));
            strArq = Path.Combine(strArq, "MFe", strAquivoEnvio);

            XmlDocument xd = new XmlDocument();
            // Parsing the text here ensures only well-formed XML reaches the integrator; a
            // malformed message throws before anything is copied.
            xd.LoadXml(strXml);
            xd.Save(strArq);

            // The integrator folders are checked after the archive copy is saved, so a missing
            // folder still leaves the request on disk under FolderXml.
            if (!Directory.Exists(this.FolderInputMFe)) throw new Exception("Não foi encontrado a pasta Input dentro da pasta do integrador fiscal. \n\n" + this.FolderInputMFe);
            if (!Directory.Exists(this.FolderOutputMFe)) throw new Exception("Não foi encontrado a pasta Output dentro da pasta do integrador fiscal. \n\n" + this.FolderOutputMFe);
                
            // Both folders are cleared before sending, so replies left over from earlier exchanges
            // are not picked up by the polling loop below.
            clsFuncoes.DeletaArquivosMFe(this.FolderInputMFe);
            clsFuncoes.DeletaArquivosMFe(this.FolderOutputMFe);

            // The file keeps its archive name in the Input folder, for example 20…-pag-env.xml,
            // which the integrator picks up from there.
            File.Copy(strArq, Path.Combine(this.FolderInputMFe, strAquivoEnvio));

            DirectoryInfo di = new DirectoryInfo(this.FolderOutputMFe);
            // Runs 21 times (i from 0 to 20) with a 3-second sleep before each scan, so the method
            // waits about 63 seconds before giving up.
            for (int i = 0; i <= 20; i++)
            {
                // Sleeping before the first scan gives the integrator time to write its reply
                // before Output is first read.
                Thread.Sleep(3000);

                // Scans every XML file in Output on each pass; any file that cannot be loaded yet,
                // for example one still being written, is skipped by the empty catch and retried
                // on the next pass.
                foreach (FileInfo file in di.GetFiles("*.xml"))
                {
                    try
                    {
                        XmlDocument xdRet = new XmlDocument();
                        xdRet.Load(file.FullName);
                        // Each file that loads is saved over the -ret archive path before its
                        // identifier is checked, so the archive holds the last reply read.
                        xdRet.Save(strArq.Replace("-env", "-ret"));

                        if (xdRet.DocumentElement.GetElementsByTagName("Identificador").Count > 0)
                        {
                            // Compares the trimmed text of the first Identificador element
                            // anywhere in the reply with the value sent, e.g. the NFC-e number for
                            // contingency calls or the session number for payment calls.
                            if (xdRet.DocumentElement.GetElementsByTagName("Identificador").Item(0).InnerText.Trim() == Identificador)
                            {
                                // Deleting the matched reply keeps Output free of it for the next
                                // exchange; files with other identifiers stay until the next call
                                // clears the folder.
                                file.Delete();
                                return xdRet;
                            }
                        }
                    }
                    catch (Exception) { }
                }
            }
            // Reached when no matching reply appears within the 21 passes; the request stays
            // archived, and the copy in Input is left for the integrator.
            throw new Exception("Não foi localizado o arquivo de retorno do integrador fiscal.");
        }
        #endregion
    }
}
