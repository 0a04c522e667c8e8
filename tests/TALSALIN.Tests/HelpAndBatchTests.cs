/*
 * Tests help display and the batch launcher. Help display should end in a message box titled with
 * the caption passed in, both when the Help folder has no PDF and when one is there. ViewHelp
 * blocks on that modal box, so a WinForms timer started before the call ticks on the loop the box
 * pumps, reads the box's title and text, and closes it so ViewHelp can return. The launcher is
 * checked through the log the batch program writes beside itself.
 */
using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using TALSALIN.Sale;
using Xunit;

namespace TALSALIN.Tests
{
    public class HelpAndBatchTests
    {
        /// <summary>Runs ViewHelp and closes its message box from a timer; gives the box's title and text.</summary>
        private static string[] ViewHelpBox(string root)
        {
            // Stays null if no form opens before ViewHelp returns, and callers index it without a
            // check.
            string[] box = null;
            Timer timer = new Timer { Interval = 200 };
            timer.Tick += (s, e) =>
            {
                // Only the first open form is read, on the assumption that the box is the one form
                // open.
                foreach (Form f in Application.OpenForms)
                {
                    // Mono's message box paints its text from a field of its own
                    string text = "";
                    foreach (FieldInfo fi in f.GetType().GetFields(BindingFlags.Instance | BindingFlags.NonPublic))
                    {
                        // Every non-public string field is appended, and a null field adds
                        // nothing, so the assertions use Contains on this joined text.
                        text += fi.FieldType == typeof(string) ? fi.GetValue(f) : "";
                    }
                    box = new[] { f.Text, text };
                    // Stopping before the close keeps a later tick from reading and closing
                    // another form.
                    timer.Stop();
                    f.Close();
                    return;
                }
            };
            timer.Start();
            new HelpClass().ViewHelp(root, "XZViewer", "ヘルプ");
            timer.Dispose();
            return box;
        }

        [Fact]
        public void MissingHelpOrPdfViewerEndsInAnErrorBox()
        {
            string root = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(Path.Combine(root, "Help"));
            string[] box = ViewHelpBox(root);
            Assert.Equal("ヘルプ", box[0]);
            Assert.Contains(new MessageClass().GetMessage(0, 13), box[1]);

            // Once a file with only a PDF header is in place, the call gets past the missing-file
            // case and must show a different text.
            File.WriteAllText(Path.Combine(root, "Help", "XZViewer.pdf"), "%PDF-1.4");
            box = ViewHelpBox(root);
            Assert.Contains("ヘルプを表示できません。", box[1]);
        }

        [Fact]
        public void StartRunsTheBatchAndWaitsForIt()
        {
            string dir = SettingsTests.Dir();
            // Deleting the log first means the read below can only see this run's output.
            File.Delete(Path.Combine(dir, "XZBatch.log"));
            new StartXZBatchClass().Start(dir, "/TALSALIN Z DAILY");
            // The batch program logs its working folder and arguments, so this shows that Start
            // used dir as the working folder, passed the argument string unchanged, and waited for
            // the program to end before returning.
            Assert.Equal("XZBatch started in " + dir + " with: /TALSALIN Z DAILY", File.ReadAllText(Path.Combine(dir, "XZBatch.log")));
        }
    }
}
