/*
 * Covers version comparison, file copying with an overwrite switch, and database checks on SQLite
 * files built during the test. xUnit makes a new instance for each test, so each test gets its own
 * random temporary folder, created in the constructor and removed in Dispose. MakeDB writes a
 * database into that folder, and Zip packs one into a .beopt archive for the project-file check.
 */
using System;
using System.Data.SQLite;
using System.IO;
using System.IO.Compression;
using MELTEBEX.BEopt.BEoptCommon;
using Xunit;

namespace MELTEBEX.BEopt.Tests
{
    public class CommonTests : IDisposable
    {
        private readonly string _dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());

        public CommonTests() { Directory.CreateDirectory(_dir); }
        public void Dispose() { CommonMethods.DirDeleteIfExists(_dir); }

        [Fact]
        public void CompareVersionsOrdersPartsAsNumbers()
        {
            // 2.10.0 is greater than 2.9.5 because parts compare as numbers (10 > 9), although
            // "10" sorts before "9" as text. The last two cases show a missing trailing part
            // acting as zero.
            Assert.True(CommonMethods.CompareVersions("2.10.0", "2.9.5") > 0);
            Assert.True(CommonMethods.CompareVersions("8.1", "8.1.1") < 0);
            Assert.Equal(0, CommonMethods.CompareVersions("9.0", "9.0.0"));
        }

        [Fact]
        public void FileCopyRefusesToOverwriteUnlessAskedAndGivesUpAfterItsRetries()
        {
            string src = Path.Combine(_dir, "a.txt"), dst = Path.Combine(_dir, "b.txt");
            File.WriteAllText(src, "new");
            File.WriteAllText(dst, "old");
            // The third argument is the overwrite switch: false fails against the existing b.txt
            // and leaves "old" in place, and true replaces it.
            Assert.False(CommonMethods.FileCopy(src, dst, false, 2, 1, null, false));
            Assert.Equal("old", File.ReadAllText(dst));
            Assert.True(CommonMethods.FileCopy(src, dst, true, 2, 1, null, false));
            Assert.Equal("new", File.ReadAllText(dst));
        }

        private string MakeDB(string name, string sql)
        {
            string path = Path.Combine(_dir, name);
            using (var cnn = new SQLiteConnection("Data Source=" + path + ";Version=3;"))
            using (var cmd = new SQLiteCommand(sql, cnn)) { cnn.Open(); cmd.ExecuteNonQuery(); }
            // Releases any pooled connection to the file, so later steps such as zipping it are
            // not blocked by an open handle.
            SQLiteConnection.ClearAllPools();
            return path;
        }

        private string Zip(string dbPath)
        {
            // The archive takes the database file name minus its last extension, so
            // newer.Project.sqlite becomes newer.Project.beopt, with the database as its only
            // entry.
            string zip = Path.Combine(_dir, Path.GetFileNameWithoutExtension(dbPath) + ".beopt");
            using (var archive = ZipFile.Open(zip, ZipArchiveMode.Create))
                archive.CreateEntryFromFile(dbPath, Path.GetFileName(dbPath));
            return zip;
        }

        [Fact]
        public void LibraryIsRecognisedByItsLockColumnAndVersionIsRead()
        {
            // Only the library's DBSettings has the IsLibraryLocked column, and that column is
            // what tells the two databases apart here.
            string lib = MakeDB("lib.sqlite", "CREATE TABLE DBSettings (DatabaseVersion TEXT, IsLibraryLocked INTEGER); INSERT INTO DBSettings VALUES ('3.1.0', 0);");
            string proj = MakeDB("p.sqlite", "CREATE TABLE DBSettings (DatabaseVersion TEXT); INSERT INTO DBSettings VALUES ('3.0.0');");
            using (var cnn = new SQLiteConnection("Data Source=" + lib + ";Version=3;"))
            {
                cnn.Open();
                var cmd = new SQLiteCommand(cnn);
                Assert.True(DBManagement.IsLibraryDB(cmd));
                Assert.Equal("3.1.0", DBManagement.GetDBVersion(cmd));
            }
            var projCmd = new SQLiteCommand(new SQLiteConnection("Data Source=" + proj + ";Version=3;"));
            Assert.False(DBManagement.IsLibraryDB(projCmd));
        }

        [Fact]
        public void ProjectFileVersionCheckRefusesNewerAndInvalidFiles()
        {
            // A stored version of 999.0.0 is expected to give Incompatible, and a zipped database
            // without DBSettings to give InvalidFile; Item1 of the returned tuple holds the
            // result.
            string newer = MakeDB("newer.Project.sqlite", "CREATE TABLE DBSettings (DatabaseVersion TEXT); INSERT INTO DBSettings VALUES ('999.0.0');");
            Assert.Equal(VersionComparisonEnum.Incompatible, DBManagement.IsDBVersionCompatibleAndProjFileValid(Zip(newer)).Item1);
            string other = MakeDB("other.sqlite", "CREATE TABLE T (x INTEGER);");
            Assert.Equal(VersionComparisonEnum.InvalidFile, DBManagement.IsDBVersionCompatibleAndProjFileValid(Zip(other)).Item1);
        }
    }
}
