/*
 * Tests clsDalteTia against the emulated SAT device, and clsConverterNFCe on the sample NFC-e,
 * which has two items and two payments. Each call to Dalte first makes sure the emulated device is
 * activated. That device keeps its state across tests, so a blocked device is unblocked in a
 * finally block. The converter tests write a 0.07 CF-e and read it back with LINQ to XML.
 */
using DalteTia.Basicos;
using DalteTia.Classes;
using System;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using Xunit;

namespace DalteTia.Tests
{
    public class DalteTiaTests
    {
        /// <summary>
        /// xUnit makes a new instance for each test, so each test works in its own temporary
        /// subdirectory. The subdirectory is not removed afterwards.
        /// </summary>
        readonly string pasta = Directory.CreateTempSubdirectory("daltetia").FullName;

        /// <summary>A copy of the sample NFC-e (two items, two payments), edited by ajuste.</summary>
        string NFCe(Func<string, string> ajuste = null)
        {
            // Every call rewrites the same nfce.xml in the test's folder, from the sample next to
            // the test assembly.
            string arquivo = Path.Combine(pasta, "nfce.xml"), xml = File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "nfce-exemplo.xml"));
            File.WriteAllText(arquivo, ajuste == null ? xml : ajuste(xml));
            return arquivo;
        }

        /// <summary>
        /// The default code is the one the device was activated with, so passing "00000000"
        /// produces the invalid-code answer.
        /// </summary>
        static clsDalteTia Dalte(string codigo = IxledorSatTests.Codigo)
        {
            IxledorSatTests.Ativado(IxledorFabricante.EMULADOR);
            return new clsDalteTia { CodigoAtivacao = codigo, CNPJSoftwareHouse = "22.333.444/0001-81", SignAC = "QUM=", CodigoCaixa = 7, FabricanteSAT = (int)IxledorFabricante.EMULADOR };
        }

        retCFe Vender(out string nfce, out string lote)
        {
            nfce = NFCe();
            lote = Path.Combine(pasta, "lote.xml");
            // EnviarCFe writes the sent batch to lote and replaces the nfce file with the
            // authorized CF-e, which the assertions below read back.
            return Dalte().EnviarCFe(nfce, lote, SatUF.SP, "0.08");
        }

        [Fact]
        public void EnviarCFe_sends_the_items_and_payments_and_saves_the_authorized_CFe()
        {
            retCFe ret = Vender(out string nfce, out string lote);
            // The batch file is closed again: it opens with no sharing (a lock on Unix).
            new FileStream(lote, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Dispose();
            XDocument enviado = XDocument.Load(lote), salvo = XDocument.Load(nfce);
            Assert.Equal(new[] { "CAFE 500G", "ACUCAR 1KG" }, enviado.Descendants("xProd").Select(e => e.Value));
            Assert.Equal(new[] { "01:10.00", "03:18.99" }, enviado.Descendants("MP").Select(e => e.Element("cMP").Value + ":" + e.Element("vMP").Value));
            // 28.99 is the sum of the two payments, 10.00 + 18.99.
            Assert.Equal(new[] { "06000", "0000", "28.99", "12345678909" }, new[] { ret.Status, ret.Alerta, ret.ValorTotalCFe, ret.CPFCNPJ });
            // The key holds cUF 35, four further digits, the activated CNPJ and model 59, followed
            // by 22 more digits.
            Assert.Matches("^35[0-9]{4}1122233300018159[0-9]{22}$", ret.ChaveCFe);
            Assert.Equal("CFe" + ret.ChaveCFe, salvo.Root.Element("infCFe").Attribute("Id").Value);
            // Caixa 7 is written with three digits.
            Assert.Equal("007", salvo.Descendants("numeroCaixa").Single().Value);
        }

        [Fact]
        public void CancelamentoCFe_cancels_only_the_last_sale()
        {
            retCFe venda = Vender(out _, out _), canc = Dalte().CancelamentoCFe(venda.ChaveCFe);
            Assert.Equal("07000", canc.Status);
            Assert.Contains("chCanc=\"CFe" + venda.ChaveCFe + "\"", canc.ArquivoCFe);
            // Cancelling the same sale a second time is refused with 07007.
            Assert.Equal("07007", Dalte().CancelamentoCFe(venda.ChaveCFe).Status);
        }

        [Fact]
        public void ConsultarStatusSAT_is_true_only_when_the_device_operates()
        {
            string msg = "";
            Assert.True(Dalte().ConsultarStatusSAT(ref msg));
            Assert.False(Dalte("00000000").ConsultarStatusSAT(ref msg));
            Assert.Equal("Código de ativação inválido.", msg);
            // Blocking changes the device that is shared by the whole run. The finally block
            // unblocks it so that later tests find it operating.
            var sat = IxledorSatTests.Ativado(IxledorFabricante.EMULADOR);
            sat.BloquearSAT();
            try
            {
                Assert.False(Dalte().ConsultarStatusSAT(ref msg));
                Assert.Equal("SAT bloqueado pelo contribuinte.", msg);
            }
            finally { sat.DesbloquearSAT(); }
        }

        [Fact]
        public void ConfiguraRedeSat_sends_ethernet_dhcp()
        {
            retCFe ret = Dalte().ConfiguraRedeSat();
            Assert.Equal("12000", ret.Status);
            Assert.Contains("ETHE/DHCP", ret.Alerta);
        }

        [Fact]
        public void ExtensionMethods_describe_enums_and_convert_leniently()
        {
            Assert.Equal("CE", SatUF.CE.GetDescription());
            Assert.Equal("", ((SatUF)99).GetDescription());
            Assert.Equal(12, "12".ToInt32());
            // Text that does not parse becomes zero of the target type, without throwing.
            Assert.Equal(new object[] { 0, 0L, 0f, 0d, 0m }, new object[] { "x".ToInt32(), "1x".ToLong(), "".ToFloat(), "a,b".ToDouble(), "R$".ToDecimal() });
        }

        XDocument Converter(string uf, Func<string, string> ajuste = null)
        {
            string destino = Path.Combine(pasta, "cfe.xml");
            var conv = new clsConverterNFCe();
            conv.ConverterNFCeXml(NFCe(ajuste), new Empresa { UnidadeFederativaCodigo = uf, RegTribISSQNSAT = 3, CNPJSoftwareHouse = "22333444000181" }, destino);
            // Layout 0.07 is used, so the CF-e carries no CEST.
            conv.ConverterSAT("0.07");
            return XDocument.Load(destino);
        }

        [Fact]
        public void Converter_keeps_cRegTribISSQN_only_for_Ceara()
        {
            Assert.Equal("3", Converter("CE").Descendants("cRegTribISSQN").Single().Value);
            Assert.Empty(Converter("SP").Descendants("cRegTribISSQN"));
        }

        [Fact]
        public void Converter_leaves_dest_empty_without_a_buyer()
        {
            XElement dest = Converter("SP", x => Regex.Replace(x, "<dest>.*?</dest>", "")).Descendants("dest").Single();
            Assert.True(dest.IsEmpty);
        }

        [Fact]
        public void Converter_picks_tax_groups_by_CST_and_rates_as_fractions()
        {
            XDocument cfe = Converter("SP");
            Assert.Equal(new[] { "ICMS00", "ICMS40", "PISAliq", "PISNT", "COFINSAliq", "COFINSNT" },
                new[] { "ICMS", "PIS", "COFINS" }.SelectMany(t => cfe.Descendants(t).Select(e => e.Elements().Single().Name.LocalName)));
            // The sample's PIS rate of 1.65 percent is written as a fraction.
            Assert.Equal("0.0165", cfe.Descendants("pPIS").Single().Value);
            Assert.Empty(cfe.Descendants("CEST"));
        }
    }
}
