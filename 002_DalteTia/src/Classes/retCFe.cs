/*
 * Holds the fields of a CFe reply as text. Every value, including the total, the date and the
 * session number, is a string with no parsing or validation.
 */
namespace DalteTia.Classes {

    /// <summary>
    /// Classe para retornar as informações aqui definidas
    /// </summary>
    public class retCFe {
        public string NumeroSessao { get; set; }
        public string Status { get; set; }
        public string Alerta { get; set; }
        public string Mensagem { get; set; }
        public string Codigo { get; set; }
        public string MensagemSEFAZ { get; set; }
        public string ArquivoCFe { get; set; }
        public string DataHoraEmis { get; set; }
        public string ChaveCFe { get; set; }
        /// <summary>
        /// The amount is kept as text, so any arithmetic needs the caller to parse it first.
        /// </summary>
        public string ValorTotalCFe { get; set; }
        public string CPFCNPJ { get; set; }
        public string QrCode { get; set; }

        /// <summary>
        /// Construtor da Classe
        /// </summary>
        public retCFe() {
            // All twelve properties start as string.Empty, so a new instance gives an empty string
            // rather than null for any field not yet assigned.
            this.NumeroSessao = string.Empty;
            this.Status = string.Empty;
            this.Alerta = string.Empty;
            this.Mensagem = string.Empty;
            this.Codigo = string.Empty;
            this.MensagemSEFAZ = string.Empty;
            this.ArquivoCFe = string.Empty;
            this.DataHoraEmis = string.Empty;
            this.ChaveCFe = string.Empty;
            this.ValorTotalCFe = string.Empty;
            this.CPFCNPJ = string.Empty;
            this.QrCode = string.Empty;
        }
    }
}
