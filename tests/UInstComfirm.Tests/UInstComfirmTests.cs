using System;
using System.Collections.Concurrent;
using System.Diagnostics;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using UInstComfirm;
using Xunit;

namespace UInstComfirm.Tests
{
    /// <summary>
    /// Runs UInstComfirm.exe (its own Main) and its Form1 against the sign-in stand-in that
    /// stubs/start.sh starts on 127.0.0.1:8733. The stand-in is given one user through its users
    /// file; the users file and the message file are restored after each test.
    /// </summary>
    public class UInstComfirmTests : IDisposable
    {
        const string User = "uinst-tester";
        const string GoodPassword = "right-pass";

        static readonly string MessageFile = Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Dratavex", "BeldaZo", "BeldaZoMsgs.txt");
        static readonly string UsersFile = Path.Combine(RepoRoot(), "stubs", "BeldaZoLogin", "data", "users.txt");

        readonly string usersBefore;
        readonly string messageBefore;

        public UInstComfirmTests()
        {
            usersBefore = File.Exists(UsersFile) ? File.ReadAllText(UsersFile) : null;
            messageBefore = File.Exists(MessageFile) ? File.ReadAllText(MessageFile) : null;
            Directory.CreateDirectory(Path.GetDirectoryName(UsersFile));
            File.AppendAllText(UsersFile, Environment.NewLine + User + " " + GoodPassword + Environment.NewLine);
            File.Delete(MessageFile);
        }

        public void Dispose()
        {
            Restore(UsersFile, usersBefore);
            Restore(MessageFile, messageBefore);
        }

        [Fact]
        public void GoodCredentials_ExitOne_WhenTheLicenceIsRefused_AndWriteUninstall()
        {
            Assert.Equal(1, RunProgram(true, User, GoodPassword));
            Assert.Equal("uninstall", File.ReadAllText(MessageFile));
        }

        [Fact]
        public void WrongPassword_ExitsZero_AndWritesNothing()
        {
            Assert.Equal(0, RunProgram(true, User, "wrong-pass"));
            Assert.False(File.Exists(MessageFile));
        }

        [Fact]
        public void OneArgument_ExitsZero_WithoutOpeningAWindow()
        {
            // Run with no X display: any window would fail to open.
            Assert.Equal(0, RunProgram(false, User));
            Assert.False(File.Exists(MessageFile));
        }

        [Fact]
        public void SilentForm_NeverShows_AndStillSignsIn()
        {
            bool everVisible = false;
            Form1 form = RunForm(true, f => f.VisibleChanged += (s, e) => everVisible |= f.Visible);
            Assert.False(everVisible);
            Assert.True(form.IsLoggedInSuccessfully);
            Assert.False(form.IsRegisteredUser);
        }

        [Fact]
        public void Cancel_EndsWithBothFalse_EvenForGoodCredentials()
        {
            Form1 form = RunForm(false, f => f.Shown += (s, e) => f.btnCancel.PerformClick());
            Assert.False(form.IsLoggedInSuccessfully);
            Assert.False(form.IsRegisteredUser);
        }

        /// <summary>Runs the built program as a user would, under Mono with MONO_IOMAP=all.</summary>
        static int RunProgram(bool withDisplay, params string[] args)
        {
            ProcessStartInfo psi = new ProcessStartInfo("mono", "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UInstComfirm.exe") + "\" " + string.Join(" ", args));
            psi.UseShellExecute = false;
            psi.EnvironmentVariables["MONO_IOMAP"] = "all";
            if (!withDisplay)
                psi.EnvironmentVariables.Remove("DISPLAY");
            using (Process p = Process.Start(psi))
            {
                Assert.True(p.WaitForExit(60000), "UInstComfirm.exe did not exit");
                return p.ExitCode;
            }
        }

        /// <summary>
        /// Runs Form1 with the test user's good credentials as Program does. Mono runs WinForms
        /// message loops on one thread only, so every Form1 here runs on the same STA thread.
        /// </summary>
        static Form1 RunForm(bool silent, Action<Form1> watch)
        {
            Form1 form = null;
            Exception error = null;
            ManualResetEventSlim done = new ManualResetEventSlim();
            UiThread.Add(() =>
            {
                try
                {
                    form = new Form1 { UserName = User, Password = GoodPassword, Silent = silent ? "true" : "false" };
                    watch(form);
                    Application.Run(form);
                }
                catch (Exception ex) { error = ex; }
                finally { done.Set(); }
            });
            Assert.True(done.Wait(60000), "Form1 did not close");
            Assert.Null(error);
            return form;
        }

        static readonly BlockingCollection<Action> UiThread = StartUiThread();

        static BlockingCollection<Action> StartUiThread()
        {
            BlockingCollection<Action> work = new BlockingCollection<Action>();
            Thread t = new Thread(() => { foreach (Action a in work.GetConsumingEnumerable()) a(); }) { IsBackground = true };
            t.SetApartmentState(ApartmentState.STA);
            t.Start();
            return work;
        }

        static void Restore(string path, string content)
        {
            if (content == null)
                File.Delete(path);
            else
                File.WriteAllText(path, content);
        }

        static string RepoRoot()
        {
            string dir = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(dir, "BeldaZo.sln")))
                dir = Path.GetDirectoryName(dir.TrimEnd(Path.DirectorySeparatorChar));
            return dir;
        }
    }
}
