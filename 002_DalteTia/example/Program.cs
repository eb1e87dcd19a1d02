// Sends an NFC-e file (default: the sample nfce-exemplo.xml) as a CF-e sale through clsDalteTia.EnviarCFe to the
// emulated SAT, and prints the retCFe. The file is copied to a work folder, since EnviarCFe replaces it with the
// authorized CF-e.
using DalteTia;
using DalteTia.Classes;
using System;
using System.IO;

string pasta = Path.Combine(Path.GetTempPath(), "daltetia-exemplo");
Directory.CreateDirectory(pasta);
string nfce = Path.Combine(pasta, "nfce.xml"), lote = Path.Combine(pasta, "cfe-venda.xml");
File.Copy(args.Length > 0 ? args[0] : Path.Combine(AppContext.BaseDirectory, "nfce-exemplo.xml"), nfce, true);

var dalteTia = new clsDalteTia
{
    CodigoAtivacao = "12345678",
    CNPJSoftwareHouse = "22.333.444/0001-81",
    SignAC = "QXNzaW5hdHVyYSBkbyBBQyBkZSBleGVtcGxv",
    CodigoCaixa = 1,
    FabricanteSAT = (int)IxledorFabricante.EMULADOR,
};
// A new emulated SAT must first be activated for the store's CNPJ (the NFC-e's emitter) and state.
Console.WriteLine("AtivarSAT: " + new IxledorSat(IxledorFabricante.EMULADOR, dalteTia.CodigoAtivacao).AtivarSAT(1, "11222333000181", 35));

retCFe ret = dalteTia.EnviarCFe(nfce, lote, SatUF.SP, "0.08");
foreach (var p in typeof(retCFe).GetProperties()) Console.WriteLine(p.Name + ": " + p.GetValue(ret));
Console.WriteLine("CF-e enviado: " + lote + "\nCF-e autorizado salvo em: " + nfce);
