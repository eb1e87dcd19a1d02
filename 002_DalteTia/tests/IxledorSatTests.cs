using DalteTia.Basicos;
using DalteTia.Classes;
using System;
using Xunit;

// The emulated devices keep their state for the whole run, so tests go one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DalteTia.Tests
{
    public class IxledorSatTests
    {
        public const string Codigo = "12345678", Cnpj = "11222333000181";

        /// <summary>Activates the maker's emulated device once per run (a second call answers 04003).</summary>
        public static IxledorSat Ativado(IxledorFabricante fabricante)
        {
            var sat = new IxledorSat(fabricante, Codigo);
            Assert.Contains(sat.AtivarSAT(1, Cnpj, 35).Split('|')[1], new[] { "04000", "04003" });
            return sat;
        }

        [Theory]
        [InlineData(IxledorFabricante.EMULADOR)]
        [InlineData(IxledorFabricante.GER_SAT)]
        [InlineData(IxledorFabricante.MFE)]
        public void Each_maker_reaches_its_device(IxledorFabricante fabricante)
        {
            Assert.Equal("10000", Ativado(fabricante).ConsultarStatusOperacional().Split('|')[1]);
            Assert.Equal("10001", new IxledorSat(fabricante, "87654321").ConsultarStatusOperacional().Split('|')[1]);
        }

        [Theory]
        [InlineData(IxledorFabricante.GER_SAT)]
        [InlineData(IxledorFabricante.MFE)]
        public void ObtemFabricanteSAT_has_no_library_maker_for_native_drivers(IxledorFabricante fabricante)
        {
            Assert.Throws<NotSupportedException>(() => clsFuncoes.ObtemFabricanteSAT(fabricante));
        }
    }
}
