/*
 * Checks the settings read from the shipped files, the naming of saved Z files, the error for
 * missing store settings and the listing of ini keys. Dir, which other test classes share,
 * prepares the process the way the example's Main does: working folder, root, ini settings, then
 * the DAILY/PT table, in that order.
 */
using System;
using System.IO;
using TALSALIN.Sale;
using TALSALIN.Sale.CreateReport;
using TALSALIN.Sale.IniFile;
using Xunit;

namespace TALSALIN.Tests
{
    public class SettingsTests
    {
        /// <summary>The program is started from its own folder, which holds the settings and ROOT.</summary>
        public static string Dir()
        {
            // Trimming the trailing slash lets dir match the working folder the batch program
            // logs, and keeps joined paths free of a doubled separator.
            string dir = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/');
            // This sets the working folder for the whole test process, not only for this test.
            Environment.CurrentDirectory = dir;
            new PathClass().SetRootDir(dir);
            new CUtilIniClass().Initialize(dir);
            new DailyPTClass().Initialize();
            return dir;
        }

        [Fact]
        public void SettingsAreReadFromTheShippedFiles()
        {
            Dir();
            Assert.Equal(".", PathClass.RootDir_TALSALIN);
            // The root is the TALSALIN root followed by store and register folder names, joined
            // with backslashes.
            Assert.Equal(".\\STR_001\\ECR_001", PathClass.RootDir);
            Assert.Equal("ＰＬＵ部門", new TitleClass().GetReportName(14));
            Assert.Equal(new[] { "時間帯", "客数", "金額" }, new ListItemClass().GetListItem(19));
            Assert.Equal("合計", CUtilIniClass.LISTITEM_XZ.KeyTbl.StrTotal);
            // These offsets lead to saved names: PT2 with report 15 starts Z215.
            Assert.Equal(new[] { 0, 100, 200 }, new[] { new DailyPTClass().GetId("DAILY"), new DailyPTClass().GetId("PT1"), new DailyPTClass().GetId("PT2") });
        }

        [Fact]
        public void SavedZFileNamesAreReadBackAndOthersRejected()
        {
            Dir();
            XZDataClass xz = new XZDataClass();
            string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(folder);
            string first = xz.CreateSaveFileName("Z", "PT2", 15, 7, folder);
            File.WriteAllText(Path.Combine(folder, first), "");
            string second = xz.CreateSaveFileName("Z", "PT2", 15, 7, folder);
            // In an empty folder the name has no suffix; once that file exists, the next call adds
            // A.
            Assert.Equal(new[] { "Z215_07.csv", "Z215_07A.csv" }, new[] { first, second });

            XZDataClass.XZFILE_ITEM_TABLE item = xz.AnalyzeDataName(second);
            Assert.Equal(new object[] { "Z", "PT2", 15, 7, "A" }, new object[] { item.StrXZ, item.StrDailyPT, item.ReportId, item.Day, item.StrSeqNum });
            // Rejected in turn are a leading letter other than X or Z, offset digit 9, report 13,
            // day 32, a two-letter suffix and a digit suffix; rejection shows as a null StrXZ.
            foreach (string bad in new[] { "Y215_07.csv", "Z915_07.csv", "Z213_07.csv", "Z215_32.csv", "Z215_07AB.csv", "Z215_071.csv" })
            {
                Assert.Null(xz.AnalyzeDataName(bad).StrXZ);
            }
        }

        [Fact]
        public void AMissingStoreIniOrOneWithoutEcrGivesMessage4()
        {
            string dir = Dir();
            string message = new MessageClass().GetMessage(0, 4);
            string other = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            // The folder holds only CVW.ini, so without Store.ini SetRootDir must fail with
            // message 4.
            Directory.CreateDirectory(other);
            File.Copy(Path.Combine(dir, "CVW.ini"), Path.Combine(other, "CVW.ini"));
            Assert.Equal(message, Assert.Throws<Exception>(() => new PathClass().SetRootDir(other)).Message);

            // A Store.ini naming a store but no register gives the same message from both calls.
            File.WriteAllText(Path.Combine(other, "Store.ini"), "[TARGET]\nSTORE=STR_001\n");
            Assert.Equal(message, Assert.Throws<Exception>(() => new PathClass().SetRootDir(other)).Message);
            Assert.Equal(message, Assert.Throws<Exception>(() => new CUtilIniClass().Initialize(other)).Message);
        }

        [Fact]
        public void KeyNamesOfASectionAndNullForAnAbsentOne()
        {
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".ini");
            // The comment line must be skipped, and the spaces around the second key must be
            // trimmed.
            File.WriteAllText(file, "[A]\nx=1\n; note\nyy = 2\n[B]\nz=3\n");
            // A null key gives the section's key names in file order; an absent section gives
            // null.
            Assert.Equal(new[] { "x", "yy" }, IniFileClass.GetPrivateProfileStringByByteArray("A", null, file));
            Assert.Null(IniFileClass.GetPrivateProfileStringByByteArray("C", null, file));
        }
    }
}
