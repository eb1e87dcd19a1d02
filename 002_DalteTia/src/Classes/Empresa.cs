namespace DalteTia.Classes {

    /// <summary>
    /// Classe para guardar as informaçães da empresa
    /// </summary>
    public class Empresa {

        #region Atributos

        /// <summary>
        /// Código do ISSQN da empresa
        /// </summary>
        public int RegTribISSQNSAT;

        #endregion Atributos

        #region Propriedades

        /// <summary>
        /// Código IBGE da UF
        /// </summary>
        public string UnidadeFederativaCodigo { get; set; }

        /// <summary>
        /// Código de ativação do SAT
        /// </summary>
        public string CodigoAtivacaoSAT { get; set; }

        /// <summary>
        /// Informar se vai utilizar a conversão de XML de CFe
        /// </summary>
        public bool UtilizaConversaoCFe { get; set; }

        /// <summary>
        /// CNPJ solicitado pela Sefaz que a empresa preencha nas vendar, separar por "|" caso 2
        /// </summary>
        public string CNPJSoftwareHouse { get; set; }

        /// <summary>
        /// Tag assSW do Xml de CFe 
        /// </summary>
        public string SignACSAT { get; set; }

        /// <summary>
        /// Tag para informar no Xml
        /// </summary>
        public string NumeroCaixa { get; set; }

        /// <summary>
        /// Tag indRatISSQN
        /// </summary>
        public bool IndRatISSQNSAT { get; set; }

        #endregion Propriedades
    }
}
