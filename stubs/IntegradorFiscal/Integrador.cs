// Stand-in for the MF-e fiscal integrator (host program): watches the Input folder and, for each
// request XML, writes into the Output folder a reply with the same Identificador, computed from the
// request's component (NFCE or VFP-e), method and parameters. NFCE requests get the authority's
// answer built from the sent "dados"; VFP-e requests drive an emulated card validator whose payment
// queue lives while the process runs.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using System.Xml;
using System.Xml.Linq;

namespace IntegradorFiscal
{
    public class Integrador
    {
        static readonly XNamespace nfe = "http://www.portalfiscal.inf.br/nfe";

        class Pagamento
        {
            public string ChaveValidador, Cnpj, ChaveRequisicao, SerialPos, Valor;
            public string CodigoAutorizacao, Cartao, DataExpiracao, Bandeira;
            public string RespostaFiscal, Status;
        }

        readonly Dictionary<string, Pagamento> fila = new Dictionary<string, Pagamento>();
        readonly HashSet<string> autorizadas = new HashSet<string>();
        long sequencia;

        public string PastaInput { get; }
        public string PastaOutput { get; }

        public Integrador(string pastaInput, string pastaOutput)
        {
            PastaInput = Path.GetFullPath(pastaInput);
            PastaOutput = Path.GetFullPath(pastaOutput);
            Directory.CreateDirectory(PastaInput);
            Directory.CreateDirectory(PastaOutput);
        }

        /// <summary>Polls the Input folder until cancelled, answering each request file once.</summary>
        public void Executar(CancellationToken cancelar)
        {
            while (!cancelar.IsCancellationRequested)
            {
                foreach (string arquivo in Directory.GetFiles(PastaInput, "*.xml"))
                {
                    XDocument pedido;
                    try { pedido = XDocument.Load(arquivo); }
                    catch (Exception) { continue; } // still being written: read it on the next pass

                    XDocument resposta = Responder(pedido);
                    string destino = Path.Combine(PastaOutput, Path.GetFileNameWithoutExtension(arquivo).Replace("-env", "") + "-resp.xml");
                    resposta.Save(destino + ".tmp");
                    File.Move(destino + ".tmp", destino, true);
                    try { File.Delete(arquivo); } catch (IOException) { }
                    Console.WriteLine("Respondido: " + Path.GetFileName(arquivo) + " -> " + Path.GetFileName(destino));
                }
                cancelar.WaitHandle.WaitOne(200);
            }
        }

        XDocument Responder(XDocument pedido)
        {
            XElement raiz = pedido.Root;
            string identificador = raiz.Element("Identificador")?.Value.Trim() ?? "";
            XElement componente = raiz.Element("Componente");
            XElement metodo = componente?.Element("Metodo");
            string nomeComponente = (string)componente?.Attribute("Nome") ?? "";
            string nomeMetodo = (string)metodo?.Attribute("Nome") ?? "";

            var parametros = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            if (metodo != null)
                foreach (XElement p in metodo.Descendants("Parametro"))
                    parametros[p.Element("Nome")?.Value.Trim() ?? ""] = p.Element("Valor")?.Value.Trim() ?? "";

            List<XElement> corpo;
            try
            {
                if (nomeComponente == "NFCE" && (nomeMetodo == "NfeAutorizacaoLote12" || nomeMetodo == "HNfeAutorizacaoLote12" || nomeMetodo == "RecepcaoEvento" || nomeMetodo == "HRecepcaoEvento"))
                    corpo = Nfce(nomeMetodo, parametros);
                else if (nomeComponente == "VFP-e")
                    corpo = Vfpe(nomeMetodo, parametros);
                else
                    throw new FalhaIntegrador("Componente/método desconhecido: " + nomeComponente + "." + nomeMetodo);
            }
            catch (FalhaIntegrador ex)
            {
                corpo = new List<XElement> { new XElement("Erro", new XElement("Valor", ex.Message)) };
            }

            return new XDocument(new XElement("Integrador",
                new XElement("Identificador", new XElement("Valor", identificador)),
                corpo));
        }

        class FalhaIntegrador : Exception
        {
            public FalhaIntegrador(string mensagem) : base(mensagem) { }
        }

        static string Parametro(Dictionary<string, string> parametros, string nome)
        {
            if (!parametros.TryGetValue(nome, out string valor) || valor == "")
                throw new FalhaIntegrador("Parâmetro obrigatório não informado: " + nome);
            return valor;
        }

