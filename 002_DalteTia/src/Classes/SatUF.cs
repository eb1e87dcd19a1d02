using System.ComponentModel;

namespace DalteTia.Classes
{
    /// <summary>
    /// Estados manipulados no integrador
    /// </summary>
    public enum SatUF : int
    {
        /// <summary>
        /// Explicit values: casting gives 23 and 35, not 0 and 1.
        /// </summary>
        [Description("CE")]
        CE = 23,

        [Description("SP")]
        SP = 35
    }
}
