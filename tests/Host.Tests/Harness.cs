/*
 * Starts the real host window inside the test process with a MainConfig.ini written beside the
 * test binaries. It pumps the message loop for fixed times, reaches private fields and methods by
 * reflection, and answers modal dialogs from a Windows Forms timer, because ShowDialog blocks the
 * test until the dialog closes. Parallel runs are switched off because the tests share that INI
 * file, the plugins' logs, the static Config and Messages.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using SmartTools;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>The host as a test starts it, its private parts, and answers to its modal dialogs.</summary>
static class Harness
{
    public static readonly List<string> Messages = new List<string>();
    const BindingFlags Flags = BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic;
    public static string Folder { get { return AppDomain.CurrentDomain.BaseDirectory; } }
    public static string Ini { get { return Path.Combine(Folder, "MainConfig.ini"); } }

    /// <summary>A fresh start: MainConfig.ini with these lines (no update check unless given), plugin traces gone.</summary>
    public static CMainForm Start(string ini = "", bool startup = false, bool show = false)
    {
        // Start's own [General] header and UpdateCheck=0 come first, so caller lines that have no
        // header of their own land in General.
        File.WriteAllText(Ini, "[General]\nUpdateCheck=0\n" + ini);
        // The Plugins folder must exist here, or GetFiles throws.
        foreach (string log in Directory.GetFiles(Path.Combine(Folder, "Plugins"), "*.log"))
            File.Delete(log);
        Messages.Clear();
        // Config is static, so without this the previous test's values would carry over.
        CMainFunctions.Config = new CSmartToolsIni();
        var form = new CMainForm(startup, show);
        form.Show();
        Pump(1500);
        return form;
    }

    public static void Pump(int ms = 300)
    {
        DateTime until = DateTime.Now.AddMilliseconds(ms);
        while (DateTime.Now < until)
        {
            Application.DoEvents();
            Thread.Sleep(10);
        }
    }

    public static T Get<T>(object target, string name)
    {
        return (T)target.GetType().GetField(name, Flags).GetValue(target);
    }

    public static object Call(object target, string name, params object[] args)
    {
        // Takes the first method with that name and argument count, whatever the argument types.
        return target.GetType().GetMethods(Flags).First(m => m.Name == name && m.GetParameters().Length == args.Length).Invoke(target, args);
    }

    public static void Click(object form, string item)
    {
        Get<ToolStripItem>(form, item).PerformClick();
    }

    public static string[] Trace(string plugin)
    {
        string log = Path.Combine(Folder, "Plugins", plugin + ".log");
        return File.Exists(log) ? File.ReadAllLines(log) : new string[0];
    }

    /// <summary>Each message box that opens is answered OK and its text kept; other modal forms go to `other`.</summary>
    public static IDisposable Answering(Action<Form> other = null)
    {
        var timer = new System.Windows.Forms.Timer { Interval = 50 };
        // Ticks still fire while a dialog's own message loop runs, which is how a modal box gets
        // answered from the same thread.
        timer.Tick += (s, e) =>
        {
            foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
                if (f.GetType().Name == "MessageBoxForm" && f.Visible)
                {
                    Messages.Add(Get<string>(f, "msgbox_text"));
                    Get<Button[]>(f, "buttons")[0].PerformClick();
                }
                else if (f.Modal && f.Visible && other != null)
                    other(f);
        };
        timer.Start();
        return timer;
    }

    /// <summary>Beenden: settings saved, plugins saved and cleaned up, window closed.</summary>
    public static void End(CMainForm form)
    {
        Click(form, "mnuEnd");
        form.Dispose();
    }
}
