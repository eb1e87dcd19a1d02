// Stand-in for the Unimake.SAT library's SAT and Abstract.SATBase: only the members DalteTia calls.
// Every maker is answered by the plain emulated device of stubs/satdevice (libsatemulador.so).
using System;
using System.Runtime.InteropServices;
using System.Threading;
using Unimake.SAT.Enuns;

namespace Unimake.SAT.Abstract
{
    public abstract class SATBase
    {
        const string Dispositivo = "satemulador";
        static int sessao = new Random().Next(999999);

        /// <summary>
        /// The maker argument is dropped here, so every instance sends its commands to the same
        /// satemulador library, whatever maker is passed; the real Unimake.SAT library uses the
        /// maker to pick that maker's own driver.
        /// </summary>
        protected SATBase(Fabricante fabricante, string codigoAtivacao)
        {
            CodigoAtivacao = codigoAtivacao;
        }

        public string CodigoAtivacao { get; }

        /// <summary>A new session number for each command.</summary>
        int Sessao => Interlocked.Increment(ref sessao) % 999999 + 1;

        static string R(IntPtr p) => Marshal.PtrToStringAnsi(p);

        [DllImport(Dispositivo, EntryPoint = "AssociarAssinatura")] static extern IntPtr NAssociarAssinatura(int s, string c, string cnpj, string assinatura);
        [DllImport(Dispositivo, EntryPoint = "AtivarSAT")] static extern IntPtr NAtivarSAT(int s, int sub, string c, string cnpj, int cUF);
        [DllImport(Dispositivo, EntryPoint = "AtualizarSoftwareSAT")] static extern IntPtr NAtualizarSoftwareSAT(int s, string c);
        [DllImport(Dispositivo, EntryPoint = "BloquearSAT")] static extern IntPtr NBloquearSAT(int s, string c);
        [DllImport(Dispositivo, EntryPoint = "CancelarUltimaVenda")] static extern IntPtr NCancelarUltimaVenda(int s, string c, string chave, string dados);
        [DllImport(Dispositivo, EntryPoint = "ConfigurarInterfaceDeRede")] static extern IntPtr NConfigurarInterfaceDeRede(int s, string c, string dados);
        [DllImport(Dispositivo, EntryPoint = "ConsultarNumeroSessao")] static extern IntPtr NConsultarNumeroSessao(int s, string c, int numero);
        [DllImport(Dispositivo, EntryPoint = "ConsultarSAT")] static extern IntPtr NConsultarSAT(int s);
        [DllImport(Dispositivo, EntryPoint = "ConsultarStatusOperacional")] static extern IntPtr NConsultarStatusOperacional(int s, string c);
        [DllImport(Dispositivo, EntryPoint = "DesbloquearSAT")] static extern IntPtr NDesbloquearSAT(int s, string c);
        [DllImport(Dispositivo, EntryPoint = "EnviarDadosVenda")] static extern IntPtr NEnviarDadosVenda(int s, string c, string dados);
        [DllImport(Dispositivo, EntryPoint = "ExtrairLogs")] static extern IntPtr NExtrairLogs(int s, string c);
        [DllImport(Dispositivo, EntryPoint = "TesteFimAFim")] static extern IntPtr NTesteFimAFim(int s, string c, string dados);
        [DllImport(Dispositivo, EntryPoint = "TrocarCodigoDeAtivacao")] static extern IntPtr NTrocarCodigoDeAtivacao(int s, string c, string opcao, string novo, string conf);

        public string AssociarAssinatura(string CNPJvalue, string assinaturaCNPJs) => R(NAssociarAssinatura(Sessao, CodigoAtivacao, CNPJvalue, assinaturaCNPJs));
        public string AtivarSAT(int subComando, string CNPJ, int cUF) => R(NAtivarSAT(Sessao, subComando, CodigoAtivacao, CNPJ, cUF));
        public string AtualizarSoftwareSAT() => R(NAtualizarSoftwareSAT(Sessao, CodigoAtivacao));
        public string BloquearSAT() => R(NBloquearSAT(Sessao, CodigoAtivacao));
        public string CancelarUltimaVenda(string chave, string dadosCancelamento) => R(NCancelarUltimaVenda(Sessao, CodigoAtivacao, chave, dadosCancelamento));
        public string ConfigurarInterfaceDeRede(string dadosConfiguracao) => R(NConfigurarInterfaceDeRede(Sessao, CodigoAtivacao, dadosConfiguracao));
        public string ConsultarNumeroSessao(int cNumeroDeSessao) => R(NConsultarNumeroSessao(Sessao, CodigoAtivacao, cNumeroDeSessao));
        public string ConsultarSAT() => R(NConsultarSAT(Sessao));
        public string ConsultarStatusOperacional() => R(NConsultarStatusOperacional(Sessao, CodigoAtivacao));
        public string DesbloquearSAT() => R(NDesbloquearSAT(Sessao, CodigoAtivacao));
        public string EnviarDadosVenda(string dadosVenda) => R(NEnviarDadosVenda(Sessao, CodigoAtivacao, dadosVenda));
        public string ExtrairLogs() => R(NExtrairLogs(Sessao, CodigoAtivacao));
        public string TesteFimAFim(string dadosVenda) => R(NTesteFimAFim(Sessao, CodigoAtivacao, dadosVenda));
        public string TrocarCodigoDeAtivacao(string opcao, string novoCodigo, string confNovoCodigo) => R(NTrocarCodigoDeAtivacao(Sessao, CodigoAtivacao, opcao, novoCodigo, confNovoCodigo));
    }
}

namespace Unimake.SAT
{
    public class SAT : Abstract.SATBase
    {
        public SAT(Fabricante fabricante, string codigoAtivacao) : base(fabricante, codigoAtivacao) { }
    }
}
