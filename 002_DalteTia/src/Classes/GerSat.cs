/*
 * Sends SAT commands to the native GERSAT.dll library, and IxledorSat creates this class when the
 * manufacturer is GER_SAT. Each public override takes only the arguments of its command. It adds
 * the session number and activation code held by the base class, calls the matching native export,
 * and turns the returned pointer into a managed string with Marshal.PtrToStringAnsi. The reply
 * text is returned as it is, with no parsing or error check. Each export is bound by name at its
 * first call rather than when the object is built, so a missing DLL shows up as an exception from
 * the first command.
 */
using System;
using System.Runtime.InteropServices;
using Unimake.SAT.Abstract;

namespace DalteTia.Classes {
    /// <summary>
    /// Classe para enviar comandos para o SAT GERSAT
    /// </summary>
    public class GerSat : IxledorSATBase {

        /// <summary>
        /// Construtor da classe
        /// </summary>
        /// <param name="fabricante">Fabricante do SAT</param>
        /// <param name="codigoAtivacao">Código de ativação do SAT</param>
        public GerSat(IxledorFabricante fabricante, string codigoAtivacao) : base(fabricante, codigoAtivacao) { }

        #region DLL CPPLUGINMFE

        /// <summary>
        /// Each extern has the same name as a public override but takes the session number as an
        /// extra first parameter. The wrappers below reach the extern only because their argument
        /// count differs, so the two parameter lists must stay distinct or a wrapper would resolve
        /// to itself and recurse.
        /// </summary>
        [DllImport("GERSAT.dll", CallingConvention = CallingConvention.Cdecl)]
        private static extern IntPtr ConsultarSAT(int numeroSessao);

        [DllImport("GERSAT.dll", CallingConvention = CallingConvention.Cdecl)]
        private static extern IntPtr ConsultarStatusOperacional(int numeroSessao, string codigoDeAtivacao);

        /// <summary>
        /// The native order puts subComando before the activation code. The wrapper takes
        /// subComando, CNPJ and cUF and inserts the activation code between them. Arguments are
        /// matched by position only, so this order must follow the native export exactly.
        /// </summary>
        [DllImport("GERSAT.dll", CallingConvention = CallingConvention.Cdecl)]
        private static extern IntPtr AtivarSAT(int numeroSessao, int subComando, string codigoDeAtivacao, string CNPJ, int cUF);

        [DllImport("GERSAT.dll", CallingConvention = CallingConvention.Cdecl)]
        private static extern IntPtr ComunicarCertificadoICPBRASIL(int numeroSessao, string codigoDeAtivacao, [MarshalAs(UnmanagedType.LPStr)] string certificado);

        [DllImport("GERSAT.dll", CallingConvention = CallingConvention.Cdecl)]
        private static extern IntPtr EnviarDadosVenda(int numeroSessao, string codigoDeAtivacao, string dadosVenda);

        [DllImport("GERSAT.dll", CallingConvention = CallingConvention.Cdecl)]
        private static extern IntPtr CancelarUltimaVenda(int numeroSessao, string codigoDeAtivacao, string chave, string dadosCancelamento);

        [DllImport("GERSAT.dll", CallingConvention = CallingConvention.Cdecl)]
        private static extern IntPtr TesteFimAFim(int numeroSessao, string codigoDeAtivacao, string dadosVenda);

        [DllImport("GERSAT.dll", CallingConvention = CallingConvention.Cdecl)]
        private static extern IntPtr ConsultarNumeroSessao(int numeroSessao, string codigoDeAtivacao, int cNumeroDeSessao);

        [DllImport("GERSAT.dll", CallingConvention = CallingConvention.Cdecl)]
        private static extern IntPtr ConfigurarInterfaceDeRede(int numeroSessao, string codigoDeAtivacao, string dadosConfiguracao);

        [DllImport("GERSAT.dll", CallingConvention = CallingConvention.Cdecl)]

        private static extern IntPtr AssociarAssinatura(int numeroSessao, string codigoDeAtivacao, string CNPJvalue, string assinaturaCNPJs);

        [DllImport("GERSAT.dll", CallingConvention = CallingConvention.Cdecl)]

        private static extern IntPtr AtualizarSoftwareSAT(int numeroSessao, string codigoDeAtivacao);

        [DllImport("GERSAT.dll", CallingConvention = CallingConvention.Cdecl)]

        private static extern IntPtr ExtrairLogs(int numeroSessao, string codigoDeAtivacao);

