// Example: sends a contingency NFC-e and a card payment through the MF-e fiscal integrator (the
// IntegradorFiscal stand-in, started beside it on the same Input/Output folders) and prints the answers.
// Usage: dotnet run --project 002_DalteTia/example-integrador -- <pasta Input> <pasta Output> [nfce.xml]
using DalteTia;
using System;
using System.IO;
using System.Xml;

namespace ExemploIntegrador
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            string arquivo = args.Length > 2 ? args[2] : Path.Combine(AppContext.BaseDirectory, "nfce-contingencia.xml");
            var dalte = new clsDalteTia
            {
                FolderInputMFe = args[0],
                FolderOutputMFe = args[1],
                FolderXml = Path.Combine(Path.GetTempPath(), "DalteTia-Xml"),
            };

            var nfce = new XmlDocument();
            nfce.Load(arquivo);
            XmlElement infNFe = (XmlElement)nfce.GetElementsByTagName("infNFe")[0];
            string chave = infNFe.GetAttribute("Id").Replace("NFe", "");
            string vNF = infNFe["total"]["ICMSTot"]["vNF"].InnerText;
            XmlElement ide = infNFe["ide"];

            Console.WriteLine("NFC-e em contingência " + chave + ":");
            Console.WriteLine(dalte.EnviarCFeContingencia(arquivo, XmlConvert.ToInt32(ide["tpAmb"].InnerText), XmlConvert.ToInt32(ide["cUF"].InnerText),
                XmlConvert.ToInt32(ide["nNF"].InnerText), chave, ide["dhEmi"].InnerText, XmlConvert.ToDouble(vNF)));

            Console.WriteLine("Pagamento (IdPagamento|Mensagem):");
            Console.WriteLine(dalte.EnviarPagamento("chave-validador-exemplo", chave, "LOJA EXEMPLO", "POS-01", infNFe["emit"]["CNPJ"].InnerText,
                XmlConvert.ToDouble(vNF), XmlConvert.ToDouble(vNF)));
        }
    }
}
