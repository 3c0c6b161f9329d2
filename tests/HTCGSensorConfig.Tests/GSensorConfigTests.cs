/*
 * Drives the program's main form through reflection and simulated taps against a real registry key
 * under HKEY_CURRENT_USER. The constructor points the program at that key by writing Config.txt
 * beside its assembly and clears the key; Dispose removes both, so a test has no whitelist until
 * Seed writes one. Parallel runs are turned off because every test shares that file and key. Paint
 * and Tap call the private list's protected paint and mouse handlers directly, and Answer and Menu
 * act for the user at message boxes and menus. The tests take rows as 50 pixels tall, so row i is
 * hit at y = 25 + 50 * i, and x = 214 is the spot whose green shows a checked row and where a tap
 * toggles it.
 */
using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using DalbeRex.PPC.SliderList;
using HTCGSensorConfig;
using Microsoft.Win32;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace HTCGSensorConfig.Tests
{
    /// <summary>
    /// The program's forms with a whitelist of the tests' own, named by a Config.txt beside the program.
    /// </summary>
    public class GSensorConfigTests : IDisposable
    {
        const string Root = @"Software\HTCGSensorConfig.Tests";
        const string Key = Root + @"\Whitelist";
        static readonly string ConfigFile = Path.Combine(Path.GetDirectoryName(typeof(frmMain).Assembly.Location), "Config.txt");
        const BindingFlags NonPublic = BindingFlags.NonPublic | BindingFlags.Instance;

        public GSensorConfigTests()
        {
            File.WriteAllText(ConfigFile, Key + "\r\n");
            // Passing false means there is no error when the key is already gone.
            Registry.CurrentUser.DeleteSubKeyTree(Root, false);
        }

        public void Dispose()
        {
            File.Delete(ConfigFile);
            Registry.CurrentUser.DeleteSubKeyTree(Root, false);
        }

        /// <summary>
        /// Each value's data is its name plus "Class", for example Camera holds CameraClass; the
        /// first test reads this back in a row's text.
        /// </summary>
        static void Seed(params string[] names)
        {
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(Key))
                foreach (string name in names)
                    key.SetValue(name, name + "Class");
        }

        static string[] Whitelist()
        {
            // The key must exist: OpenSubKey gives null for a missing key, and the call on it then
            // throws.
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(Key))
                return key.GetValueNames().OrderBy(n => n).ToArray();
        }

        /// <summary>
        /// A wrong field name makes GetField return null, and the GetValue call then throws.
        /// </summary>
        static T Hidden<T>(object owner, string field) => (T)owner.GetType().GetField(field, NonPublic).GetValue(owner);

        static frmMain Start()
        {
            var form = new frmMain();
            form.Show();
            return form;
        }

        /// <summary>
        /// Paints the form's list and returns the picture.
        /// </summary>
        static Bitmap Paint(Form form)
        {
            var list = Hidden<DalbeRex.PPC.SliderList.SliderList>(form, "sliderList");
            var bitmap = new Bitmap(list.Width, list.Height);
            using (var g = Graphics.FromImage(bitmap))
                typeof(Control).GetMethod("OnPaint", NonPublic).Invoke(list, new object[] { new PaintEventArgs(g, list.ClientRectangle) });
            return bitmap;
        }

        /// <summary>
        /// Taps the list at (x, y) and returns the tapped item's value name.
        /// </summary>
        static string Tap(Form form, int x, int y)
        {
            var list = Hidden<DalbeRex.PPC.SliderList.SliderList>(form, "sliderList");
            var e = new MouseEventArgs(MouseButtons.Left, 1, x, y, 0);
            // A press and a release at the same point make one tap. The tapped name is read back
            // rather than assumed, because the tests do not rely on row order.
            typeof(Control).GetMethod("OnMouseDown", NonPublic).Invoke(list, new object[] { e });
            typeof(Control).GetMethod("OnMouseUp", NonPublic).Invoke(list, new object[] { e });
            return (string)list.FocusedItem.Tag;
        }

        /// <summary>
        /// Clicks the button with the given text on the MessageBoxForm that comes up while action
        /// runs; the tests match the returned string against the box's message.
        /// </summary>
        static string Answer(string button, Action action) =>
            OpenWindows.When("MessageBoxForm", box => box.Controls.OfType<Button>().First(b => b.Text == button).PerformClick(), action);

        /// <summary>
        /// Searches the top-level menu items and only their direct children; First throws when no
        /// item has the text.
        /// </summary>
        static MenuItem Menu(Form form, string text) =>
            form.Menu.MenuItems.Cast<MenuItem>().SelectMany(m => m.MenuItems.Cast<MenuItem>().Prepend(m)).First(m => m.Text == text);

        [Fact]
        public void Start_ListsTheWhitelistChecked_ElseSaysSoAndCloses()
        {
            Seed("Camera", "Opera");
            using (frmMain form = Start())
            {
                Bitmap picture = Paint(form);
                // Both seeded rows start checked: the pixel at x = 214 in the middle of rows 0 and
                // 1 is the green 0x20A020.
                Assert.Equal(Color.FromArgb(0x20, 0xa0, 0x20).ToArgb(), picture.GetPixel(214, 25).ToArgb());
                Assert.Equal(Color.FromArgb(0x20, 0xa0, 0x20).ToArgb(), picture.GetPixel(214, 75).ToArgb());
                string name = Tap(form, 100, 25);
                // A row shows its value name and, on a second line in parentheses, its data, for
                // example Camera\r\n(CameraClass).
                Assert.Equal(name + "\r\n(" + name + "Class)", ((TextItem)Hidden<DalbeRex.PPC.SliderList.SliderList>(form, "sliderList").FocusedItem).Text);
            }

            // With the whitelist gone, merely constructing frmMain must show a message naming the
            // key and close itself once OK is pressed; the form is never shown.
            Registry.CurrentUser.DeleteSubKeyTree(Root);
            frmMain closed = null;
            string message = Answer("OK", () => closed = new frmMain());
            Assert.Contains(Key, message);
            Assert.True(closed.IsDisposed);
        }

        [Fact]
        public void Uncheck_MarksForRemoval_RecheckUnmarks_ApplyDeletesTheMarked()
        {
            Seed("Camera", "Opera", "Pictures");
            frmMain form = Start();
            Paint(form);
            // Two taps on one row's check spot uncheck and then recheck it, so it ends as it
            // began.
            string kept = Tap(form, 214, 25);
            Assert.Equal(kept, Tap(form, 214, 25));
            string removed = Tap(form, 214, 75);
            // Only the row left unchecked is marked; the rechecked one leaves no entry in
            // removedKeys.
            Assert.Equal(new[] { removed }, Hidden<Hashtable>(form, "removedKeys").Keys.Cast<string>());
            Assert.NotEqual(Color.FromArgb(0x20, 0xa0, 0x20).ToArgb(), Paint(form).GetPixel(214, 75).ToArgb());

            // Even when No is the answer to the question about a reset, applying deletes the
            // marked value and closes the form: three seeded values less one leaves two.
            Assert.Contains("reset", Answer("No", () => Menu(form, "Apply Changes").PerformClick()));
            Assert.DoesNotContain(removed, Whitelist());
            Assert.Contains(kept, Whitelist());
            Assert.Equal(2, Whitelist().Length);
            Assert.True(form.IsDisposed);
        }

        [Fact]
        public void Add_MergesNewPicksOnly_ApplyWritesTheChecked_BackHandsNothingBack()
        {
            Seed("Camera");
            frmMain form = Start();
            // frmAdd's newKeys is filled directly, and Camera is offered again with other data
            // although it is already whitelisted.
            OpenWindows.When("frmAdd", add =>
            {
                ((frmAdd)add).newKeys.Add("Camera", "Other");
                ((frmAdd)add).newKeys.Add("Notes", "NotesClass");
                ((frmAdd)add).newKeys.Add("Mail", "MailClass");
                Menu(add, "Add Selected").PerformClick();
            }, () => Menu(form, "Add From Run Applications").PerformClick());
            // Only picks not already in the whitelist are merged, so Camera is dropped and the
            // main form holds Mail and Notes.
            Assert.Equal(new[] { "Mail", "Notes" }, Hidden<Hashtable>(form, "newKeys").Keys.Cast<string>().OrderBy(n => n));
            var rows = Hidden<System.Collections.Generic.List<IItem>>(Hidden<DalbeRex.PPC.SliderList.SliderList>(form, "sliderList"), "items");
            Assert.Equal(new[] { "Camera", "Mail", "Notes" }, rows.Select(row => (string)row.Tag).OrderBy(n => n));
            Paint(form);
            // The tap on Mail's check spot, found through its row index, unchecks it.
            Assert.Equal("Mail", Tap(form, 214, 25 + 50 * rows.FindIndex(row => (string)row.Tag == "Mail")));

            OpenWindows.When("frmAdd", add =>
            {
                ((frmAdd)add).newKeys.Add("Other", "OtherClass");
                // Back clears frmAdd's picks, so Other never reaches the main form, whose newKeys
                // keeps its two entries.
                Menu(add, "Back").PerformClick();
                Assert.Empty(((frmAdd)add).newKeys);
            }, () => Menu(form, "Add From Run Applications").PerformClick());
            Assert.Equal(2, Hidden<Hashtable>(form, "newKeys").Count);

            // Only checked rows are written: Notes with its data is added, while Mail, unchecked
            // but still in newKeys, is left out.
            Answer("Yes", () => Menu(form, "Apply Changes").PerformClick());
            Assert.Equal(new[] { "Camera", "Notes" }, Whitelist());
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(Key))
                Assert.Equal("NotesClass", key.GetValue("Notes"));
        }

        [Fact]
        public void About_ShowsTheVersion_CloseCloses()
        {
            Seed("Camera");
            frmMain form = Start();
            // About shows a message holding the assembly version and leaves the form open.
            Assert.Contains(typeof(frmMain).Assembly.GetName().Version.ToString(), Answer("OK", () => Menu(form, "About").PerformClick()));
            Assert.False(form.IsDisposed);
            Menu(form, "Close").PerformClick();
            Assert.True(form.IsDisposed);
        }
    }
}
