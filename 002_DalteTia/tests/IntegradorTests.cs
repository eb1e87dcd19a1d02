using DalteTia;
using System;
using System.IO;
using System.Threading;
using System.Threading.Tasks;
using Xunit;

namespace DalteTia.Tests
{
    /// <summary>Runs the IntegradorFiscal stand-in on a thread over temporary Input/Output folders.</summary>
    public class IntegradorFixture : IDisposable
    {
        /// <summary>
        /// The GUID makes the folder unique to this fixture, so parallel runs do not share request
        /// files.
        /// </summary>
        public readonly string Pasta = Path.Combine(Path.GetTempPath(), "integrador-" + Guid.NewGuid().ToString("N"));
        readonly CancellationTokenSource parar = new CancellationTokenSource();
        readonly Task execucao;

        public IntegradorFixture()
        {
            var integrador = new IntegradorFiscal.Integrador(Path.Combine(Pasta, "Input"), Path.Combine(Pasta, "Output"));
            // Executar keeps polling until the token is cancelled.
            execucao = Task.Run(() => integrador.Executar(parar.Token));
        }

        public clsDalteTia Dalte() => new clsDalteTia
        {
            FolderXml = Path.Combine(Pasta, "Xml"),
            FolderInputMFe = Path.Combine(Pasta, "Input"),
            FolderOutputMFe = Path.Combine(Pasta, "Output"),
        };

        public string Arquivo(string nome, string xml)
        {
            string caminho = Path.Combine(Pasta, nome);
            // Prepends a UTF-8 declaration to the given XML.
            File.WriteAllText(caminho, "<?xml version=\"1.0\" encoding=\"UTF-8\"?>" + xml);
            return caminho;
        }

        public void Dispose()
        {
            // The loop must be stopped and awaited before the folder is deleted. Otherwise the
            // integrator could still be writing into Output while it is removed.
            parar.Cancel();
            execucao.Wait();
            Directory.Delete(Pasta, true);
        }
    }

    public class IntegradorTests : IClassFixture<IntegradorFixture>
    {
        /// <summary>
        /// The nNF 421 appears inside this key.
        /// </summary>
        const string Chave = "35240512345678000199650010000004211000004215";
        const string Nfe = "<enviNFe xmlns=\"http://www.portalfiscal.inf.br/nfe\" versao=\"4.00\"><idLote>421</idLote><indSinc>1</indSinc>"
            + "<NFe><infNFe Id=\"NFe" + Chave + "\" versao=\"4.00\"><ide><cUF>35</cUF><mod>65</mod><nNF>421</nNF><tpEmis>9</tpEmis></ide></infNFe></NFe></enviNFe>";
        const string Canc = "<envEvento xmlns=\"http://www.portalfiscal.inf.br/nfe\" versao=\"1.00\"><idLote>1</idLote><evento versao=\"1.00\"><infEvento Id=\"ID110111" + Chave + "01\">"
            + "<cOrgao>35</cOrgao><tpAmb>2</tpAmb><chNFe>" + Chave + "</chNFe><tpEvento>110111</tpEvento><nSeqEvento>1</nSeqEvento>"
            + "<detEvento versao=\"1.00\"><descEvento>Cancelamento</descEvento><xJust>Venda desfeita pelo cliente</xJust></detEvento></infEvento></evento></envEvento>";
        readonly IntegradorFixture fx;

        public IntegradorTests(IntegradorFixture fx) { this.fx = fx; }

        [Fact]
        public void ContingenciaAutorizaECancelaNFCe()
        {
            string ret = fx.Dalte().EnviarCFeContingencia(fx.Arquivo("nfce.xml", Nfe), 2, 35, 421, Chave, "2024-05-10T10:00:00-03:00", 25.5);
            Assert.StartsWith("<retEnviNFe", ret);
            Assert.Contains("<chNFe>" + Chave + "</chNFe>", ret);
            Assert.Contains("<cStat>100</cStat>", ret);

            string retCanc = fx.Dalte().EnviarCancCFeContingencia(fx.Arquivo("canc.xml", Canc), 2, 35, 421, Chave, "2024-05-10T10:00:00-03:00", 25.5);
            Assert.StartsWith("<retEnvEvento", retCanc);
            Assert.Contains("<cStat>135</cStat>", retCanc);
        }

