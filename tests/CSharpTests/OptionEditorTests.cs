using System;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using MELTEBEX.BEopt.BEoptCommon;
using MELTEBEX.BEopt.BEoptCommon.Properties;
using MELTEBEX.BEopt.ObjLibCS;
using MELTEBEX.BEopt.UICS;
using Xunit;

namespace MELTEBEX.BEopt.Tests
{
    public class OptionEditorTests
    {
        private static T Field<T>(object editor, string name)
        {
            return (T)typeof(OptionEditor).GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(editor);
        }

        private static object Read(string db, string sql, string id)
        {
            using (var conn = new SQLiteConnection("Data Source=" + db))
            using (var cmd = new SQLiteCommand(sql, conn))
            {
                conn.Open();
                cmd.Parameters.AddWithValue("@id", id);
                return cmd.ExecuteScalar();
            }
        }

        [Fact]
        public void OptionCostEditedInTheEditorIsSavedToTheProjectAndTheLibrary()
        {
            // A new project from the shipped library, whose user copy is one of this test's own.
            string dir = Path.GetDirectoryName(typeof(OptionEditorTests).Assembly.Location);
            typeof(ApplicationInfo).GetField("_startuppath", BindingFlags.Static | BindingFlags.NonPublic).SetValue(null, dir);
            Settings.Default.EPWdir = Path.Combine(dir, Settings.Default.WeatherDirectory);
            Settings.Default.EmissionsDir = Path.Combine(dir, Settings.Default.CambiumDirectory);
            string library = Path.Combine(Path.GetTempPath(), "OptionEditorTests-" + Guid.NewGuid() + ".sqlite");
            File.Copy(Path.Combine(dir, Settings.Default.StartupLibraryDB), library);
            FieldInfo libraryPath = typeof(DBManagement).GetField("_localLibraryDBPath", BindingFlags.Static | BindingFlags.NonPublic);
            libraryPath.SetValue(null, library);
            // As the program does before a new project, the one left by other tests is closed.
            BEoptProject.Close();
            BEoptProject.InitializeProject("");
            Option option = BEoptProject.AllOptions.First(o => o.Name == "R-21, 2x6");
            EconomicProperty cost = option.EconProperties.First(e => e.Type.Name == "Option Cost");
            float before = cost.Value;

            // Off the screen: the editor ignores an edit while the pointer rests on its Cancel button.
            using (var editor = new OptionEditor(option, Control.DefaultFont) { StartPosition = FormStartPosition.Manual, Location = new System.Drawing.Point(-3000, -3000) })
            {
                editor.Show();
                // Next checks the properties and shows the cost page, where the cost is typed in.
                Field<Button>(editor, "btnNavigate").PerformClick();
                DataGridView costs = Field<DataGridView>(editor, "dgvOptEcoProps");
                DataGridViewRow row = costs.Rows.Cast<DataGridViewRow>().First(r => (string)r.Cells[0].Value == "Option Cost");
                costs.CurrentCell = row.Cells[3];
                costs.BeginEdit(true);
                costs.EditingControl.Text = "2.5";
                costs.EndEdit();
                Field<Button>(editor, "btnOK").PerformClick();
                Assert.Equal(DialogResult.OK, editor.DialogResult);
            }

            const string sql = "SELECT EconomicPropertyValue FROM EconomicProperty WHERE EconomicPropertyGUID = @id";
            Assert.Equal(2.5, Convert.ToDouble(Read(DBManagement.TempProjectDBPath, sql, cost.ID.ToString())));
            Assert.Equal(2.5, Convert.ToDouble(Read(library, sql, cost.ID.ToString())));
            // The project is one per process: the cost is put back, and later projects use the user's library again.
            cost.Value = before;
            option.Save();
            libraryPath.SetValue(null, null);
            DBManagement.Dispose();
            File.Delete(library);
        }
    }
}
