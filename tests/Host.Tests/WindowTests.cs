/*
 * Tests the main window's startup state, its saved position and size, the tray, edge docking, the
 * status message queue, and the ini file manager. Most tests start the form through Start with ini
 * text that sets options such as Magnet, MagnetRange, UseTray or WindowState. They then move or
 * resize the form, or call its private handlers through reflection, and check the result.
 */
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using SmartTools;
using Welmeren;
using Xunit;
using static Harness;

public class WindowTests
{
    [Fact]
    public void StartsWithTheDefaultsTitleTrayAndStatusLineAndKeepsPositionAndSizeAfterAMove()
    {
        var form = Start();
        Assert.Equal("SmartTools 1.0.0", form.Text);
        // With no saved values the window opens at 25,25 with a size of 640 by 480.
        Assert.Equal(new System.Drawing.Rectangle(25, 25, 640, 480), form.Bounds);
        Assert.True(Get<NotifyIcon>(form, "SysTray").Visible);
        var status = Get<Label>(form, "lblNotify");
        Assert.Equal(CMainFunctions.DEFAULTSTATUS, status.Text);
        // The status line lies inside the client area and below the tab control.
        Assert.True(form.ClientRectangle.Contains(status.Bounds));
        Assert.True(Get<TabControl>(form, "MainTabControl").Bottom <= status.Top);
        Assert.Equal(ProcessPriorityClass.BelowNormal, Process.GetCurrentProcess().PriorityClass);

        form.Bounds = new System.Drawing.Rectangle(200, 150, 700, 500);
        // WM_EXITSIZEMOVE marks the end of a move or resize; passing it to WndProc saves the
        // current bounds to the ini.
        var m = Message.Create(form.Handle, WinApi.WM_EXITSIZEMOVE, System.IntPtr.Zero, System.IntPtr.Zero);
        Call(form, "WndProc", m);
        Assert.Contains("XPos=200", File.ReadAllLines(Ini));
        End(form);

        // A fresh config and a new form read the saved ini back, so the moved bounds must come
        // back unchanged.
        CMainFunctions.Config = new CSmartToolsIni();
        var again = new CMainForm(false, false);
        again.Show();
        Assert.Equal(new System.Drawing.Rectangle(200, 150, 700, 500), again.Bounds);
        again.Dispose();
    }

    [Fact]
    public void HiddenAtStartWhenSet()
    {
        var form = Start("WindowState=1\n");
        Assert.False(form.Visible);
        form.Dispose();
    }