        static List<XElement> Processado(params object[] resposta)
        {
            return new List<XElement>
            {
                new XElement("IntegradorResposta", new XElement("Codigo", "AP"), new XElement("Valor", "Arquivo processado")),
                new XElement("Resposta", resposta)
            };
        }

        #region NFCE
        /// <summary>
        /// Reply text: numeroSessao|cStat|xMotivo|mensagem|cUF|versaoDados|Base64 of the authority's
        /// answer; when the integrator rejects the request, field 3 names it and field 6 holds the reason.
        /// </summary>
        List<XElement> Nfce(string metodo, Dictionary<string, string> parametros)
        {
            parametros.TryGetValue("numeroSessao", out string sessao);
            parametros.TryGetValue("cUF", out string cUF);
            parametros.TryGetValue("versaoDados", out string versao);
            string retorno;
            try
            {
                bool evento = metodo.EndsWith("RecepcaoEvento");
                string tpAmb = metodo.StartsWith("H") ? "2" : "1";
                string chave = Parametro(parametros, "NumeroNFCe");
                Parametro(parametros, "cUF");
                XElement dados = LerDados(Parametro(parametros, "dados"));

                XElement ret = evento ? RetornoEvento(dados, tpAmb, cUF, chave) : RetornoAutorizacao(dados, tpAmb, cUF, chave);
                string cStat = ret.Element(nfe + "cStat").Value, xMotivo = ret.Element(nfe + "xMotivo").Value;
                string resposta = Convert.ToBase64String(Encoding.UTF8.GetBytes(ret.ToString(SaveOptions.DisableFormatting)));
                retorno = string.Join("|", sessao, cStat, xMotivo, "Processado pela SEFAZ", cUF, versao, resposta);
            }
            catch (FalhaIntegrador ex)
            {
                retorno = string.Join("|", sessao, "999", "", "Rejeitado pelo Integrador Fiscal", cUF, versao, ex.Message);
            }
            return Processado(new XElement("retorno", retorno));
        }

        /// <summary>Decodes the Base64 SOAP envelope and returns the content of nfeDadosMsg.</summary>
        static XElement LerDados(string dados)
        {
            try
            {
                XElement envelope = XElement.Parse(Encoding.UTF8.GetString(Convert.FromBase64String(dados)));
                XElement msg = envelope.Descendants().FirstOrDefault(e => e.Name.LocalName == "nfeDadosMsg");
                if (msg == null) throw new FalhaIntegrador("Envelope SOAP sem nfeDadosMsg.");
                return msg;
            }
            catch (FormatException) { throw new FalhaIntegrador("Parâmetro dados não está em Base64."); }
            catch (XmlException ex) { throw new FalhaIntegrador("Parâmetro dados não é um XML válido: " + ex.Message); }
        }

        string Protocolo(string cUF)
        {
            // The protocol number comes from a local counter and the current year. The real one is
            // issued by the authority.
            return "1" + (cUF ?? "").PadLeft(2, '0') + DateTime.Now.ToString("yy") + (++sequencia).ToString("0000000000");
        }

        static string Agora()
        {
            return DateTime.Now.ToString("yyyy-MM-ddTHH:mm:sszzz");
        }

