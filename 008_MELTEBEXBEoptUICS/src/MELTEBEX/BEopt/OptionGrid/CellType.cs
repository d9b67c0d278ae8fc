/*
 * Names four kinds of cell: static, combo box, text box and picture box.
 */
using System.Windows.Forms;

using MELTEBEX.BEopt;

using Syncfusion.Windows.Forms;
using Syncfusion.Windows.Forms.Grid;
using Syncfusion.Drawing;

namespace MELTEBEX.BEopt.OptionGrid
{
    public enum CellType {Static, ComboBox, TextBox, PictureBox}
}
