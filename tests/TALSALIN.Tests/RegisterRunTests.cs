/*
 * Runs the built example as a child process and checks its console output, the files a Z run
 * keeps, the date search over them and the errors. The values asserted are those the register tool
 * copies out of its memory folder, and each run goes through the settings in Dir's folder.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using TALSALIN.Sale;
using TALSALIN.Sale.CreateReport;
using TALSALIN.Sale.ZViewer;
using Xunit;

namespace TALSALIN.Tests
{
    /// <summary>
    /// Register runs through the built example, started as a process from its folder as a user
    /// starts the program, so that C_COMW.EXE lies in Application.StartupPath.
    /// </summary>
    public class RegisterRunTests
    {
        private static string RunExample(string args)
        {
            string dir = SettingsTests.Dir();
            // UseShellExecute must be false for standard output to be redirected.
            ProcessStartInfo info = new ProcessStartInfo(Path.Combine(dir, "CreateReportExample.exe"), args)
            {
                WorkingDirectory = dir,
                UseShellExecute = false,
                RedirectStandardOutput = true,
                StandardOutputEncoding = Encoding.UTF8,
            };
            using (Process p = Process.Start(info))
            {
                // Reading to the end before waiting keeps a full output pipe from blocking the
                // child while the parent waits.
                string output = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                return output;
            }
        }

        [Fact]
        public void XRunMakesASheetPerReportWithTheRegistersValues()
        {
            // Seven ids after DAILY give seven visible sheets, one per report.
            string output = RunExample("X DAILY 11 12 14 15 17 19 20");
            // The trailing newline pins the count to exactly 7, so a count of 70 would not match.
            Assert.Contains("ViewReportCnt: 7\n", output);
            foreach (string line in new[] {
                "[Sheet] 固定合計 (visible)\n  C2 = 帳票名：固定合計", "  G6 = 現金売上\n  H6 = 12.00  [#,##0.00]",
                "[Sheet] 取引点数 (visible)", "  I7 = -800  [#,##0]", "[Sheet] ＰＬＵ部門 (visible)", "  G6 = おにぎり",
                "[Sheet] ＰＯＳ部門 (visible)", "[Sheet] ＰＥＲＳＯＮ (visible)", "  G6 = 山田",
                "[Sheet] 時刻統計 (visible)", "  F6 = 09:00 - 10:00", "[Sheet] 月計 (visible)", "  H9 = =SUM($H$6:$H$8)" })
            {
                Assert.Contains(line, output);
            }
        }

        [Fact]
        public void ZRunKeepsTheDataWhereFileSearchFindsIt()
        {
            string output = RunExample("Z PT1 11 15");
            DateTime now = DateTime.Now;
            Assert.Contains("ViewReportCnt: 2\n", output);
            Assert.Contains("  G6 = 現金売上(PT)\n", output);
            Assert.Contains("  G7 = 飲料(PT)\n", output);

            // With PT1's offset of 100, report 11 is saved as Z111 plus the day, for example
            // Z111_07 on day 7; the wildcard lets a sequence letter follow.
            string kept = new XZDataClass().CreateDirName(PathClass.RootDir, "PT1", now.Year, now.Month);
            foreach (string name in new[] { "Z111_{0:00}*.csv", "Z115_{0:00}*.csv", "PT_001.csv", "PT_005.csv" })
            {
                Assert.NotEmpty(Directory.GetFiles(kept, string.Format(name, now.Day)));
            }
            PathCheckClass search = new PathCheckClass();
            string year = now.ToString("yyyy"), month = now.ToString("MM");
            Assert.True(search.FileSearch("PT1"));
            Assert.True(search.FileSearch("PT1", year));
            Assert.True(search.FileSearch("PT1", year, month));
            Assert.True(search.FileSearch("PT1", year, month, now.ToString("dd")));
            // Day plus one below 28, else day minus one, always lands on a real day of the same
            // month, one on which this run kept nothing.
            Assert.False(search.FileSearch("PT1", year, month, now.AddDays(now.Day < 28 ? 1 : -1).ToString("dd")));
            Assert.False(search.FileSearch("PT2", year, month));
        }

        [Theory]
        [InlineData("X", 1)]
        [InlineData("Z", 2)]
        public void AReportTheRegisterHasNoDataForGivesTheReadErrorAndExcelQuits(string xz, int message)
        {
            string output = RunExample(xz + " DAILY 13");
            // The whole output must match, so no ViewReportCnt line may be printed and the book
            // must be closed; X expects message 1 and Z message 2.
            Assert.Equal("Error: " + new MessageClass().GetMessage(0, message) + "\nExcel has quit\n", output);
        }

        [Fact]
        public void WithoutC_COMWInStartupPathTheMessageNamesThePath()
        {
            // The settings are loaded, but this runs inside the test host, whose StartupPath has
            // no C_COMW.EXE.
            SettingsTests.Dir();
            string tool = Path.Combine(System.Windows.Forms.Application.StartupPath, "C_COMW.EXE");
            Exception e = Assert.Throws<Exception>(() => new CreateReportClass().CreateReport("X", "DAILY", new[] { "11" }));
            Assert.Equal(tool + "の実行に失敗しました。", e.Message);
        }

        [Fact]
        public void CheckDateWantsFourDigitYearsAndTwoDigitMonthsAndDaysInRange()
        {
            PathCheckClass check = new PathCheckClass();
            Assert.True(check.CheckDate((int)PathCheckClass.CheckDateType.Year, "2026"));
            Assert.True(check.CheckDate((int)PathCheckClass.CheckDateType.Day, "07"));
            // Each pair is a date type as a number and a text that must be rejected, among them
            // short, out-of-range and non-digit values.
            foreach (string[] bad in new[] { new[] { "0", "26" }, new[] { "1", "13" }, new[] { "1", "00" }, new[] { "2", "7" }, new[] { "2", "32" }, new[] { "2", "ab" } })
            {
                Assert.False(check.CheckDate(Convert.ToInt32(bad[0]), bad[1]));
            }
        }
    }
}