        /// <summary>The batch's protocol: one protNFe per NF-e in the sent batch.</summary>
        XElement RetornoAutorizacao(XElement dados, string tpAmb, string cUF, string chave)
        {
            var notas = dados.Descendants(nfe + "infNFe").ToList();
            if (notas.Count == 0) throw new FalhaIntegrador("Nenhuma NF-e encontrada no lote enviado.");
            var chaves = notas.Select(n => ((string)n.Attribute("Id") ?? "").Replace("NFe", "")).ToList();
            if (!chaves.Contains(chave)) throw new FalhaIntegrador("A chave " + chave + " não consta no lote enviado.");

            string dhRecbto = Agora();
            var ret = new XElement(nfe + "retEnviNFe", new XAttribute("versao", "4.00"),
                new XElement(nfe + "tpAmb", tpAmb),
                new XElement(nfe + "verAplic", "IntegradorFiscal"),
                new XElement(nfe + "cStat", "104"),
                new XElement(nfe + "xMotivo", "Lote processado"),
                new XElement(nfe + "cUF", cUF),
                new XElement(nfe + "dhRecbto", dhRecbto));
            // Every infNFe in the batch is authorized with cStat 100, with no check of schema,
            // signature or earlier use of the key. The real authority validates the NF-e and can
            // reject it.
            using (SHA1 sha1 = SHA1.Create())
            {
                for (int i = 0; i < notas.Count; i++)
                {
                    string digVal = Convert.ToBase64String(sha1.ComputeHash(Encoding.UTF8.GetBytes(notas[i].ToString(SaveOptions.DisableFormatting))));
                    autorizadas.Add(chaves[i]);
                    ret.Add(new XElement(nfe + "protNFe", new XAttribute("versao", "4.00"),
                        new XElement(nfe + "infProt",
                            new XElement(nfe + "tpAmb", tpAmb),
                            new XElement(nfe + "verAplic", "IntegradorFiscal"),
                            new XElement(nfe + "chNFe", chaves[i]),
                            new XElement(nfe + "dhRecbto", dhRecbto),
                            new XElement(nfe + "nProt", Protocolo(cUF)),
                            new XElement(nfe + "digVal", digVal),
                            new XElement(nfe + "cStat", "100"),
                            new XElement(nfe + "xMotivo", "Autorizado o uso da NF-e"))));
                }
            }
            return ret;
        }

        /// <summary>The event registration: one retEvento per event; an unknown NF-e key is rejected.</summary>
        XElement RetornoEvento(XElement dados, string tpAmb, string cUF, string chave)
        {
            var eventos = dados.Descendants(nfe + "infEvento").ToList();
            if (eventos.Count == 0) throw new FalhaIntegrador("Nenhum evento encontrado no lote enviado.");
            if (!eventos.Any(e => (string)e.Element(nfe + "chNFe") == chave)) throw new FalhaIntegrador("A chave " + chave + " não consta no evento enviado.");

            var ret = new XElement(nfe + "retEnvEvento", new XAttribute("versao", "1.00"),
                new XElement(nfe + "idLote", (string)dados.Descendants(nfe + "idLote").FirstOrDefault() ?? ""),
                new XElement(nfe + "tpAmb", tpAmb),
                new XElement(nfe + "verAplic", "IntegradorFiscal"),
                new XElement(nfe + "cOrgao", cUF),
                new XElement(nfe + "cStat", "128"),
                new XElement(nfe + "xMotivo", "Lote de evento processado"));
            foreach (XElement ev in eventos)
            {
                string chNFe = (string)ev.Element(nfe + "chNFe") ?? "";
                bool conhecida = autorizadas.Contains(chNFe);
                string descricao = (string)ev.Element(nfe + "detEvento")?.Element(nfe + "descEvento") ?? "Evento";
                ret.Add(new XElement(nfe + "retEvento", new XAttribute("versao", "1.00"),
                    new XElement(nfe + "infEvento",
                        new XElement(nfe + "tpAmb", tpAmb),
                        new XElement(nfe + "verAplic", "IntegradorFiscal"),
                        new XElement(nfe + "cOrgao", (string)ev.Element(nfe + "cOrgao") ?? cUF),
                        new XElement(nfe + "cStat", conhecida ? "135" : "217"),
                        new XElement(nfe + "xMotivo", conhecida ? "Evento registrado e vinculado a NF-e" : "Rejeição: NF-e não consta na base de dados da SEFAZ"),
                        new XElement(nfe + "chNFe", chNFe),
                        new XElement(nfe + "tpEvento", (string)ev.Element(nfe + "tpEvento") ?? ""),
                        new XElement(nfe + "xEvento", descricao + " registrado"),
                        new XElement(nfe + "nSeqEvento", (string)ev.Element(nfe + "nSeqEvento") ?? "1"),
                        new XElement(nfe + "dhRegEvento", Agora()),
                        conhecida ? new XElement(nfe + "nProt", Protocolo(cUF)) : null)));
            }
            return ret;
        }
        #endregion

