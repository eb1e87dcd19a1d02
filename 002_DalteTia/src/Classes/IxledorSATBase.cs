using DalteTia.Basicos;
using System;
using System.Threading;

namespace DalteTia.Classes {
    /// <summary>
    /// Classe base dos SATs acionados pela DLL do próprio fabricante (GerSat, Mfe)
    /// </summary>
    public abstract class IxledorSATBase {

        private static int _sessao = new Random().Next(999999);

        /// <summary>
        /// Código de ativação do SAT
        /// </summary>
        protected string CodigoAtivacao { get; }

        /// <summary>
        /// Número de sessão: um novo a cada comando, de 1 a 999999
        /// </summary>
        protected int NumeroSessao => Interlocked.Increment(ref _sessao) % 999999 + 1;

        /// <summary>
        /// Construtor da classe: extrai as DLLs do fabricante antes do primeiro comando
        /// </summary>
        /// <param name="fabricante">Fabricante do SAT</param>
        /// <param name="codigoAtivacao">Código de ativação do SAT</param>
        protected IxledorSATBase(IxledorFabricante fabricante, string codigoAtivacao) {
            this.CodigoAtivacao = codigoAtivacao;
            clsFuncoes.LoadResource(fabricante, Environment.Is64BitProcess);
        }

        public abstract string AssociarAssinatura(string CNPJvalue, string assinaturaCNPJs);
        public abstract string AtivarSAT(int subComando, string CNPJ, int cUF);
        public abstract string AtualizarSoftwareSAT();
        public abstract string BloquearSAT();
        public abstract string CancelarUltimaVenda(string chave, string dadosCancelamento);
        public abstract string ConfigurarInterfaceDeRede(string dadosConfiguracao);
        public abstract string ConsultarNumeroSessao(int cNumeroDeSessao);
        public abstract string ConsultarSAT();
        public abstract string ConsultarStatusOperacional();
        public abstract string DesbloquearSAT();
        public abstract string EnviarDadosVenda(string dadosVenda);
        public abstract string ExtrairLogs();
        public abstract string TesteFimAFim(string dadosVenda);
        public abstract string TrocarCodigoDeAtivacao(string opcao, string novoCodigo, string confNovoCodigo);
    }
}
