/*
 * Tests the update check, the updater download, version comparison, browser launching and the
 * plugin-name pipe against a local HTTP server. Serve writes the files to be served into a
 * per-test temporary folder and starts a Python script serving that folder on a fixed port. The
 * constructor makes that port the default proxy for every WebRequest, so requests to the update
 * URLs reach the local server instead of their host. WaitFor polls a condition and calls Pump
 * between checks. Dispose kills the server process if Serve started one and it is still running.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.IO.Pipes;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using Microsoft.Win32;
using SmartTools;
using Xunit;
using static Harness;

public class UpdateTests : IDisposable
{
    /// <summary>
    /// The proxy in the constructor and the server in Serve share this one port, so only one server
    /// can listen at a time.
    /// </summary>
    const int Port = 18765;
    /// <summary>
    /// xUnit creates a new instance for each test, so each test gets its own random folder for the
    /// served files.
    /// </summary>
    readonly string _served = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;
    /// <summary>
    /// Stays null in tests that never call Serve, which is why Dispose checks it.
    /// </summary>
    Process _server;

    /// <summary>The update server stand-in, reached as the proxy (as http_proxy does for the program).</summary>
    void Serve(string version, bool updater = true)
    {
        // The served main file is plain text so the downloaded copy can be compared by content.
        File.WriteAllText(Path.Combine(_served, "Version.txt"), version);
        File.WriteAllText(Path.Combine(_served, "SmartToolsHost.exe"), "main file");
        // The stub path climbs five folders from the test output folder to the stub project's
        // Debug build, so the stub must be built before these tests run.
        string stub = Path.Combine(Folder, "../../../../../stubs/SmartUpdater/bin/Debug/net48/SmartUpdater.exe");
        if (updater)
            File.Copy(stub, Path.Combine(_served, "SmartUpdater.exe"), true);
        else
            File.WriteAllText(Path.Combine(_served, "SmartUpdater.exe"), "not a program");
        // The script gets the served folder and the port as its two arguments.
        _server = Process.Start("python3", Path.Combine(Folder, "../../../../../stubs/updateserver.py") + " " + _served + " " + Port);
        // A fixed pause gives the server time to start listening, because nothing here checks that
        // it is ready.
        Pump(800);
    }

    public UpdateTests()
    {
        // Every WebRequest without its own proxy now goes to the local server on Port.
        WebRequest.DefaultWebProxy = new WebProxy("http://127.0.0.1:" + Port);
        // Removes files left by earlier tests, because the assertions check whether these files
        // exist or what they contain.
        File.Delete(Path.Combine(Folder, "SmartUpdater.log"));
        File.Delete(Path.Combine(Folder, "#SmartToolsHost.exe#"));
    }

    public void Dispose()
    {
        if (_server != null && !_server.HasExited)
            _server.Kill();
    }

    static void WaitFor(Func<bool> condition)
    {
        // Gives up after 100 tries of 50 ms, about five seconds, without failing; the assertion
        // that follows reports the timeout.
        for (int i = 0; i < 100 && !condition(); i++)
            Pump(50);
    }

    [Fact]
    public void ANewerVersionShowsTheMessageAndAktualisierenWhichDownloadsAndStartsTheUpdater()
    {
        // 1.0.1 is newer than the installed 1.0.0 that the window title shows.
        Serve("1.0.1");
        // UpdateCheck=1 starts the check on its own; nothing in this test calls UpdateCheck.
        var form = Start("UpdateCheck=1\n");
        var update = Get<ToolStripMenuItem>(form, "mnuUpdate");
        WaitFor(() => update.Visible);
        Assert.Equal("Aktualisieren (1.0.1)", update.Text);
        Assert.Contains("Eine neue Version ist online verfügbar", Get<Label>(form, "lblNotify").Text);

        // The click saves the served main file as #SmartToolsHost.exe# in the program folder and
        // starts the updater stub, whose log holds the argument it received, the program's file
        // name.
        update.PerformClick();
        string log = Path.Combine(Folder, "SmartUpdater.log");
        WaitFor(() => File.Exists(log));
        Assert.Equal(Path.GetFileName(Application.ExecutablePath), File.ReadAllText(log).Trim());
        Assert.Equal("main file", File.ReadAllText(Path.Combine(Folder, "#SmartToolsHost.exe#")));
        form.Dispose();
    }

    [Fact]
    public void TheSameVersionFromTheTrayMenuShowsNothing()
    {
        Serve("1.0.0");
        var form = Start();
        // Nothing becomes visible when the versions are equal, so a fixed wait replaces polling.
        Click(form, "ctxMnuUpdateCheck");
        Pump(1500);
        Assert.False(Get<ToolStripMenuItem>(form, "mnuUpdate").Visible);
        Assert.Equal(CMainFunctions.DEFAULTSTATUS, Get<Label>(form, "lblNotify").Text);
        form.Dispose();
    }

    [Theory]
    [InlineData(null)]
    [InlineData("1.0")]
    public void AServerErrorOrAVersionFileWithoutAVersionIsAMessage(string served)
    {
        // With null no server runs, so the request to the proxy port fails; "1.0" has two parts
        // instead of three.
        if (served != null)
            Serve(served);
        var form = Start();
        Click(form, "mnuUpdateCheck");
        var status = Get<Label>(form, "lblNotify");
        WaitFor(() => status.Text.Contains("Fehler"));
        Assert.Contains("Ein Fehler ist beim Update-Vorgang aufgetreten", status.Text);
        // The progress bar added to the label is removed when the check ends in an error.
        Assert.Empty(status.Controls);
        form.Dispose();
    }

    [Fact]
    public void ACheckWhileOneRunsIsAMessageAndTheProgressEndsWithTheFirst()
    {
        // No server runs, so the first check fails; the second call comes while the first is still
        // running.
        var form = Start();
        form.UpdateCheck();
        form.UpdateCheck();
        var status = Get<Label>(form, "lblNotify");
        WaitFor(() => status.Controls.Count == 0);
        Assert.Empty(status.Controls);
        Assert.Contains("Ein Fehler ist beim Update-Vorgang aufgetreten", status.Text);
        form.Dispose();
    }

    [Fact]
    public void AnUpdaterThatCannotStartIsAMessage()
    {
        Serve("1.0.1", updater: false);
        var form = Start();
        form.UpdateCheck();
        var update = Get<ToolStripMenuItem>(form, "mnuUpdate");
        WaitFor(() => update.Visible);
        update.PerformClick();
        // Waiting for the downloaded main file shows the click went through; the extra pause lets
        // the failed start post its message.
        WaitFor(() => File.Exists(Path.Combine(Folder, "#SmartToolsHost.exe#")));
        Pump(500);
        var status = Get<Label>(form, "lblNotify");
        // Each left click shows the next queued status message, so two clicks step past the
        // earlier messages to the updater error.
        Call(status, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0));
        Call(status, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0));
        Assert.Contains("Der Updater konnte nicht gestartet werden", status.Text);
        form.Dispose();
    }

    /// <summary>
    /// The parts are compared as numbers, from the first part to the last: 1.0.10 is newer than
    /// 1.0.0 because 10 &gt; 0, and 1.3.0 beats 1.2.10 on the second part before the third is
    /// compared.
    /// </summary>
    [Theory]
    [InlineData("1.0.0", "1.0.10", true)]
    [InlineData("1.0.0", "2.0.0", true)]
    [InlineData("1.0.0", "1.0.0", false)]
    [InlineData("1.0.0", "0.9.9", false)]
    [InlineData("1.2.10", "1.3.0", true)]
    public void VersionComparison(string installed, string served, bool newer)
    {
        Serve(served);
        // A nullable bool tells "no answer yet" apart from either event.
        bool? found = null;
        // The URL host is never contacted, because the proxy sends the request to the local
        // server.
        var updater = new CUpdater(installed, "http://freeware.example/SmartTools/Updates", "/opt/x/SmartToolsHost.exe", "Version.txt", "SmartUpdater.exe", "SmartToolsHost.exe");
        updater.OnNewVersion += v => found = true;
        updater.OnNoNewVersion += () => found = false;
        updater.CheckUpdate();
        WaitFor(() => found != null);
        Assert.Equal(newer, found);
    }

    [Fact]
    public void PluginsPageAndAboutLinkOpenInTheRegisteredBrowserAndAboutShowsVersionAndHistory()
    {
        // Each time the script is started it appends its first argument to opened.txt, one line
        // per opened URL.
        string browser = Path.Combine(_served, "browser.sh"), record = Path.Combine(_served, "opened.txt");
        File.WriteAllText(browser, "#!/bin/sh\necho \"$1\" >> " + record + "\n");
        Process.Start("chmod", "+x " + browser).WaitForExit();
        // Registers the script as the http open command, with the URL passed in place of %1.
        using (var key = Registry.ClassesRoot.CreateSubKey(@"http\shell\open\command"))
            key.SetValue("", "\"" + browser + "\" \"%1\"");
        try
        {
            var form = Start();
            Click(form, "mnuPlugins");
            string version = null, history = null;
            // The callback reads the About dialog's version and history, clicks its website link
            // through reflection, and closes it.
            using (Answering(f =>
            {
                version = Get<Label>(f, "lblVersion").Text;
                history = Get<TextBox>(f, "txtHistory").Text;
                Call(f, "lblWebsite_Click", f, EventArgs.Empty);
                f.Close();
            }))
                Click(form, "mnuAboutSmartTools");
            // Two lines are expected: the plugins page first, then the About link.
            WaitFor(() => File.Exists(record) && File.ReadAllLines(record).Length == 2);
            Assert.Equal(new[] { "http://freeware.example/SmartTools/index.php", "http://freeware.tools.example" }, File.ReadAllLines(record));
            Assert.Equal("Assembly-Version: 1.0.0.0", version);
            Assert.NotEmpty(history);
            form.Dispose();
        }
        finally
        {
            // The key is removed in finally, so a failed assertion does not leave the handler
            // registered.
            Registry.ClassesRoot.DeleteSubKeyTree("http");
        }
        // With the key removed, the browser lookup returns an empty path.
        Assert.Equal("", Welmeren.Tools.GetBrowserPath());
    }

    [Fact]
    public void ANameArrivingOnThePipeShowsTheWindowWithThatPluginsTab()
    {
        // WindowState=1 starts the window hidden; Notes and Clock become two plugin tabs.
        var form = Start("WindowState=1\n[Plugins]\nNotes=1\nClock=1\n");
        Assert.False(form.Visible);
        // The pipe listener keeps its state in private static fields of CMain, which are set here
        // through reflection.
        const BindingFlags statics = BindingFlags.Static | BindingFlags.NonPublic;
        string guid = Guid.NewGuid().ToString();
        typeof(CMain).GetField("_MainForm", statics).SetValue(null, form);
        typeof(CMain).GetField("ThisGuid", statics).SetValue(null, guid);
        var server = new NamedPipeServerStream(guid, PipeDirection.In, 1, PipeTransmissionMode.Byte, PipeOptions.Asynchronous);
        typeof(CMain).GetField("PipeServer", statics).SetValue(null, server);
        // MessageReceived runs when a client connects.
        server.BeginWaitForConnection(CMain.MessageReceived, null);

        using (var client = new NamedPipeClientStream(".", guid, PipeDirection.Out))
        {
            client.Connect(1000);
            byte[] name = Encoding.UTF8.GetBytes("Clock");
            // The client is disposed when the using block ends, which ends the stream after the
            // name.
            client.Write(name, 0, name.Length);
        }
        WaitFor(() => form.Visible);
        Assert.True(form.Visible);
        // The selected tab's Name is the plugin name sent on the pipe.
        Assert.Equal("Clock", form.MainTab.SelectedTab.Name);
        form.Dispose();
    }
}
