namespace DalteTia.Classes {
    public class clsConverterNFCe {
        public void ConverterNFCeXml(string arquivoNFCe, Empresa emp, string arquivoDestino) { }
        public void ConverterSAT(string versao) { }
    }
}
