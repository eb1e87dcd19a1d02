using DalteTia.Basicos;
using Unimake.SAT.Abstract;
using Unimake.SAT.Enuns;

namespace DalteTia.Classes {
    /// <summary>
    /// Classe para invocar o SAT Inteligente
    /// </summary>
    public class IxledorSat {

        /// <summary>
        /// Fabricante do SAT
        /// </summary>
        protected IxledorFabricante FabricanteIxledor { get; set; }

        /// <summary>
        /// Código de ativação do SAT
        /// </summary>
        protected string CodigoAtivacao { get; set; }

        /// <summary>
        /// RetornaInstanciaSAT sets exactly one of this field and _ServicoIxledorDLL. Both are
        /// private and set nowhere else, so the other stays null for the life of the object.
        /// </summary>
        private SATBase _ServicoDLL = null;

        private IxledorSATBase _ServicoIxledorDLL = null;

        /// <summary>
        /// Construtor da classe
        /// </summary>
        /// <param name="fabricante">Fabricante do SAT</param>
        /// <param name="codigoAtivacao">Código de ativação do SAT</param>
        public IxledorSat(IxledorFabricante fabricante, string codigoAtivacao) {
            // Both values must be assigned before RetornaInstanciaSAT runs, because it reads them
            // to build the driver.
            this.FabricanteIxledor = fabricante;
            this.CodigoAtivacao = codigoAtivacao;

            RetornaInstanciaSAT();
        }

        /// <summary>
        /// Associar assinatura do SAT Fiscal
        /// </summary>
        public string AssociarAssinatura(string CNPJvalue, string assinaturaCNPJs) => _ServicoIxledorDLL != null ? _ServicoIxledorDLL.AssociarAssinatura(CNPJvalue, assinaturaCNPJs) : _ServicoDLL.AssociarAssinatura(CNPJvalue, assinaturaCNPJs);

        /// <summary>
        /// Every wrapper picks its path by testing _ServicoIxledorDLL for null. A new command must
        /// use the same test, since only one of the two fields is ever set. The reply string is
        /// passed through unchanged.
        /// </summary>
        public string AtivarSAT(int subComando, string CNPJ, int cUF) => _ServicoIxledorDLL != null ? _ServicoIxledorDLL.AtivarSAT(subComando, CNPJ, cUF) : _ServicoDLL.AtivarSAT(subComando, CNPJ, cUF);

        public string AtualizarSoftwareSAT() => _ServicoIxledorDLL != null ? _ServicoIxledorDLL.AtualizarSoftwareSAT() : _ServicoDLL.AtualizarSoftwareSAT();

        public string BloquearSAT() => _ServicoIxledorDLL != null ? _ServicoIxledorDLL.BloquearSAT() : _ServicoDLL.BloquearSAT();

        public string CancelarUltimaVenda(string chave, string dadosCancelamento) => _ServicoIxledorDLL != null ? _ServicoIxledorDLL.CancelarUltimaVenda(chave, dadosCancelamento) : _ServicoDLL.CancelarUltimaVenda(chave, dadosCancelamento);

        public string ConfigurarInterfaceDeRede(string dadosConfiguracao) => _ServicoIxledorDLL != null ? _ServicoIxledorDLL.ConfigurarInterfaceDeRede(dadosConfiguracao) : _ServicoDLL.ConfigurarInterfaceDeRede(dadosConfiguracao);

        public string ConsultarNumeroSessao(int cNumeroDeSessao) => _ServicoIxledorDLL != null ? _ServicoIxledorDLL.ConsultarNumeroSessao(cNumeroDeSessao) : _ServicoDLL.ConsultarNumeroSessao(cNumeroDeSessao);

        public string ConsultarSAT() => _ServicoIxledorDLL != null ? _ServicoIxledorDLL.ConsultarSAT() : _ServicoDLL.ConsultarSAT();

        public string ConsultarStatusOperacional() => _ServicoIxledorDLL != null ? _ServicoIxledorDLL.ConsultarStatusOperacional() : _ServicoDLL.ConsultarStatusOperacional();

        public string DesbloquearSAT() => _ServicoIxledorDLL != null ? _ServicoIxledorDLL.DesbloquearSAT() : _ServicoDLL.DesbloquearSAT();

        public string EnviarDadosVenda(string dadosVenda) => _ServicoIxledorDLL != null ? _ServicoIxledorDLL.EnviarDadosVenda(dadosVenda) : _ServicoDLL.EnviarDadosVenda(dadosVenda);

        public string ExtrairLogs() => _ServicoIxledorDLL != null ? _ServicoIxledorDLL.ExtrairLogs() : _ServicoDLL.ExtrairLogs();

        public string TesteFimAFim(string dadosVenda) => _ServicoIxledorDLL != null ? _ServicoIxledorDLL.TesteFimAFim(dadosVenda) : _ServicoDLL.TesteFimAFim(dadosVenda);

        public string TrocarCodigoDeAtivacao(string opcao, string novoCodigo, string confNovoCodigo) => _ServicoIxledorDLL != null ? _ServicoIxledorDLL.TrocarCodigoDeAtivacao(opcao, novoCodigo, confNovoCodigo) : _ServicoDLL.TrocarCodigoDeAtivacao(opcao, novoCodigo, confNovoCodigo);

        /// <summary>
        /// GER_SAT and MFE go to the local P/Invoke classes, and every other maker goes to
        /// Unimake.SAT.SAT. A maker that gets its own class must be added as a case here, or it
        /// falls through to the library.
        /// </summary>
        private void RetornaInstanciaSAT() {
            switch (this.FabricanteIxledor) {
                case IxledorFabricante.GER_SAT:
                    _ServicoIxledorDLL = new GerSat(this.FabricanteIxledor, this.CodigoAtivacao);
                    break;
                case IxledorFabricante.MFE:
                    _ServicoIxledorDLL = new Mfe(this.FabricanteIxledor, this.CodigoAtivacao);
                    break;
                default:
                    // The library receives the value returned by clsFuncoes.ObtemFabricanteSAT,
                    // not the IxledorFabricante value itself.
                    _ServicoDLL = new Unimake.SAT.SAT(clsFuncoes.ObtemFabricanteSAT(this.FabricanteIxledor), this.CodigoAtivacao);
                    break;
            }
        }
    }
}
