/*
 * Exercises Form1 end to end through its own controls, and xUnit builds a fresh instance of this
 * class, form and temporary card folder for each test. The constructor points MMC_DIR at that
 * folder, writes two project files, starts a 100 ms timer that answers or closes modal dialogs,
 * and shows the form; Dispose undoes all of this. Tests click buttons in the order the form
 * enables them through Press, then poll the Memo text with WaitFor or AssertInOrder while pumping
 * messages, since log lines may appear after a click returns. Reflection reaches handlers whose
 * buttons are disabled and the Memo's protected OnDoubleClick.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using Xunit;

namespace GangDemo.Tests
{
    /// <summary>
    /// Drives the real Form1 as a user does, on the stand-ins of stubs/, with a card folder of
    /// its own holding two project files.
    /// </summary>
    public class FormTests : IDisposable
    {
        /// <summary>
        /// Calls GetProgStatus in UPP1X_DLL.dll directly, bypassing the form; only the last test
        /// uses it, passing a 100-character message buffer.
        /// </summary>
        [DllImport("UPP1X_DLL.dll")]
        static extern void GetProgStatus(int channel, ref int result, StringBuilder resString);

        /// <summary>
        /// Each click here enables the next button, so Press(n) clicks the first n, and Press(5)
        /// leaves alpha.prj, the first listed file, open on channel 0.
        /// </summary>
        static readonly string[] Sequence = { "btnAbortAll", "btnGetProgIDs", "btnInitChannel", "btnGetFiles", "btnOpenAFile" };
        readonly Form1 form = new Form1();
        /// <summary>
        /// A unique folder per test; Dispose deletes it along with the sibling card + ".prj" file
        /// that the upload test writes beside it.
        /// </summary>
        readonly string card = Path.Combine(Path.GetTempPath(), "card-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// A UI-thread timer, so its Tick still fires inside the nested message loop of a modal
        /// dialog, and AnswerDialog can act while that dialog blocks the click.
        /// </summary>
        readonly System.Windows.Forms.Timer dialogs = new System.Windows.Forms.Timer { Interval = 100 };
        /// <summary>
        /// answer holds the caption of the button to press in the next dialog, and typed the file
        /// name to enter first; AnswerDialog clears answer but never typed.
        /// </summary>
        string answer, typed;

        public FormTests()
        {
            Directory.CreateDirectory(card);
            // Tests expect GetFiles to list, and the upload to write into, this folder once
            // MMC_DIR names it.
            Environment.SetEnvironmentVariable("MMC_DIR", card);
            // alpha.prj has a 16-digit Flash value that the log reports as 8 bytes, L, F and H
            // values that the fuse test expects back as Lockbits, Fuse0 and Fuse1, and a 0 line
            // expected as Cal0.
            File.WriteAllText(Path.Combine(card, "alpha.prj"), "Device=demo chip\r\nFlash=0C9434000C944F00\r\nL=3C\r\nF=E2\r\nH=D9\r\n0=A5\r\n");
            // beta.prj has a 1200-digit Flash line; tests reach it by picking list index 1.
            File.WriteAllText(Path.Combine(card, "beta.prj"), "Device=other\r\nFlash=" + new string('5', 1200) + "\r\n");
            dialogs.Tick += AnswerDialog;
            dialogs.Start();
            form.Show();
            // Pumping messages once lets the form finish showing before any test reads a control.
            Application.DoEvents();
        }

        public void Dispose()
        {
            // The timer goes first so no Tick runs against a closed form.
            dialogs.Dispose();
            form.Close();
            form.Dispose();
            Directory.Delete(card, true);
            // File.Delete does not throw for a missing file, so tests that never wrote it still
            // clean up.
            File.Delete(card + ".prj");
        }

        /// <summary>
        /// Searches nested containers too; an unknown name throws IndexOutOfRangeException, and a
        /// control of another type throws InvalidCastException.
        /// </summary>
        T Get<T>(string name) where T : Control { return (T)form.Controls.Find(name, true)[0]; }

        string Log { get { return Get<Control>("Memo").Text; } }

        string Status { get { return Get<StatusStrip>("statusBar").Items[0].Text; } }

        ComboBox Files { get { return Get<ComboBox>("comboBoxFiles"); } }

        bool Enabled(string name) { return Get<Control>(name).Enabled; }

        void Click(string name)
        {
            // PerformClick does nothing on a disabled button, so without this check a wrong state
            // would surface only later as a WaitFor timeout.
            Assert.True(Enabled(name), name + " is disabled");
            Get<Button>(name).PerformClick();
            Application.DoEvents();
        }

        /// <summary>Presses the first buttons of Restart All, GetProgIDs, InitChannel, GetFiles, OpenAFile.</summary>
        void Press(int steps)
        {
            // Asking for more than five steps clicks all five.
            foreach (string name in Sequence.Take(steps))
                Click(name);
        }

        /// <summary>Runs a handler whose button the form keeps disabled at that point.</summary>
        void Handler(string method)
        {
            // A wrong name makes GetMethod return null, and Invoke then throws
            // NullReferenceException.
            typeof(Form1).GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { null, EventArgs.Empty });
        }

        int WaitFor(string text, int from = 0)
        {
            // Polls for up to 10 seconds, pumping messages between 10 ms sleeps so the form can
            // append lines, and returns the index of the first match at or after from.
            DateTime end = DateTime.Now.AddSeconds(10);
            while (Log.IndexOf(text, from, StringComparison.Ordinal) < 0)
            {
                // The failure message carries the whole log to show what did arrive.
                Assert.True(DateTime.Now < end, "no '" + text + "' in the log:\n" + Log);
                Application.DoEvents();
                Thread.Sleep(10);
            }
            return Log.IndexOf(text, from, StringComparison.Ordinal);
        }

        /// <summary>Answers the next modal dialog: types into its file name box, then presses the button.</summary>
        void Answer(string button, string text = null)
        {
            // Must be called before the click that opens the dialog; otherwise answer is null and
            // AnswerDialog closes the dialog unanswered.
            answer = button;
            typed = text;
        }

        /// <summary>Gives an open dialog the expected answer, and closes one that nobody expects.</summary>
        void AnswerDialog(object sender, EventArgs e)
        {
            // Any visible form other than the main one counts as the dialog; with none open the
            // tick does nothing.
            Form dialog = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f != form && f.Visible);
            if (dialog == null) return;
            Button press = dialog.Controls.OfType<Button>().FirstOrDefault(b => b.Text == answer);
            // Cleared before acting, so one Answer call covers one dialog, and a later dialog is
            // closed.
            answer = null;
            if (press == null)
            {
                dialog.Close();
                return;
            }
            if (typed != null)
                dialog.Controls.OfType<ComboBox>().First(c => c.GetType() == typeof(ComboBox) && c.Top == press.Top).Text = typed;
            press.PerformClick();
        }

        void AssertInOrder(params string[] parts)
        {
            int at = 0;
            foreach (string part in parts)
                at = WaitFor(part, at) + part.Length;
        }

        static System.Collections.Generic.IEnumerable<Button> AllButtons(Control parent)
        {
            foreach (Control c in parent.Controls)
            {
                if (c is Button) yield return (Button)c;
                // Recurses so buttons inside panels or group boxes are also yielded.
                foreach (Button b in AllButtons(c)) yield return b;
            }
        }

        [Fact]
        public void StartDisablesEveryButtonButRestartAll()
        {
            foreach (Button b in AllButtons(form))
                Assert.Equal(b.Name == "btnAbortAll", b.Enabled);
        }

        [Fact]
        public void RestartAllClearsTheLogAndEnablesGetProgIDs()
        {
            // Text is put in first so the test can tell that Restart All clears the log rather
            // than appending to it.
            Get<Control>("Memo").Text = "old lines";
            Press(1);
            Assert.StartsWith("AbortAll():", Log);
            Assert.DoesNotContain("old lines", Log);
            Assert.True(Enabled("btnGetProgIDs"));
            Assert.False(Enabled("btnInitChannel"));
        }

        [Fact]
        public void GetProgIDsCountsShortLinesAndShowsLongOnesAsContinuation()
        {
            Press(2);
            AssertInOrder("GetProgIDs: Device: 0->PRG-0001", "GetProgIDs: ->stand-in programmer library", "GetProgIDs: Devices found 1");
            Assert.True(Enabled("btnInitChannel"));
        }

        [Fact]
        public void InitChannelOpensTheChannel()
        {
            Press(3);
            WaitFor("Initchannel Channel: 0-> Result: progFound, Message: programmer PRG-0001 on channel 0");
            foreach (string name in new[] { "btnGetFiles", "btnTargetVoltage", "btnDownloadFile", "cbDownOverFlash" })
                Assert.True(Enabled(name), name);
            // OpenAFile stays disabled until GetFiles has filled the list.
            Assert.False(Enabled("btnOpenAFile"));
        }

        [Fact]
        public void GetFilesListsTheCardAndSelectsTheFirst()
        {
            Press(4);
            AssertInOrder("GetFileNames Channel: 0-> Result: resOk", "Place: 0 -> alpha.prj", "Place: 1 -> beta.prj");
            Assert.Equal(new[] { "alpha.prj", "beta.prj" }, Files.Items.Cast<string>());
            Assert.Equal(0, Files.SelectedIndex);
            Assert.Equal("Files found: 2", Status);
            Assert.True(Enabled("btnOpenAFile") && Enabled("btnDeleteFile") && Enabled("btnGetProjParams"));
        }

        [Fact]
        public void PickedFileIsTheOneOpened()
        {
            Press(4);
            // Changing the selection after GetFiles must change which file OpenAFile uses.
            Files.SelectedIndex = 1;
            Click("btnOpenAFile");
            WaitFor("OpenAFile Channel: 0 ,'beta.prj' -> Result: resOk");
        }

        [Fact]
        public void OpenAFileTogglesBetweenOpenAndClose()
        {
            Press(5);
            WaitFor("OpenAFile Channel: 0 ,'alpha.prj' -> Result: resOk");
            Assert.Equal("CloseAfile", Get<Button>("btnOpenAFile").Text);
            Assert.True(Enabled("btnEraseDevice") && Enabled("btnProgDevice") && Enabled("btnVerifyAll") && Enabled("btngetFuses"));
            // While a file is open, the list and GetFiles are locked.
            Assert.False(Enabled("comboBoxFiles") || Enabled("btnGetFiles"));

            Click("btnOpenAFile");
            WaitFor("CloseAfile Channel: 0-> Result: resOk");
            Assert.Equal(" FileOpen: none", Status);
            Assert.Equal("OpenAfile", Get<Button>("btnOpenAFile").Text);
            Assert.False(Enabled("btnEraseDevice") || Enabled("btnProgDevice") || Enabled("btnVerifyAll") || Enabled("btngetFuses"));
            Assert.True(Enabled("comboBoxFiles") && Enabled("btnGetFiles"));
        }

        [Fact]
        public void EraseDeviceErasesTheTarget()
        {
            Press(5);
            Click("btnEraseDevice");
            WaitFor("EraseDevice Channel: 0-> Result: resOk, Message: chip erased");
        }

        [Fact]
        public void GetTargetVoltageShowsVolts()
        {
            Press(3);
            Click("btnTargetVoltage");
            WaitFor("GetTargVolt Channel: 0 , -> Result: resOk, Message: 3.30 Volt");
            // The status bar shows the voltage reformatted, so 3.30 becomes 3.3 with a trailing
            // space.
            Assert.Equal("3.3 Volt ", Status);
        }

        [Fact]
        public void ProgramWalksEveryStepToDone()
        {
            Press(4);
            Files.SelectedIndex = 1;
            Click("btnOpenAFile");
            Click("btnProgDevice");
            // Each step marker must be followed by at least one progress star, and the target is
            // released after the timing line.
            AssertInOrder("ProgDevice Channel: 0-> Result: resOk", ">c< erase Chip", "*", ">F< program Flash", "*", ">V< verify Flash", "*",
                ">done< :) ", " sec.", "ReleaseTarget Channel: 0-> Result: resOk");
            Assert.Equal(" programming finished", Status);
            Assert.True(Enabled("btnVerifyAll"));
        }

        [Fact]
        public void PatchedProgramLeavesThePatchOnTheTarget()
        {
            Press(5);
            Get<CheckBox>("cbDownOverFlash").Checked = true;
            Click("btnProgDevice");
            AssertInOrder("ProgDevice DownOverBlockF is set : 0 -> Result: resOk, Message: 8 bytes patched at 0x07D0",
                "ProgDevice Channel: 0-> Result: resOk", ">done<");

            Get<CheckBox>("cbDownOverFlash").Checked = false;
            // The first click closes the file and the second reopens it without the patch, so the
            // failing verify shows the patched bytes stayed on the target.
            Click("btnOpenAFile");
            Click("btnOpenAFile");
            Click("btnVerifyAll");
            WaitFor(">Error<");
        }

        [Fact]
        public void VerifyAfterProgramEndsDone()
        {
            Press(5);
            Click("btnProgDevice");
            // The position of the program run's marker, so the verify's own later ">done<" can be
            // told apart by LastIndexOf.
            int done = WaitFor(">done<");
            Click("btnVerifyAll");
            AssertInOrder("VerifyDevice Channel: 0-> Result: resOk", ">V< verify Flash", ">done<");
            Assert.True(Log.LastIndexOf(">done<", StringComparison.Ordinal) > done);
        }

        [Fact]
        public void ReadFusesShowsTheProgrammedBytes()
        {
            Press(5);
            Click("btnProgDevice");
            WaitFor(">done<");
            Click("btngetFuses");
            // Fuse2, Fuse5 and Cal3 are checked only for their prefix, since alpha.prj gives them
            // no value.
            AssertInOrder("GetFuse Channel: 0-> Result: resOk", "Lockbits\t : 0x3C", "Fuse0\t\t : 0xE2", "Fuse1\t\t : 0xD9",
                "Fuse2\t\t : 0x", "Fuse5\t\t : 0x", "Cal0\t\t : 0xA5", "Cal3\t\t : 0x");
        }

        [Fact]
        public void DeleteFileRemovesItOrClosesTheOpenFile()
        {
            Press(4);
            // The confirmation dialog is answered with its Yes button.
            Answer("Yes");
            Click("btnDeleteFile");
            WaitFor("DeleteAfile Channel: 0 ,'alpha.prj' -> Result: resOk");
            Assert.Equal(new[] { "beta.prj" }, Files.Items.Cast<string>());
            Assert.False(File.Exists(Path.Combine(card, "alpha.prj")));

            // With beta.prj now open, Delete closes it instead, so the file stays on the card.
            Click("btnOpenAFile");
            Click("btnDeleteFile");
            WaitFor("CloseAfile Channel: 0-> Result: resOk");
            Assert.True(File.Exists(Path.Combine(card, "beta.prj")));
        }

        [Fact]
        public void FileUpCopiesTheChosenFileToTheCard()
        {
            // Written beside the card rather than in it, so the upload has to copy it in, and the
            // list then gains it at place 2.
            string local = card + ".prj";
            File.WriteAllText(local, "Flash=00112233\r\n");
            Press(3);
            Answer("Open", local);
            Click("btnDownloadFile");
            AssertInOrder("DownloadAFile in progress", "DownloadAFile Channel: 0 -> Result: resOk", "Place: 2 -> " + Path.GetFileName(local));
            Assert.Contains(Path.GetFileName(local), Files.Items.Cast<string>());
            Assert.Equal(File.ReadAllText(local), File.ReadAllText(Path.Combine(card, Path.GetFileName(local))));
        }

        [Fact]
        public void GetProjParamsListsTheParametersThenCloses()
        {
            Press(4);
            Click("btnGetProjParams");
            // Parameters are numbered from 0 in file order, and Flash is reported as a byte count,
            // not as its digits.
            AssertInOrder("GetProjParams: alpha.prj", "Parm: 0-> Device=demo chip", "Parm: 1-> Flash=8 bytes", "Parm: 2-> L=3C",
                "Parm: 5-> 0=A5", "CloseAfile Channel: 0-> Result: resOk");
        }

        [Fact]
        public void DoubleClickClearsTheLog()
        {
            Press(2);
            // OnDoubleClick is protected, so reflection raises DoubleClick on the Memo.
            typeof(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(Get<Control>("Memo"), new object[] { EventArgs.Empty });
            Assert.Equal("", Log);
        }

        [Fact]
        public void MistakesGiveTheirOwnLogLines()
        {
            Press(4);
            // Emptying the card after the list was filled means the next GetFiles finds nothing,
            // leaving no file to open or delete.
            foreach (string file in Directory.GetFiles(card))
                File.Delete(file);
            Click("btnGetFiles");
            Click("btnOpenAFile");
            Click("btnGetProjParams");
            // These buttons are disabled at this point, so their handlers are called directly to
            // reach their error lines.
            Handler("btnDeleteFile_Click");
            Handler("btnProgDevice_Click");
            Handler("btnVerifyAll_Click");
            Handler("btngetFuses_Click");
            AssertInOrder("OpenAFile Channel: 0 , ERROR : not File seleted !!", "GetProjParams: no File selected",
                "DeleteAfile Channel: 0 , ERROR : not File seleted !!", "ProgDevice Channel: 0 , ERROR : no File open !!",
                "VerifyDevice Channel: 0 , ERROR : no File open !!", "GetFuse Channel: 0 , ERROR : no File open !!");

            // One new file lets a file be opened again, and DownloadAFile must then refuse while
            // it is open.
            File.WriteAllText(Path.Combine(card, "alpha.prj"), "Flash=00\r\n");
            Click("btnGetFiles");
            Click("btnOpenAFile");
            Click("btnDownloadFile");
            WaitFor("DownloadAFile Channel: 0 , ERROR :  File is open !!");
        }

        [Fact]
        public void TokenizerSplitsOnCrAndLfSkippingBlankLines()
        {
            // Consecutive CR and LF produce no empty token, and NextToken returns null once the
            // tokens run out.
            var tokens = new Form1.Tokenizer("A\r\n\r\nB\nC\r");
            Assert.Equal(3, tokens.CountTokens());
            Assert.Equal(new[] { "A", "B", "C", null }, new[] { tokens.NextToken(), tokens.NextToken(), tokens.NextToken(), tokens.NextToken() });
            // A null text behaves as an empty one.
            var none = new Form1.Tokenizer(null);
            Assert.Equal(0, none.CountTokens());
            Assert.Null(none.NextToken());
        }

        [Fact]
        public void RefusedPatchStopsBeforeProgDevice()
        {
            Press(5);
            Get<CheckBox>("cbDownOverFlash").Checked = true;
            Get<TextBox>("edDownOverFlash").Text = "65530";
            Click("btnProgDevice");
            WaitFor("ProgDevice DownOverBlockF is set : 0 -> Result: ParmErr");
            // A refused patch must stop the run before ProgDevice is logged at all.
            Assert.DoesNotContain("ProgDevice Channel", Log);
        }

        [Fact]
        public void VerifyOfAnErasedTargetEndsInErrorAndStopsPolling()
        {
            Press(5);
            Click("btnEraseDevice");
            Click("btnVerifyAll");
            int error = WaitFor(">Error<");
            string log = Log;
            // After the error, 40 pumped waits of 10 ms must leave the log unchanged, which shows
            // the form stopped polling.
            for (int i = 0; i < 40; i++)
            {
                Application.DoEvents();
                Thread.Sleep(10);
            }
            Assert.Equal(log, Log);
            Assert.True(Enabled("btnVerifyAll"));

            // The programmer reaches the same error again before the next verify's first poll.
            Click("btnVerifyAll");
            int status = 0;
            // The status is read directly once before the form polls, and a second ">Error<" must
            // still appear past the first.
            GetProgStatus(0, ref status, new StringBuilder(100));
            WaitFor(">Error<", error + 1);
        }
    }
}
