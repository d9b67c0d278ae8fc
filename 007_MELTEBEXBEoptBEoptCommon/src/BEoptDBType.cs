/*
 * Declares the three database kinds: Library, Project and Output.
 */
using System.Data.SQLite;
using System.Windows.Forms;
using System.Xml.Schema;
using System.Xml.XPath;
using MELTEBEX.BEopt.BEoptCommon.Properties;

namespace MELTEBEX.BEopt.BEoptCommon
{
    public enum BEoptDBType { Library, Project, Output };
}
