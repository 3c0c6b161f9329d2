using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

/// <summary>
/// Answers a window that the programs open modally while a test's action runs.
/// </summary>
static class OpenWindows
{
    /// <summary>
    /// Runs the action; when a window of the given type opens meanwhile, hands it to the answer
    /// and returns the message box text, if it is one.
    /// </summary>
    public static string When(string windowType, Action<Form> answer, Action action)
    {
        string message = null;
        var timer = new Timer { Interval = 50 };
        timer.Tick += (sender, e) =>
        {
            Form window = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == windowType);
            if (window == null)
                return;
            timer.Stop();
            message = window.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance)?.GetValue(window) as string;
            answer(window);
        };
        timer.Start();
        action();
        timer.Dispose();
        return message;
    }
}
