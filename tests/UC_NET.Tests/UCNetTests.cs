/*
 * Runs the customization program's forms and helpers against a fresh temporary folder, its out
 * subfolder and registry keys that each test sets up for itself. The constructor sets the security
 * policy value to 1 and removes the program's keys, the test key and the storage profiles, so no
 * test sees values left by another; Dispose removes the folder, any files recorded for the root
 * folder, and TaskList's state. Private fields of forms are read by reflection through Field,
 * message boxes are closed through Closing, which hands back their text, and modal customization
 * runs end through Customize, which watches the progress form from a timer. Parallel runs are
 * turned off because the tests share the registry and the root folder.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using BribeRia.SenseSDK;
using Microsoft.Win32;
using UC_NET;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace UC_NET.Tests
{
    /// <summary>
    /// The program's forms and classes over folders and registry keys of the tests' own; the
    /// security policy is relaxed unless a test says otherwise.
    /// </summary>
    public class UCNetTests : IDisposable
    {
        /// <summary>
        /// Selects private instance members, for the fields and protected methods reached by
        /// reflection.
        /// </summary>
        const BindingFlags NonPublic = BindingFlags.NonPublic | BindingFlags.Instance;
        /// <summary>
        /// A local-machine key the test files write to and the tests read back.
        /// </summary>
        const string TestKey = @"Software\UCNetTests";
        /// <summary>
        /// A folder unique to each test instance, named from a new GUID, so files of different
        /// tests never collide.
        /// </summary>
        readonly string root = Path.Combine(Path.GetTempPath(), "ucnet-" + Guid.NewGuid().ToString("N"));
        readonly string output;
        /// <summary>
        /// Paths the program writes into the root folder, deleted in Dispose.
        /// </summary>
        readonly List<string> rootFiles = new List<string>();

        public UCNetTests()
        {
            // out is where the customization lists send their copies, moves, shortcuts and
            // backups.
            output = Directory.CreateDirectory(Path.Combine(root, "out")).FullName;
            // Value 1 is the state the tests run under; the Start test sets 0 to see the check
            // refuse.
            Set(@"Security\Policies\Policies", "0000101a", 1);
            // The false argument lets a missing key pass without an error, so each test starts
            // without these keys.
            Registry.LocalMachine.DeleteSubKeyTree(@"Software\XDA", false);
            Registry.LocalMachine.DeleteSubKeyTree(TestKey, false);
            Registry.LocalMachine.DeleteSubKeyTree(@"System\StorageManager", false);
        }

        public void Dispose()
        {
            Directory.Delete(root, true);
            rootFiles.ForEach(File.Delete);
            // Clears what TaskList holds so it can't reach the next test.
            TaskList.ClearAll();
        }

        static void Set(string key, string name, object value)
        {
            // CreateSubKey opens the key, or creates it with any missing parents.
            using (RegistryKey k = Registry.LocalMachine.CreateSubKey(key))
                k.SetValue(name, value);
        }

        static object Get(string key, string name) => RegUtil.Reg_GetValue(Registry.LocalMachine, key, name);

        /// <summary>
        /// Reads a private instance field by name and casts it; a wrong name or type throws and
        /// fails the test.
        /// </summary>
        static T Field<T>(object owner, string name) => (T)owner.GetType().GetField(name, NonPublic).GetValue(owner);

        /// <summary>
        /// A file under the test's folder, with its folders.
        /// </summary>
        string Write(string relative, string text)
        {
            string path = Path.Combine(root, relative);
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            File.WriteAllText(path, text);
            return path;
        }

        /// <summary>
        /// A file the program puts in this machine's root folder (where the device's special
        /// folders are empty), removed after the test.
        /// </summary>
        string InRoot(string name)
        {
            // Recorded with a leading slash so Dispose deletes the same path the program wrote.
            rootFiles.Add("/" + name);
            return "/" + name;
        }

        /// <summary>
        /// Closes the MessageBoxForm raised while the action runs, so the test doesn't block on it;
        /// the tests compare the returned string with that box's text.
        /// </summary>
        static string Closing(Action action) => OpenWindows.When("MessageBoxForm", box => box.Close(), action);

        /// <summary>
        /// Searches the top menus, their items and one level below, each parent before its
        /// children, and takes the first item with the text; if none matches, First throws.
        /// </summary>
        static MenuItem Menu(Form form, string text) =>
            form.Menu.MenuItems.Cast<MenuItem>().SelectMany(m => m.MenuItems.Cast<MenuItem>().SelectMany(s => s.MenuItems.Cast<MenuItem>().Prepend(s)).Prepend(m)).First(m => m.Text == text);

        /// <summary>
        /// A folder with one file of each kind the steps read; the CAB has no installer and the
        /// script no MortScript here, so they end in errors.
        /// </summary>
        string CustomizationFolder()
        {
            // The two data files feed the wildcard copy, and old.txt is there for the delete step.
            Write("card/xda_uc/data/one.txt", "one");
            Write("card/xda_uc/data/two.txt", "two");
            Write("out/old.txt", "old");
            Write("card/xda_uc/settings.reg", "REGEDIT4\r\n\r\n[HKEY_LOCAL_MACHINE\\" + TestKey + "]\r\n\"FromReg\"=\"yes\"\r\n");
            Write("card/xda_uc/config.xml", "<wap-provisioningdoc><characteristic type=\"Registry\"><characteristic type=\"HKLM\\" + TestKey + "\"><parm name=\"FromXml\" value=\"7\" datatype=\"integer\"/></characteristic></characteristic></wap-provisioningdoc>");
            // A file named blocked sits where the copy list asks for a folder, so copying one.txt
            // into out/blocked fails, and the log reports one copy error.
            Write("out/blocked", "a file where a folder is asked for");
            // Each line is target=source; the first copies every .txt in data into out/copied.
            Write("card/xda_uc/UC_NET_CopyFiles.txt", "# copies\r\n" + output + "/copied=" + root + "/card/xda_uc/data/*.txt\r\n" + output + "/blocked/one.txt=" + root + "/card/xda_uc/data/one.txt\r\n");
            Write("card/xda_uc/UC_NET_Delete.txt", output + "/old.txt\r\n");
            Write("card/xda_uc/UC_NET_CreateShortcuts.txt", output + "/Notes.lnk=\\Windows\\notes.exe\r\n");
            // Backs the test key up to out/backup.reg, which then holds the value set from
            // config.xml.
            Write("card/xda_uc/UC_NET_BackupReg.txt", output + "/backup.reg=HKEY_LOCAL_MACHINE\\" + TestKey + "\r\n");
            Write("card/xda_uc/app.cab", "cab");
            // Written as UTF-16 through Encoding.Unicode, unlike the files from Write.
            File.WriteAllText(Path.Combine(root, "card/xda_uc/more.rgu"), "REGEDIT4\r\n\r\n[HKEY_LOCAL_MACHINE\\" + TestKey + "]\r\n\"FromRgu\"=\"yes\"\r\n", System.Text.Encoding.Unicode);
            Write("card/xda_uc/tomove/move.txt", "move");
            Write("card/xda_uc/UC_NET_MoveFiles.txt", output + "/moved.txt=" + root + "/card/xda_uc/tomove/move.txt\r\n");
            // The run line has /bin/sh write run into out/ran.txt, which the test reads back.
            Write("card/xda_uc/UC_NET_Run.txt", "\"/bin/sh\" -c \"echo run > " + output + "/ran.txt\"\r\n");
            // An entry under Execute, counted with the Run line as two steps in the TaskList test.
            Write("card/xda_uc/Execute/started", "");
            Write("card/xda_uc/contacts.pib", "pib");
            Write("card/xda_uc/script.mscr", "");
            Write("card/xda_uc/UC_NET_RefreshToday.txt", "");
            return Path.Combine(root, "card/xda_uc");
        }

        /// <summary>
        /// The progress window over the folder, without the final question; OK once it is done.
        /// </summary>
        static FormCustomizationProgress Customize(string folder, bool portable, Action<FormCustomizationProgress> whileRunning = null)
        {
            var progress = new FormCustomizationProgress(false, folder, null, portable, true);
            // A Windows Forms timer ticks inside the dialog's message loop, so it can act while
            // ShowDialog blocks.
            var timer = new Timer { Interval = 50 };
            timer.Tick += (sender, e) =>
            {
                // whileRunning gets only the first tick and is dropped after it.
                whileRunning?.Invoke(progress);
                whileRunning = null;
                // Once completed_ is true the timer stops, and the test relies on clicking Cancel
                // to close the finished dialog so ShowDialog returns.
                if (Field<bool>(progress, "completed_"))
                {
                    timer.Stop();
                    Field<MenuItem>(progress, "mnuCancel").PerformClick();
                }
            };
            timer.Start();
            progress.ShowDialog();
            timer.Dispose();
            return progress;
        }

        [Fact]
        public void Start_ListsCardProgramAndGivenFolders_SelectsTheGiven_ShowsItsWelcome_PortableOn()
        {
            // The card folder comes from the storage profile's Folder value, with a folder created
            // under it for the program to list.
            Directory.CreateDirectory(Path.Combine(root, "card/XDA_UC"));
            Set(@"System\StorageManager\Profiles\SDMemory", "Folder", Path.Combine(root, "card"));
            string given = Path.GetDirectoryName(Write("given/UC_NET_WelcomeMessage.txt", "Welcome to this folder"));
            Form1 form = null;
            // Form1 shows the given folder's welcome text in a message box; Closing closes it and
            // returns the text, which ends with a line break.
            string welcome = Closing(() => { form = new Form1(given); form.Show(); });
            try
            {
                Assert.Equal("Welcome to this folder\r\n", welcome);
                var folders = Field<SensePanelComboItem>(form, "comboFolders");
                // Expected order: the card's folder, the program's own folder, then the given one,
                // which is selected at index 2.
                Assert.Equal(new[] { Util.PathWithBackslash(Path.Combine(root, "card")) + "XDA_UC", Util.GetAppFolder(), given }, folders.Items.Select(i => i.Text));
                Assert.Equal(2, folders.SelectedIndex);
                Assert.Equal(ItemStatus.On, Field<SensePanelOnOffItem>(form, "itmOnOffPortable").Status);
            }
            finally
            {
                form.Close();
            }

            // With the policy value at 0, the check shows the not-relaxed message, returns false
            // and leaves the value at 0.
            Set(@"Security\Policies\Policies", "0000101a", 0);
            bool relaxed = true;
            Assert.Equal(Properties.Resources.String_SecurityIsNotRelaxed, Closing(() => relaxed = Util.CheckSecurityIsRelaxed()));
            Assert.False(relaxed);
            Assert.Equal(0, Get(@"Security\Policies\Policies", "0000101a"));
        }

        [Fact]
        public void Browse_WalksIntoAFolderAndHandsThePickedOneBack_CancelAndBackAtTheTopHandNothing()
        {
            Directory.CreateDirectory(Path.Combine(root, "pick/inner"));
            var dialog = new OpenFolderDialog();
            dialog.Show();
            var list = Field<SenseListControl>(dialog, "senseListCtrl");
            // OnMouseDown and OnMouseUp are protected on Control, so the tap is made through
            // reflection, 5 pixels into the item's row.
            void Tap(SenseListControl.ISenseListItem item, int x)
            {
                var e = new MouseEventArgs(MouseButtons.Left, 1, x, item.ClientRectangle.Top + 5, 0);
                typeof(Control).GetMethod("OnMouseDown", NonPublic).Invoke(list, new object[] { e });
                typeof(Control).GetMethod("OnMouseUp", NonPublic).Invoke(list, new object[] { e });
            }
            // Finds the row whose name, without trailing slashes, ends with the given step.
            SenseListControl.ISenseListItem Item(string path) => Enumerable.Range(0, list.Count).Select(i => list[i]).First(i => i.Name.TrimEnd('/', '\\').EndsWith(path));
            // Each segment of the path to pick is tapped at its row's right end to walk into that
            // folder; the tap near the left of inner then picks it and closes the dialog.
            foreach (string step in Path.Combine(root, "pick").Split('/').Where(s => s.Length > 0))
                Tap(Item(step), list.Width - 10);
            Tap(Item("inner"), 20);
            Assert.True(dialog.IsDisposed);
            Assert.EndsWith("pick/inner", dialog.strPath_.Replace('\\', '/').TrimEnd('/'));

            var cancelled = new OpenFolderDialog();
            cancelled.Show();
            // Cancel leaves strPath_ empty.
            Menu(cancelled, Properties.Resources.String_Menu_Cancel).PerformClick();
            Assert.Equal("", cancelled.strPath_);

            var back = new OpenFolderDialog();
            back.Show();
            // Back at the top folder closes the dialog.
            Menu(back, Properties.Resources.String_Menu_Back).PerformClick();
            Assert.True(back.IsDisposed);
        }

        [Fact]
        public void Groups_ShowLabelCommentStateAndIcon_OKHandsOnTheChecked_CancelNone()
        {
            // A group file gives label, comment and state in that order; g2's lone label line
            // leaves the comment null and the state On.
            Write("groups/g1/UC_NET_Group.txt", "First group\r\nIts comment\r\nOff\r\n");
            Write("groups/g1/a.reg", "REGEDIT4");
            Write("groups/g2/UC_NET_Group.txt", "Second group\r\n");
            Write("groups/g2/b.reg", "REGEDIT4");
            // A PNG beside the group file becomes the item's thumbnail.
            new System.Drawing.Bitmap(8, 8).Save(Path.Combine(root, "groups/g2/UC_NET_Group.png"));
            string folder = Path.Combine(root, "groups");
            // FolderHasGroups is asked about the folder that holds g1 and g2.
            Assert.True(FormGroups.FolderHasGroups(folder));

            var groups = new FormGroups(folder, true);
            groups.Show();
            var items = Field<List<SensePanelCheckboxItem>>(groups, "subdirectoryEntries_");
            Assert.Equal(new[] { ("First group", "Its comment", ItemStatus.Off), ("Second group", null, ItemStatus.On) }, items.Select(i => (i.PrimaryText, i.SecondaryText, i.Status)));
            Assert.NotNull(items[1].IThumbnail ?? (object)items[1].Thumbnail);
            // Swapping the checks shows OK hands on what is checked when it is clicked, not the
            // starting states.
            items[0].Status = ItemStatus.On;
            items[1].Status = ItemStatus.Off;
            Menu(groups, "OK").PerformClick();
            Assert.Equal(new[] { Path.Combine(folder, "g1") }, FormGroups.GetResults());

            var cancelled = new FormGroups(folder, true);
            cancelled.Show();
            Menu(cancelled, Properties.Resources.String_Menu_Cancel).PerformClick();
            // Cancel leaves no results, even after the earlier OK.
            Assert.Empty(FormGroups.GetResults());
        }

        [Fact]
        public void Customize_RunsEveryStepOfTheFolder_CountsErrors_PausesAndResumes_SavesTheLog()
        {
            string folder = CustomizationFolder();
            bool pausedHeld = false;
            // On the first tick the run is paused, window messages are pumped for 700 ms, and
            // completed_ must still be false; resuming switches the menu text back.
            FormCustomizationProgress progress = Customize(folder, true, running =>
            {
                MenuItem pause = Field<MenuItem>(running, "mnuPause");
                pause.PerformClick();
                Assert.Equal(Properties.Resources.String_Menu_Resume, pause.Text);
                DateTime end = DateTime.Now.AddMilliseconds(700);
                while (DateTime.Now < end)
                    Application.DoEvents();
                pausedHeld = !Field<bool>(running, "completed_");
                pause.PerformClick();
                Assert.Equal(Properties.Resources.String_Menu_Pause, pause.Text);
            });
            Assert.True(pausedHeld);
            // Each of the three registry files set its value.
            Assert.Equal(("yes", 7, "yes"), (Get(TestKey, "FromReg"), Get(TestKey, "FromXml"), Get(TestKey, "FromRgu")));
            // The move left no source behind, and echo wrote run with a newline.
            Assert.Equal(("move", false, "run\n"), (File.ReadAllText(Path.Combine(output, "moved.txt")), File.Exists(Path.Combine(folder, "tomove/move.txt")), File.ReadAllText(Path.Combine(output, "ran.txt"))));
            Assert.Equal(new[] { "one", "two" }, Directory.GetFiles(Path.Combine(output, "copied")).OrderBy(f => f).Select(File.ReadAllText));
            Assert.False(File.Exists(Path.Combine(output, "old.txt")));
            // The shortcut file holds the target's length, a #, then the target: 20 for
            // "\Windows\notes.exe" counted with its quotes.
            Assert.Equal("20#\"\\Windows\\notes.exe\"", File.ReadAllText(Path.Combine(output, "Notes.lnk")));
            // The backup writes the integer from config.xml in dword form.
            Assert.Contains("\"FromXml\"=dword:00000007", File.ReadAllText(Path.Combine(output, "backup.reg")));

            int errors = Field<int>(progress, "errors_"), warnings = Field<int>(progress, "warnings_");
            // app.cab is logged as an error and script.mscr as a warning.
            Assert.True(errors >= 1);
            string log = File.ReadAllText(Path.Combine(folder, "UC_NET_LOG.txt"));
            Assert.Contains("[OK]" + folder + "/contacts.pib", log);
            Assert.Contains("[WARNING]" + folder + "/script.mscr", log);
            Assert.Contains("[ERROR]" + folder + "/app.cab", log);
            Assert.Contains(string.Format(Properties.Resources.String_LOG_Copy_Files_ALL_Error, 1), log);
            // The log ends with the errors line, carrying the same count as errors_.
            Assert.EndsWith(string.Format(Properties.Resources.String_MoreItem_Errors, errors), log.TrimEnd());
            Assert.True(warnings >= 1);
            // The log is saved as UC_NET_LOG.txt in the customization folder.
            Assert.Equal(Path.Combine(folder, "UC_NET_LOG.txt"), progress.logFileName_);
        }

        [Fact]
        public void PortableOff_AppliesTheRegistryListsAfterTheFolders()
        {
            // With portable off, the folder supplies one shortcut and the program's registry lists
            // supply a file copy, a folder copy, a shortcut and a delete.
            string folder = Path.GetDirectoryName(Write("card/xda_uc/UC_NET_CreateShortcuts.txt", output + "/Folder.lnk=\\Windows\\a.exe\r\n"));
            Write("data/one.txt", "one");
            Write("out/gone.txt", "gone");
            Set(@"Software\XDA\FileCopy", output + "/fromreg.txt", Path.Combine(root, "data/one.txt"));
            Set(@"Software\XDA\DirCopy", output + "/dircopy", Path.Combine(root, "data"));
            Set(@"Software\XDA\AutoShortCut", output + "/Registry.lnk", "\\Windows\\b.exe");
            Set(@"Software\XDA\Delete", output + "/gone.txt", "");
            Customize(folder, false);
            Assert.Equal("one", File.ReadAllText(Path.Combine(output, "fromreg.txt")));
            Assert.True(File.Exists(Path.Combine(output, "dircopy/one.txt")));
            Assert.False(File.Exists(Path.Combine(output, "gone.txt")));
            string log = File.ReadAllText(Path.Combine(folder, "UC_NET_LOG.txt"));
            // The folder's shortcut is logged before the registry's, so the registry lists ran
            // after the folder.
            Assert.True(log.IndexOf("Folder.lnk") < log.IndexOf("Registry.lnk"));
            Assert.True(File.Exists(Path.Combine(output, "Registry.lnk")));
        }

        [Fact]
        public void Menu_ShortcutToThisFolderAndAboutBoxes()
        {
            string folder = Path.GetDirectoryName(Write("menu/xda_uc/a.reg", "REGEDIT4"));
            var form = new Form1(folder);
            form.Show();
            Menu(form, Properties.Resources.String_Menu_Shortcut).PerformClick();
            // The shortcut goes to the root as UC_NET plus the folder name; after the first # it
            // starts the program with /base= and the quoted folder, and the split into two parts
            // keeps any later # in the target.
            Assert.Equal("\"" + Util.GetAppFullPath() + "\" /base=\"" + folder + "\"", File.ReadAllText(InRoot("UC_NET xda_uc.lnk")).Split(new[] { '#' }, 2)[1]);
            // The text of the first About box includes the program's version.
            Assert.Contains(Util.AppVersion(), Closing(() => Menu(form, Properties.Resources.String_Menu_About_UC_NET).PerformClick()));
            bool aboutShown = false;
            // The second About item must open an ITranslucentForm named SenseAboutBox, which is
            // closed at once.
            OpenWindows.When("ITranslucentForm", about => { aboutShown = about.Name == "SenseAboutBox"; about.Close(); }, () => Menu(form, Properties.Resources.String_Menu_About_SenseSDK).PerformClick());
            Assert.True(aboutShown);
            // Show Log is expected disabled while this form has run nothing.
            Assert.False(Field<MenuItem>(form, "menuItem_ShowLog").Enabled);
            form.Close();
        }

        [Fact]
        public void CommandLine_AppliesARegistryListWithoutAWindowAndSavesTheLog_ChefModeLocksTheWindow()
        {
            Write("data/one.txt", "one");
            Set(@"Software\XDA\FileCopy", output + "/fromreg.txt", Path.Combine(root, "data/one.txt"));
            string log = InRoot("UC_NET_LOG.txt");
            // Runs the assembly's entry point with /COPYFILES: the registry's FileCopy list is
            // applied without a window, and the log goes to the root folder.
            typeof(Form1).Assembly.EntryPoint.Invoke(null, new object[] { new[] { "/COPYFILES" } });
            Assert.Equal("one", File.ReadAllText(Path.Combine(output, "fromreg.txt")));
            Assert.Contains("fromreg.txt", File.ReadAllText(log));
            // StopLogAndSaveIt on a fresh run records an end time no earlier than the moment taken
            // just before it.
            var run = new FormCustomizationProgress();
            DateTime ending = DateTime.Now;
            run.StopLogAndSaveIt();
            Assert.True(Field<DateTime>(Field<UC_NET_Log>(run, "log_"), "end_") >= ending);

            string folder = Directory.CreateDirectory(Path.Combine(root, "chef")).FullName;
            // The chef key fixes the folder, turns portable off, and disables exit and the final
            // message; Form1(true) must lock each of these in.
            Set(@"Software\XDA\ChefCustomization", "Folder", folder);
            Set(@"Software\XDA\ChefCustomization", "Portable", 0);
            Set(@"Software\XDA\ChefCustomization", "DisableExit", 1);
            Set(@"Software\XDA\ChefCustomization", "DisableFinalMessage", 1);
            var chef = new Form1(true);
            Assert.Equal(new[] { folder }, Field<SensePanelComboItem>(chef, "comboFolders").Items.Select(i => i.Text));
            Assert.False(Field<SensePanelComboItem>(chef, "comboFolders").Enabled);
            Assert.False(Field<MenuItem>(chef, "menuItem_EXIT").Enabled);
            Assert.Equal((ItemStatus.Off, false), (Field<SensePanelOnOffItem>(chef, "itmOnOffPortable").Status, Field<SensePanelOnOffItem>(chef, "itmOnOffPortable").Enabled));
            Assert.True(Field<bool>(chef, "bDisableFinalMessage_"));
            chef.Dispose();
        }

        [Theory]
        [InlineData(3, 2, false, true)]
        [InlineData(2, 2, true, false)]
        [InlineData(1, 2, false, false)]
        public void Chef_RunsOnItsBootCount_SchedulesBefore_RemovesTheStartupAfter(int chefBoot, int systemBoot, bool runs, bool scheduled)
        {
            // The startup shortcut first gets old content, so the test can tell whether the run
            // leaves, rewrites or removes it.
            string startup = InRoot("UC_NET_ChefCustomizationNextBoot.lnk");
            File.WriteAllText(startup, "old");
            // Chef boot 3 over system boot 2 means no run, and the shortcut now ends with
            // /ChefCustomization for the next boot; equal counts run, and the file stays without
            // pointing there; chef boot 1 means no run, and the shortcut is gone.
            Set(@"Software\XDA\ChefCustomization", "BootCount", chefBoot);
            Set(@"Comm", "BootCount", systemBoot);
            Assert.Equal(runs, new FormCustomizationProgress().XDAUC_ChefCustomization());
            Assert.Equal(scheduled || runs, File.Exists(startup));
            Assert.Equal(scheduled, File.Exists(startup) && File.ReadAllText(startup).EndsWith("/ChefCustomization"));
        }

        [Fact]
        public void CommandFiles_SkipCommentsAndEmptyTargets_ExpandWildcards_FollowMarkersAndNameOrder()
        {
            Write("src/a.txt", "a");
            Write("src/b.log", "b");
            Directory.CreateDirectory(Path.Combine(root, "src/sub"));
            Write("cmd/UC_NET_CopyFiles_b.txt", "# comment\r\n; comment\r\n// comment\r\n" + output + "/empty=\r\n" + output + "/f=" + root + "/src/*\r\n");
            Write("cmd/UC_NET_CopyDirectories_a.txt", output + "/d=" + root + "/src/*\r\n");
            Write("cmd/UC_NET_CopyX.txt", output + "/both=" + root + "/src/*.txt\r\n" + output + "/one=" + root + "/src/a.txt\r\n");
            // Lists are read in name order (CopyDirectories_a, CopyFiles_b, CopyX), so d/sub comes
            // first and the CopyX targets last; the two wildcard files in between are sorted
            // before comparing.
            var tasks = UC_NET_Portable.GetCopyParams(new DirectoryInfo(Path.Combine(root, "cmd")), false);
            string[] targets = tasks.Select(t => t.DstPath.Substring(output.Length + 1).Replace('\\', '/')).ToArray();
            // both gets only a.txt from *.txt, and one keeps its plain target.
            Assert.Equal(new[] { "d/sub", "f/a.txt", "f/b.log", "both/a.txt", "one" }, targets.Take(1).Concat(targets.Skip(1).Take(2).OrderBy(t => t)).Concat(targets.Skip(3)));

            // A delete wildcard expands to each file in src; plain.txt stays in the list even
            // though it doesn't exist.
            Write("cmd/UC_NET_DeleteFiles.txt", root + "/src/*\r\n# kept\r\n" + root + "/plain.txt\r\n");
            var deletes = UC_NET_Portable.GetDeleteFilesParams(new DirectoryInfo(Path.Combine(root, "cmd")));
            string[] paths = deletes.Select(d => d.SrcPath.Substring(root.Length + 1)).ToArray();
            Assert.Equal(new[] { "src/a.txt", "src/b.log", "plain.txt" }, paths.Take(2).OrderBy(p => p).Concat(paths.Skip(2)));
        }

        [Fact]
        public void TaskList_CountsTheStepsOfAFolder_AndOfItsNumberedSubfolders()
        {
            string folder = CustomizationFolder();
            Write("card/xda_uc/b.pib", "");
            Write("card/xda_uc/c.pib", "");
            // Numbered subfolders 7 and 07 and two more .pib files are added; the steps in the sum
            // below add up to 15.
            Write("card/xda_uc/7/x.rgu", "");
            Write("card/xda_uc/07/y.rgu", "");
            // script, backup, reg, rgu, xml, Execute and Run entries, cab, shortcut, three copies,
            // move, delete, and the two .pib files as one step.
            Assert.Equal(1 + 1 + 1 + 1 + 1 + 2 + 1 + 1 + 3 + 1 + 1 + 1, TaskList.GetTaskList(new DirectoryInfo(folder)).GetStepsCount());
            // 7 counts as a numbered subfolder but 07 doesn't, so only folder/7/ comes before the
            // folder itself.
            Assert.Equal(new[] { Util.PathWithBackslash(folder) + "7/", Util.PathWithBackslash(folder) }, Util.GetFolderAnd100Subfolders(folder));
            Assert.False(Util.IsEmptyXDAUC(folder));
        }

        [Fact]
        public void Util_PathsCommentsAndFreeNames()
        {
            // PathWithBackslash ends a path with the separator, here '/', so an empty path gives
            // "/".
            Assert.Equal(("/", "/a b/", "/x/"), (Util.PathWithBackslash(""), Util.PathWithBackslash("a b/"), Util.PathWithBackslash("/x")));
            // #, ; and // mark comments even after spaces, while a single / or an empty line
            // doesn't.
            Assert.Equal((true, true, true, false, false), (Util.IsComment(" #x"), Util.IsComment(";x"), Util.IsComment("//x"), Util.IsComment("/x"), Util.IsComment("")));
            string log = Write("names/log", "");
            File.WriteAllText(log + "0.bak", "");
            // With log0.bak taken, the next free name is log1.bak.
            Assert.Equal(log + "1.bak", Util.GetTempFileName(log));
            // The special-folder name is replaced by the Personal folder's path.
            Assert.Equal("/root", Variables.ReplaceEnvironmentSpecialFolders("Environment.SpecialFolder.Personal").Replace(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "/root"));
        }

        [Fact]
        public void Log_TextShowsEachResult_AndCountsWarningsAndErrors()
        {
            var log = new UC_NET_Log();
            log.Start();
            // Each message takes a base folder, an action and a file; its log line shows the file
            // after the result tag.
            var ok = new UC_NET_Log.LogMessage("/base", "Copying", "a.txt");
            ok.SetResultSUCCSEEDED();
            var warning = new UC_NET_Log.LogMessage("/base", "Copying", "b.txt");
            warning.SetResultWARNING("careful");
            var error = new UC_NET_Log.LogMessage("/base", "Copying", "c.txt");
            error.SetResultERROR("failed");
            new[] { ok, warning, error }.ToList().ForEach(log.Add);
            log.Stop();
            string file = Path.Combine(root, "log.txt");
            // Save returns true once the file is written.
            Assert.True(log.Save(file));
            string text = File.ReadAllText(file);
            Assert.Contains("[OK]a.txt", text);
            Assert.Contains("[WARNING]b.txt" + Properties.Resources.String_LOG_EXCEPTION + "careful", text);
            Assert.Contains("[ERROR]c.txt" + Properties.Resources.String_LOG_EXCEPTION + "failed", text);
            // The summary counts one warning and one error, and the OK message adds to neither.
            Assert.EndsWith("Warnings: 1\r\nErrors: 1", text.TrimEnd());
        }
    }
}