        [DllImport("GERSAT.dll", CallingConvention = CallingConvention.Cdecl)]

        private static extern IntPtr BloquearSAT(int numeroSessao, string codigoDeAtivacao);

        [DllImport("GERSAT.dll", CallingConvention = CallingConvention.Cdecl)]

        private static extern IntPtr DesbloquearSAT(int numeroSessao, string codigoDeAtivacao);

        /// <summary>
        /// The LPStr attributes spell out the same ANSI char* marshalling that the other string
        /// parameters already get from DllImport's default character set.
        /// </summary>
        [DllImport("GERSAT.dll", CallingConvention = CallingConvention.Cdecl)]
        private static extern IntPtr TrocarCodigoDeAtivacao(int numeroSessao, string codigoDeAtivacao, [MarshalAs(UnmanagedType.LPStr)] string opcao, [MarshalAs(UnmanagedType.LPStr)] string novoCodigo, [MarshalAs(UnmanagedType.LPStr)] string confNovoCodigo);

        /// <summary>
        /// Marshal.PtrToStringAnsi copies the native text up to its first zero byte; if the library
        /// returns a null pointer, the wrapper returns null instead of throwing.
        /// </summary>
        public override string AssociarAssinatura(string CNPJvalue, string assinaturaCNPJs) => Marshal.PtrToStringAnsi(AssociarAssinatura(this.NumeroSessao, this.CodigoAtivacao, CNPJvalue, assinaturaCNPJs));

        public override string AtivarSAT(int subComando, string CNPJ, int cUF) => Marshal.PtrToStringAnsi(AtivarSAT(this.NumeroSessao, subComando, this.CodigoAtivacao, CNPJ, cUF));

        public override string AtualizarSoftwareSAT() => Marshal.PtrToStringAnsi(AtualizarSoftwareSAT(this.NumeroSessao, this.CodigoAtivacao));

        public override string BloquearSAT() => Marshal.PtrToStringAnsi(BloquearSAT(this.NumeroSessao, this.CodigoAtivacao));

        public override string CancelarUltimaVenda(string chave, string dadosCancelamento) => Marshal.PtrToStringAnsi(CancelarUltimaVenda(this.NumeroSessao, this.CodigoAtivacao, chave, dadosCancelamento));

        public override string ConfigurarInterfaceDeRede(string dadosConfiguracao) => Marshal.PtrToStringAnsi(ConfigurarInterfaceDeRede(this.NumeroSessao, this.CodigoAtivacao, dadosConfiguracao));

        public override string ConsultarNumeroSessao(int cNumeroDeSessao) => Marshal.PtrToStringAnsi(ConsultarNumeroSessao(this.NumeroSessao, this.CodigoAtivacao, cNumeroDeSessao));

        /// <summary>
        /// ConsultarSAT is the only command whose native call receives the session number alone,
        /// without the activation code.
        /// </summary>
        public override string ConsultarSAT() => Marshal.PtrToStringAnsi(ConsultarSAT(NumeroSessao));

        public override string ConsultarStatusOperacional() => Marshal.PtrToStringAnsi(ConsultarStatusOperacional(this.NumeroSessao, this.CodigoAtivacao));

        public override string DesbloquearSAT() => Marshal.PtrToStringAnsi(DesbloquearSAT(this.NumeroSessao, this.CodigoAtivacao));

        public override string EnviarDadosVenda(string dadosVenda) => Marshal.PtrToStringAnsi(EnviarDadosVenda(this.NumeroSessao, this.CodigoAtivacao, dadosVenda));

        public override string ExtrairLogs() => Marshal.PtrToStringAnsi(ExtrairLogs(this.NumeroSessao, this.CodigoAtivacao));

        public override string TesteFimAFim(string dadosVenda) => Marshal.PtrToStringAnsi(TesteFimAFim(this.NumeroSessao, this.CodigoAtivacao, dadosVenda));

        /// <summary>
        /// opcao, novoCodigo and confNovoCodigo are passed straight through, and the stored
        /// CodigoAtivacao is sent as the current code. Nothing here replaces the stored code, even
        /// when the native call succeeds.
        /// </summary>
        public override string TrocarCodigoDeAtivacao(string opcao, string novoCodigo, string confNovoCodigo) => Marshal.PtrToStringAnsi(TrocarCodigoDeAtivacao(this.NumeroSessao, this.CodigoAtivacao, opcao, novoCodigo, confNovoCodigo));

        #endregion DLL CPPLUGINMFE

    }
}
