/*
 * Lists the supported manufacturers. LoadResource builds resource paths from the member names,
 * while GetDescription returns the Description text, e.g. "ELGIN II" for ELGIN_II. Values are
 * implicit, 0 to 14 in declared order, so inserting a member shifts the number of every member
 * after it.
 */
using System;
using System.ComponentModel;

namespace DalteTia.Classes
{
    /// <summary>
    /// Enum com os fabricantes homologados e suportados pelo componente unimake.SAT
    /// </summary>
    public enum IxledorFabricante
    {
        [Description("TANCA")]
        TANCA,

        [Description("DARUMA")]
        DARUMA,

        [Description("BEMATECH")]
        BEMATECH,

        [Description("DIMEP")]
        DIMEP,

        [Description("ELGIN")]
        ELGIN,

        [Description("ELGIN II")]
        ELGIN_II,

        [Description("EMULADOR")]
        EMULADOR,

        [Description("NITERE")]
        NITERE,

        [Description("SWEDA")]
        SWEDA,

        [Description("EPSON")]
        EPSON,

        [Description("ELGIN SMART")]
        ELGIN_SMART,

        [Description("KRYPTUS")]
        KRYPTUS,

        [Description("CONTROL ID")]
        CONTROL_ID,

        /// <summary>
        /// This member and MFE have no mapping in ObtemFabricanteSAT, which throws for them.
        /// </summary>
        [Description("GER SAT")]
        GER_SAT,

        [Description("MFE")]
        MFE
    }
}
