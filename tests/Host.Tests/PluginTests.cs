/*
 * Drives the host through Harness against the two sample plugins, Notes and Clock, which must lie
 * in the Plugins folder. It checks the tabs, the calls each plugin logged, the INI written on exit
 * or on OK, the option dialog's OK and abort paths, and the autostart Run entries. Each test
 * begins from its own INI text.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Microsoft.Win32;
using SmartTools;
using Xunit;
using static Harness;

public class PluginTests
{
    static string[] Tabs(CMainForm form)
    {
        return form.MainTab.TabPages.Cast<TabPage>().Select(t => t.Text).ToArray();
    }

    /// <summary>
    /// Click returns only once the option dialog has closed; meanwhile the answering timer hands
    /// the dialog to change and then presses the named button.
    /// </summary>
    static void Options(CMainForm form, Action<Form> change, string button = "btOk")
    {
        using (Answering(f =>
        {
            change(f);
            Get<Button>(f, button).PerformClick();
        }))
            Click(form, "mnuOptions");
    }

    [Fact]
    public void EachActivePluginGetsATabInTheSectionsOrderAndItsMethodsRunAtStartAndExit()
    {
        var form = Start("[Plugins]\nClock=1\nNotes=1\n");
        // The section lists Clock first, so its tab leads; of Add, Init and Load, Clock has only
        // Add, so that is all it logs.
        Assert.Equal(new[] { "Clock", "Notes" }, Tabs(form));
        Assert.Equal(new[] { "Add Notes", "Init", "Load" }, Trace("Notes"));
        Assert.Equal(new[] { "Add Clock" }, Trace("Clock"));
        form.UpdateCheck();
        Assert.Equal("UpdateCheck", Trace("Notes").Last());
        End(form);
        // Notes logged Add, Init, Load and UpdateCheck before exit, and exit adds Save and
        // Cleanup; Clock has no Cleanup, so it adds only Save.
        Assert.Equal(new[] { "Save", "Cleanup" }, Trace("Notes").Skip(4));
        Assert.Equal(new[] { "Add Clock", "Save" }, Trace("Clock"));
    }

    [Fact]
    public void NewPluginsAreAddedActiveAndAnInactiveOneGetsNoTab()
    {
        var form = Start("[Plugins]\nNotes=0\n");
        // Clock, missing from the section, comes up active; Notes=0 gets no tab and none of its
        // methods run.
        Assert.Equal(new[] { "Clock" }, Tabs(form));
        Assert.Empty(Trace("Notes"));
        End(form);
        Assert.Contains("Clock=1", File.ReadAllLines(Ini));
        Assert.Contains("Notes=0", File.ReadAllLines(Ini));
    }

    [Fact]
    public void PluginMenusFollowTheTabAndCallThatPlugin()
    {
        var form = Start("[Plugins]\nNotes=1\nClock=1\n");
        form.MainTab.SelectedIndex = 1;
        Assert.Equal("Clock Optionen", Get<ToolStripMenuItem>(form, "mnuPluginOptions").Text);
        form.MainTab.SelectedIndex = 0;
        Assert.Equal("Notes Optionen", Get<ToolStripMenuItem>(form, "mnuPluginOptions").Text);
        Assert.Equal("... Notes", Get<ToolStripMenuItem>(form, "mnuAboutPlugin").Text);
        using (Answering())
        {
            Click(form, "mnuPluginOptions");
            Click(form, "mnuAboutPlugin");
            form.MainTab.SelectedIndex = 1;
            // Clock has no Options, so this click opens no message box and Messages keeps two
            // entries.
            Click(form, "mnuPluginOptions");
        }
        Assert.Equal(new[] { "Notes options", "About Notes" }, Messages);
        form.Dispose();
    }

    [Fact]
    public void OptionsOkStoresTheSettingsThePluginsActiveFlagsAndOrderAndTheTabsFollow()
    {
        var form = Start("[Plugins]\nNotes=1\nClock=1\n");
        Options(form, f =>
        {
            var list = Get<CheckedListBox>(f, "lstPlugins");
            Assert.Equal(new[] { "Notes", "Clock" }, list.Items.Cast<object>().Select(i => i.ToString()));
            // Item 0 (Notes) is turned off and Clock is moved above it; the text abc leaves the
            // stored magnet range at 15.
            list.SetItemChecked(0, false);
            list.SelectedIndex = 1;
            Get<Button>(f, "btMoveUp").PerformClick();
            Get<CheckBox>(f, "chkTray").Checked = true;
            Get<TextBox>(f, "txtMagnetRange").Text = "abc";
        });
        Assert.Equal(new[] { "Clock" }, Tabs(form));
        Assert.Equal(new[] { "Save", "Cleanup" }, Trace("Notes").Skip(3));
        string[] ini = File.ReadAllLines(Ini);
        Assert.Contains("UseTray=1", ini);
        Assert.Contains("MagnetRange=15", ini);
        Assert.True(Array.IndexOf(ini, "Clock=1") < Array.IndexOf(ini, "Notes=0"));
        form.Dispose();

        // Restarts from the written file: Start supplies its own [General] header and
        // UpdateCheck=0, so the file's first line and any UpdateCheck=1 are left out.
        form = Start(string.Join("\n", ini.Skip(1).Where(l => l != "UpdateCheck=1")) + "\n");
        Assert.Equal(new[] { "Clock" }, Tabs(form));
        // Item 1 is now Notes; checking it starts Notes again, and its tab follows Clock's.
        Options(form, f => Get<CheckedListBox>(f, "lstPlugins").SetItemChecked(1, true));
        Assert.Equal(new[] { "Clock", "Notes" }, Tabs(form));
        form.Dispose();
    }

    [Fact]
    public void AbbrechenKeepsAllAndABadMagnetRangeIsRevertedOnLeavingTheBox()
    {
        var form = Start("[Plugins]\nNotes=1\nClock=1\n");
        string before = File.ReadAllText(Ini);
        Options(form, f =>
        {
            var range = Get<TextBox>(f, "txtMagnetRange");
            // Each of these (too small, empty, too large, not a number) is replaced by 15 on
            // leaving the box.
            foreach (string bad in new[] { "3", "", "101", "abc" })
            {
                range.Text = bad;
                Call(f, "txtMagnetRange_Leave", range, EventArgs.Empty);
                Assert.Equal("15", range.Text);
            }
            range.Text = "";
            foreach (char typed in "100")
                Call(range, "WndProc", Message.Create(range.Handle, 0x0102, (IntPtr)typed, IntPtr.Zero)); // WM_CHAR
            Call(f, "txtMagnetRange_Leave", range, EventArgs.Empty);
            Assert.Equal("100", range.Text);
            Get<CheckedListBox>(f, "lstPlugins").SetItemChecked(0, false);
            Get<CheckBox>(f, "chkTray").Checked = true;
        }, "btAbort");
        Assert.Equal(new[] { "Notes", "Clock" }, Tabs(form));
        Assert.Equal(0, CMainFunctions.Config.General.Tray);
        Assert.Equal(before, File.ReadAllText(Ini));
        form.Dispose();
    }

    [Theory]
    [InlineData("rbAutoStart2", true, false)]
    [InlineData("rbAutoStart3", false, true)]
    [InlineData("rbAutoStart1", false, false)]
    public void AutostartWritesTheRunEntryForTheChosenUsersOrRemovesIt(string choice, bool currentUser, bool allUsers)
    {
        var form = Start();
        // rbAutoStart2 stands for the current user, rbAutoStart3 for all users and rbAutoStart1
        // for none; both Run keys are read, and a value that should be missing must read as null.
        Options(form, f => Get<RadioButton>(f, choice).Checked = true);
        string expected = "\"" + Application.ExecutablePath + "\" /startup";
        foreach (var (root, set) in new[] { (Registry.CurrentUser, currentUser), (Registry.LocalMachine, allUsers) })
            using (var run = root.OpenSubKey(@"Software\Microsoft\Windows\CurrentVersion\Run"))
                Assert.Equal(set ? expected : null, run.GetValue("SmartTools"));
        form.Dispose();
    }
}