    [Fact]
    public void WithTraySetXHidesTheWindowAndTheTrayShowsOrHidesItAndExitsFromItsMenu()
    {
        var form = Start("UseTray=1\n");
        // With UseTray, Close only hides the form and does not dispose it.
        form.Close();
        Assert.False(form.Visible);
        Assert.False(form.IsDisposed);
        // Each double click on the tray icon toggles visibility: shown first, hidden on the
        // second.
        Call(form, "SysTray_MouseDoubleClick", null, new MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0));
        Assert.True(form.Visible);
        Call(form, "SysTray_MouseDoubleClick", null, new MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0));
        Assert.False(form.Visible);
        Click(form, "ctxMnuShow");
        Assert.True(form.Visible);
        bool trayDisposed = false;
        Get<NotifyIcon>(form, "SysTray").Disposed += (s, e) => trayDisposed = true;
        // Exit hides the form; disposing it then also disposes the tray icon.
        Click(form, "ctxMnuExit");
        Assert.False(form.Visible);
        form.Dispose();
        Assert.True(trayDisposed);
    }

    /// <summary>
    /// Range 15: at (10,10) both gaps are within 15, so the form snaps to (0,0); at (20,20) neither
    /// is, so it stays put; at (-10,30) the left edge is 10 off screen and snaps to 0, while the
    /// top stays 30. The right-edge check assumes the working area starts at x = 0.
    /// </summary>
    [Theory]
    [InlineData(10, 10, 0, 0)]
    [InlineData(20, 20, 20, 20)]
    [InlineData(-10, 30, 0, 30)]
    public void MovingNearAScreenEdgeDocksWithinTheRange(int left, int top, int dockedLeft, int dockedTop)
    {
        var form = Start("Magnet=1\nMagnetRange=15\n");
        form.Location = new System.Drawing.Point(left, top);
        Assert.Equal(new System.Drawing.Point(dockedLeft, dockedTop), form.Location);
        var area = Screen.PrimaryScreen.WorkingArea;
        form.Location = new System.Drawing.Point(area.Width - form.Width - 12, 30);
        Assert.Equal(area.Width - form.Width, form.Left);
        form.Dispose();
    }

    [Fact]
    public void ResizingNearTheRightEdgeStretchesTheWindowToIt()
    {
        // The left edge is at 100 and the new width leaves a 10 px gap on the right, which is
        // within range, so the width grows to area.Width - 100.
        var form = Start("Magnet=1\nMagnetRange=15\nXPos=100\n");
        var area = Screen.PrimaryScreen.WorkingArea;
        form.Width = area.Width - 100 - 10;
        Assert.Equal(area.Width - 100, form.Width);
        form.Dispose();
    }

    [Fact]
    public void StartingDockedAtTheTopLeftKeepsTheSavedSize()
    {
        // A form saved at 0,0 is already docked, and docking must not change the saved 700 by 500
        // size.
        var form = Start("Magnet=1\nXPos=0\nYPos=0\nWidth=700\nHeight=500\n");
        Assert.Equal(new System.Drawing.Rectangle(0, 0, 700, 500), form.Bounds);
        form.Dispose();
    }

    [Fact]
    public void NoDockingWhenSwitchedOff()
    {
        var form = Start("Magnet=0\n");
        form.Location = new System.Drawing.Point(10, 10);
        Assert.Equal(new System.Drawing.Point(10, 10), form.Location);
        form.Dispose();
    }

    [Fact]
    public void StatusMessagesQueueALeftClickShowsTheNextARightClickClearsAndAnActivityShowsProgress()
    {
        var form = Start();
        var status = Get<Label>(form, "lblNotify");
        // Messages queue: the label shows the first while the second waits.
        form._Messages.AddMessage("first");
        form._Messages.AddMessage("second");
        Assert.EndsWith("> first", status.Text);
        Call(status, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0));
        Assert.EndsWith("> second", status.Text);
        form._Messages.AddMessage("third");
        // A right click empties the queue, so the queued "third" never appears and the default
        // text returns.
        Call(status, "OnMouseDown", new MouseEventArgs(MouseButtons.Right, 1, 1, 1, 0));
        Assert.Equal(CMainFunctions.DEFAULTSTATUS, status.Text);

        // While an activity runs, a ProgressBar sits inside the label as its first control.
        form._Messages.ActivityStart("working", 2);
        Assert.IsType<ProgressBar>(status.Controls[0]);
        form._Messages.ActivityEnd();
        Assert.Empty(status.Controls);
        form.Dispose();
    }

    [Fact]
    public void IniFileGivesDefaultsForAMissingFileOrKeyAndKeepsAddedKeysInOrder()
    {
        string file = Path.GetTempFileName();
        // Only the name is kept, so the first ReadIni finds no file.
        File.Delete(file);
        var ini = new CIniManager(file);
        var section = new CIniManager.CSection("S");
        section.AddElement("A", 5);
        ini.AddSection(section);
        // ReadIni returns false for a missing file and keeps the default 5.
        Assert.False(ini.ReadIni());
        Assert.Equal(5, ini["S"]["A"].IntValue);

        // Z is not declared, A is, Y is not a number, and A in [Other] must not affect section S.
        File.WriteAllText(file, "[S]\nZ=1\nA=7\nY=bad\n[Other]\nA=9\n");
        Assert.True(ini.ReadIni());
        Assert.Equal(7, section["A"].IntValue);
        // Declared keys keep their place and keys found only in the file follow them, so A comes
        // before Z; Y, whose value is not a number, is not added.
        Assert.Equal(new[] { "A", "Z" }, section.Elements.Select(e => e.Name));
        Assert.False(section.Exists("Y"));
        section["Z"].IntValue = 3;
        Assert.True(ini.WriteIni());
        // WriteIni writes the section header and then the keys in the same order, with Z's new
        // value.
        Assert.Equal(new[] { "[S]", "A=7", "Z=3" }, File.ReadAllLines(file));
    }
}
