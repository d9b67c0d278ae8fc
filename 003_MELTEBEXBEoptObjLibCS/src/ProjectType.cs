/*
 * Lists project kinds by integer code; Residential shares value 0 with Standard, so the two
 * compare equal.
 */
using System.Data.SQLite;
using MELTEBEX.BEopt.BEoptCommon;
using System.Windows.Forms;
using MELTEBEX.BEopt.ObjLibVB;
using NLog;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public enum ProjectType
    {
        Standard = 0,
        CAutilityCostTests = 1,
        BuildingAmerica = 2,
        Residential = Standard
    }
}