        [Fact]
        public void ContingenciaRecusadaPeloIntegradorLevantaMensagem()
        {
            // The file still carries the 421 key, so the altered key is not found in the batch and
            // the integrator refuses it.
            var ex = Assert.Throws<Exception>(() => fx.Dalte().EnviarCFeContingencia(fx.Arquivo("outra.xml", Nfe), 1, 35, 422, Chave.Replace("421", "422"), "2024-05-10T10:00:00-03:00", 10));
            Assert.StartsWith("Não foi possível emitir a NFCe.", ex.Message);
            Assert.Contains("não consta no lote", ex.Message);
        }

        [Fact]
        public void PagamentoValidadoERespondido()
        {
            clsDalteTia dalte = fx.Dalte();
            // The reply is the queue id and the message, separated by "|". The last amount, 25.5,
            // is the sale total that gets queued.
            string[] pag = dalte.EnviarPagamento("chave-val", "req-77", "loja1", "POS-01", "12345678000199", 20.0, 25.5).Split('|');
            Assert.Equal(2, pag.Length);
            Assert.Contains("POS-01", pag[1]);

            string[] cartao = dalte.VerificarStatusValidador("chave-val", pag[0], "12345678000199").Split('|');
            // The ten fields follow the reply's element order. Index 1 is the BIN, 6 the last four
            // digits, 7 the request key and 8 the amount.
            Assert.Equal(10, cartao.Length);
            Assert.Matches("^[0-9]{6}$", cartao[1]);
            Assert.Matches("^[0-9]{4}$", cartao[6]);
            // The amount returns formatted like {0:N2} in the current culture, for example "25,50"
            // under pt-BR.
            Assert.Equal(string.Format("{0:N2}", 25.5), cartao[8]);
            Assert.Equal("req-77", cartao[7]);

            // The fiscal answer is nine digits derived from the access key and the queue id.
            Assert.Matches("^[0-9]{9}$", dalte.RespostaFiscal("chave-val", pag[0], Chave, "12345678000199", "nsu1", cartao[0], cartao[4], "Rede", "421", ""));
            Assert.Equal("Pagamento " + pag[0] + " confirmado",
                dalte.EnviarStatusPagamento("chave-val", pag[0], cartao[0], cartao[1], cartao[2], cartao[3], cartao[4], cartao[5], cartao[7], cartao[8], cartao[9], cartao[6]));
        }

        [Fact]
        public void RespostasEEeErroLevantamMensagens()
        {
            // A queue id that was never created gets an EE reply, whose text becomes the exception
            // message.
            var ee = Assert.Throws<Exception>(() => fx.Dalte().RespostaFiscal("chave-val", "999", Chave, "12345678000199", "", "", "", "", "", ""));
            Assert.Equal("Fila 999 não encontrada no validador.", ee.Message);

            var erro = Assert.Throws<Exception>(() => fx.Dalte().VerificarStatusValidador("chave-val", "", "12345678000199"));
            // An empty idFila fails the required-parameter check, and the reply's Erro text comes
            // back prefixed.
            Assert.Equal("Retorno do Integrador: \nParâmetro obrigatório não informado: idFila", erro.Message);
        }

        [Fact]
        public void PastasAusentesLevantamMensagemAposArquivar()
        {
            clsDalteTia dalte = fx.Dalte();
            dalte.FolderXml = Path.Combine(fx.Pasta, "SemIntegrador");
            dalte.FolderInputMFe = Path.Combine(fx.Pasta, "NaoExiste");
            // The missing Input folder is reported only after the request was archived under
            // FolderXml, which is why one *-pag-env.xml file exists.
            var ex = Assert.Throws<Exception>(() => dalte.EnviarPagamento("c", "r", "e", "s", "1", 1, 1));
            Assert.StartsWith("Não foi encontrado a pasta Input", ex.Message);
            Assert.Single(Directory.GetFiles(dalte.FolderXml, "*-pag-env.xml", SearchOption.AllDirectories));
        }
    }
}
