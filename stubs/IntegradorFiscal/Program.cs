// Stand-in for the MF-e fiscal integrator (host program): start of the folder-exchange emulator.
// Usage: IntegradorFiscal <pasta Input> <pasta Output>
using System;
using System.Threading;

namespace IntegradorFiscal
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.Error.WriteLine("Uso: IntegradorFiscal <pasta Input> <pasta Output>");
                return 2;
            }

            var integrador = new Integrador(args[0], args[1]);
            Console.WriteLine("Integrador fiscal (stand-in) aguardando em " + integrador.PastaInput + " -> " + integrador.PastaOutput);
            integrador.Executar(CancellationToken.None);
            return 0;
        }
    }
}