        #region VFP-e
        List<XElement> Vfpe(string metodo, Dictionary<string, string> parametros)
        {
            string chaveValidador = Parametro(parametros, "chaveAcessoValidador");
            switch (metodo)
            {
                case "EnviarPagamento":
                {
                    // The emulated POS reads a card: its number is derived from the request.
                    var pag = new Pagamento
                    {
                        ChaveValidador = chaveValidador,
                        ChaveRequisicao = Parametro(parametros, "ChaveRequisicao"),
                        Cnpj = Parametro(parametros, "Cnpj"),
                        Valor = Parametro(parametros, "ValorTotalVenda"),
                        SerialPos = parametros.TryGetValue("SerialPos", out string serial) ? serial : "",
                        DataExpiracao = DateTime.Now.AddYears(3).ToString("MM/yy"),
                    };
                    string id = (fila.Count + 1).ToString();
                    string digitos = Digitos(pag.SerialPos + "|" + pag.ChaveRequisicao + "|" + id, 22);
                    pag.Cartao = (digitos[0] < '5' ? "4" : "5") + digitos.Substring(1, 15);
                    pag.Bandeira = pag.Cartao[0] == '4' ? "VISA" : "MASTERCARD";
                    pag.CodigoAutorizacao = digitos.Substring(16, 6);
                    fila[id] = pag;
                    return Processado(new XElement("IdPagamento", id),
                        new XElement("Mensagem", "Pagamento de " + pag.Valor + " enviado ao POS " + pag.SerialPos),
                        new XElement("StatusPagamento", "Aguardando"));
                }
                case "VerificarStatusValidador":
                {
                    Pagamento pag = Buscar(parametros, chaveValidador, true);
                    if (pag.Cnpj != Parametro(parametros, "cnpj")) throw new FalhaIntegrador("O pagamento não pertence ao CNPJ informado.");
                    return Processado(
                        new XElement("CodigoAutorizacao", pag.CodigoAutorizacao),
                        new XElement("Bin", pag.Cartao.Substring(0, 6)),
                        new XElement("DonoCartao", "PORTADOR " + pag.Cartao.Substring(12)),
                        new XElement("DataExpiracao", pag.DataExpiracao),
                        new XElement("InstituicaoFinanceira", pag.Bandeira),
                        new XElement("Parcelas", "1"),
                        new XElement("UltimosQuatroDigitos", pag.Cartao.Substring(12)),
                        new XElement("CodigoPagamento", pag.ChaveRequisicao),
                        new XElement("ValorPagamento", pag.Valor),
                        new XElement("Tipo", "1"));
                }
                case "RespostaFiscal":
                {
                    Pagamento pag = Buscar(parametros, chaveValidador, false);
                    if (pag == null) return Recusado("Fila " + parametros["idFila"] + " não encontrada no validador.");
                    pag.RespostaFiscal = Parametro(parametros, "ChaveAcesso");
                    return Processado(new XElement("retorno", Digitos(pag.RespostaFiscal + "|" + parametros["idFila"], 9)));
                }
                case "EnviarStatusPagamento":
                {
                    Pagamento pag = Buscar(parametros, chaveValidador, false);
                    if (pag == null) return Recusado("Fila " + parametros["idFila"] + " não encontrada no validador.");
                    if (Parametro(parametros, "CodigoAutorizacao") != pag.CodigoAutorizacao || parametros.GetValueOrDefault("ValorPagamento") != pag.Valor)
                        return Recusado("Os dados do pagamento não conferem com a fila " + parametros["idFila"] + ".");
                    pag.Status = "Confirmado";
                    return Processado(new XElement("retorno", "Pagamento " + parametros["idFila"] + " " + pag.Status.ToLower()));
                }
                default:
                    throw new FalhaIntegrador("Método desconhecido no VFP-e: " + metodo);
            }
        }

        /// <summary>The queued payment for idFila, belonging to the same validator key.</summary>
        Pagamento Buscar(Dictionary<string, string> parametros, string chaveValidador, bool obrigatorio)
        {
            string id = Parametro(parametros, "idFila");
            if (fila.TryGetValue(id, out Pagamento pag) && pag.ChaveValidador == chaveValidador) return pag;
            if (obrigatorio) throw new FalhaIntegrador("Pagamento " + id + " não encontrado na fila do validador.");
            return null;
        }

        static List<XElement> Recusado(string mensagem)
        {
            return new List<XElement>
            {
                new XElement("IntegradorResposta", new XElement("Codigo", "EE"), new XElement("Valor", "Erro")),
                new XElement("Resposta", new XElement("retorno", mensagem))
            };
        }

        static string Digitos(string texto, int tamanho)
        {
            var sb = new StringBuilder();
            using (SHA256 sha = SHA256.Create())
                foreach (byte b in sha.ComputeHash(Encoding.UTF8.GetBytes(texto)))
                    sb.Append(b % 10);
            return sb.ToString(0, tamanho);
        }
        #endregion
    }
}
