/*
 * Runs either command-line customization steps or the main window, depending on the switches
 * given. Each action switch runs one step on a single shared FormCustomizationProgress and marks
 * the run as non-interactive. After all switches are handled, the log is saved once. A successful
 * chef customization waits for a delay read from the registry, then opens Form1 in its chef mode.
 * Otherwise Form1 opens with the parsed base value, but only when no action switch was seen.
 */
using System;
using System.Windows.Forms;

namespace UC_NET
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [MTAThread]
        static void Main(string[] args)
        {
            bool XDAUC_TYPE = false;
            bool Exit = false;
            bool ChefBoot = false;

            string XDAUC_BASE = string.Empty;

            if (args.Length != 0)
            {
                FormCustomizationProgress customization = new FormCustomizationProgress();
                foreach (string arg in args)
                {
                    // Lowercasing makes switches case-insensitive, but it also lowercases the
                    // /base= value.
                    string tmpString = arg.ToLower();
                    if (tmpString == "/createshortcuts")
                    {
                        customization.XDAUC_CreateShortcuts();
                        Exit = true;
                        XDAUC_TYPE = true;
                    }
                    else if (tmpString == "/copydirectories")
                    {
                        customization.XDAUC_CopyDirectories();
                        Exit = true;
                        XDAUC_TYPE = true;
                    }
                    else if (tmpString == "/copyfiles")
                    {
                        customization.XDAUC_CopyFiles();
                        Exit = true;
                        XDAUC_TYPE = true;
                    }
                    else if (tmpString == "/deletefiles")
                    {
                        customization.XDAUC_DeleteFiles();
                        Exit = true;
                        XDAUC_TYPE = true;
                    }
                    else if (tmpString == "/chefcustomization")
                    {
                        // Only this step's return value can lead to the delayed chef-mode window.
                        ChefBoot = customization.XDAUC_ChefCustomization();
                        Exit = true;
                        XDAUC_TYPE = true;
                    }
                    else if (tmpString.StartsWith("/base="))
                    {
                        int IndexOfEqual = tmpString.IndexOf('=');

                        // For "/base=" the '=' is at index 5 and the length minus one is also 5,
                        // so the base stays empty.
                        if ((IndexOfEqual != -1) && (IndexOfEqual < (tmpString.Length - 1)))
                        {
                            XDAUC_BASE = tmpString.Substring(IndexOfEqual + 1);
                            // Surrounding double quotes are stripped, so "/base=\"c:\\x\"" yields
                            // c:\x.
                            XDAUC_BASE = XDAUC_BASE.Trim(new char[] { '\"' });
                        }
                    }
                }

                // This runs once, after every switch, so all steps share one saved log.
                if (Exit)
                    customization.StopLogAndSaveIt();
            }

            if (ChefBoot)
            {
                object obj = RegUtil.Reg_GetValue(Microsoft.Win32.Registry.LocalMachine, @"Software\XDA\ChefCustomization", "DelaySec");
                if (obj != null)
                {
                    Int32 DelaySec = (Int32)obj;
                    // DelaySec is in seconds; a value of 5 sleeps 5000 ms.
                    System.Threading.Thread.Sleep(DelaySec * 1000);
                }
                Form1 form = new Form1(true);

                try
                {
                    Application.Run(form);
                }
                catch (Exception)
                { }

                return;
            }

            // If /chefcustomization returned false, this check still blocks the window, so nothing
            // is shown.
            if (!XDAUC_TYPE)
            {
                {
                    Form1 form = new Form1(XDAUC_BASE);

                    try
                    {
                        Application.Run(form);
                    }

                    catch (Exception)
                    {
                    }
                }
            }
        }
    }
}
