// Stand-in for the Unimake.SAT library's Fabricante enum: the makers DalteTia maps to.
namespace Unimake.SAT.Enuns
{
    public enum Fabricante
    {
        Tanca, Daruma, Bematech, Dimep, Elgin, ElginII, Emulador, Nitere, Sweda, Epson, ElginSmart, Kriptus, ControlId
    }
}
