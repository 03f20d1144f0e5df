/*
 * Runs the main window, which holds plugin tabs, a tray icon and a status label, and keeps its
 * bounds and options in the shared CMainFunctions.Config. Startup happens in order: the
 * constructor wires the updater events, Load restores the saved bounds and starts a short timer,
 * and the timer's single tick activates plugins, shows any requested plugin tab and may check for
 * updates. Moving or resizing snaps the window to the primary screen's edges, and finishing a drag
 * saves the bounds. Closing either hides to the tray or saves all configs and cleans up plugins.
 */
using System;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

using Welmeren;

namespace SmartTools {
    //shows the main window of this app
    public partial class CMainForm : Form {

        #region member variables
        
        /// <summary>
        /// Writes status messages into lblNotify.
        /// </summary>
        internal CNotifier _Messages;
        CMainFunctions _MainFunctions;
        CUpdater _Updater;
        bool bIsStartup;
        /// <summary>
        /// True when launched with the show switch; it keeps the window visible at startup even if
        /// the config asks for it hidden, and lets the pending plugin tab be shown.
        /// </summary>
        bool bShow;
        /// <summary>
        /// Name of the plugin tab still waiting to be shown, set through ShowPluginName before the
        /// form runs or through Popup.
        /// </summary>
        string PluginNameToShow = "";
        /// <summary>
        /// When true, closing really ends the app instead of hiding it to the tray.
        /// </summary>
        bool bOverrideExit;
        /// <summary>
        /// Last known right and bottom edges; Resize uses them to keep the opposite edge in place
        /// when the left or top edge snaps to 0.
        /// </summary>
        int tmpRight;
        int tmpBottom;
        #endregion   
        
        #region constructors
        
        /// <summary>
        /// creates a CMainForm instance
        /// </summary>
        public CMainForm(bool p_bStartup, bool p_bShow) {
            bIsStartup = p_bStartup;
            bShow = p_bShow;
            _MainFunctions = new CMainFunctions(this);

            InitializeComponent();
            components.Add(SysTray); // disposed with the form (Mono's NotifyIcon(IContainer) does not add itself)

            // Must follow InitializeComponent, because lblNotify only exists after it.
            _Messages = new CNotifier(lblNotify, CMainFunctions.DEFAULTSTATUS);
            _Updater = new CUpdater(AppVersion,
                                             @"http://freeware.example/SmartTools/Updates/",
                                             Assembly.GetExecutingAssembly().Location,
                                             @"Version.txt",
                                             @"SmartUpdater.exe",
                                             Assembly.GetExecutingAssembly().ManifestModule.ToString());
            // The updater reports through these events; a download chain runs from the new-version
            // event through the two file-downloaded events.
            _Updater.OnError += _UpdaterOnError;
            _Updater.OnNoNewVersion += _UpdaterOnNoNewVersion;
            _Updater.OnNewVersion += _UpdaterOnNewVersion;
            _Updater.OnUpdaterFileDownloaded += _UpdaterOnUpdaterFileDownloaded;
            _Updater.OnMainFileDownloaded += _UpdaterMainFileDownloaded;
            
        }

        #endregion

        #region methods and functions
        protected override void WndProc(ref Message m) {

            // WM_EXITSIZEMOVE arrives once when a drag or resize ends, so the config is written
            // once instead of on every Move or Resize; a minimized window's coordinates are never
            // stored.
            if (m.Msg == WinApi.WM_EXITSIZEMOVE && WindowState != FormWindowState.Minimized) {
                CMainFunctions.Config.General.XPos = Left;
                CMainFunctions.Config.General.YPos = Top;
                CMainFunctions.Config.General.Width = Width;
                CMainFunctions.Config.General.Height = Height;
                _MainFunctions.SaveConfig();
            }
            base.WndProc(ref m);
        }
        #endregion        
        
        #region event handler

        private void CMainForm_Load(object sender, EventArgs e) {

            try {
                // Removes updater files left behind in the working directory by an earlier update.
                // A missing file is not an error for File.Delete, but if the first call throws,
                // the second is not attempted.
                File.Delete(@"SmartUpdater.exe");
                File.Delete(@"SmartToolsUpdater.exe"); //old name of updater; isn't in use anymore
            } catch (Exception ex) {
                _Messages.AddMessage(@"Der Updater konnte nicht gelöscht werden! Exception: " + ex.Message);
            }

            // Must run before any read of CMainFunctions.Config below.
            _MainFunctions.LoadConfig();

            CNotifier.ToolTipEnabled = CMainFunctions.Config.General.NotifyToolTip == 1;            
            // Set before the bounds are assigned, so the Resize raised by setting Width and Height
            // passes the zero guard in CMainForm_Resize; for example XPos 100 and Width 640 give
            // tmpRight 740.
            tmpRight = CMainFunctions.Config.General.XPos + CMainFunctions.Config.General.Width;
            tmpBottom = CMainFunctions.Config.General.YPos + CMainFunctions.Config.General.Height;
            Left = CMainFunctions.Config.General.XPos;
            Top = CMainFunctions.Config.General.YPos;
            Width = CMainFunctions.Config.General.Width;
            Height = CMainFunctions.Config.General.Height;
            Text = @"SmartTools " + this.AppVersion;

            // Defers plugin activation until after the form has loaded; the timer fires once
            // because its tick stops it.
            tmrStartup.Start();
        }

        private void CMainForm_FormClosing(object sender, FormClosingEventArgs e) {
            // A session end or Task Manager must really close the app, so tray mode may not cancel
            // these.
            if (e.CloseReason == CloseReason.WindowsShutDown || e.CloseReason == CloseReason.TaskManagerClosing) {
                bOverrideExit = true;
            }

            // In tray mode a normal close only hides the window, and e.Cancel keeps the process
            // running.
            if (!bOverrideExit && CMainFunctions.Config.General.Tray == 1) {
                this.Hide();
                e.Cancel = true;
                return;
            }

            // Saves the main config and the plugin configs before the plugins are cleaned up.
            _MainFunctions.SaveConfig();
            _MainFunctions.SavePluginConfigs();
            _MainFunctions.CleanUpPlugins();
        }

        private void CMainForm_Move(object sender, EventArgs e) {

            int m = CMainFunctions.Config.General.MagnetRange;
            // Snapping applies only when the window is smaller than the primary working area in
            // both directions. For example, with range 10, working width 1920, width 640 and Left
            // 1275, the gap is 5, so Left becomes 1280.
            if (CMainFunctions.Config.General.EnableMagnet == 1 && this.WindowState != FormWindowState.Minimized) {
            if (Screen.PrimaryScreen.WorkingArea.Width > Width && Screen.PrimaryScreen.WorkingArea.Height > Height) {
                    
                    if (Math.Abs(Left) <= m) {
                        Left = 0;
                    }

                    if (Math.Abs(Screen.PrimaryScreen.WorkingArea.Width - (Left + Size.Width)) <= m) {
                        Left = Screen.PrimaryScreen.WorkingArea.Width - Size.Width;
                    }

                if (Math.Abs(Top) <= m) {
                        Top = 0;
                    }

                    if (Math.Abs(Screen.PrimaryScreen.WorkingArea.Height - (Top + Size.Height)) <= m) {
                        Top = Screen.PrimaryScreen.WorkingArea.Height - Size.Height;
                    }                
            }
            }
        }

        private void CMainForm_Resize(object sender, EventArgs e) {

            if (tmpRight == 0 && tmpBottom == 0) return; // Load has not set the saved bounds yet (scaling in InitializeComponent)
            int m = CMainFunctions.Config.General.MagnetRange;
            if (CMainFunctions.Config.General.EnableMagnet == 1 && this.WindowState != FormWindowState.Minimized) {
                if (Screen.PrimaryScreen.WorkingArea.Width > Width && Screen.PrimaryScreen.WorkingArea.Height > Height) {

                // A left edge near 0 snaps to 0, and Width becomes the remembered right edge so
                // the right side stays put; otherwise the current right edge is remembered for the
                // next snap.
                if (Math.Abs(Left) <= m) {
                        Left = 0;
                        Width = tmpRight;
                } else {
                        tmpRight = Right;
                    }

                    // A right edge within range is stretched to the working area's edge by
                    // widening, not moving.
                    if (Math.Abs(Screen.PrimaryScreen.WorkingArea.Width - (Left + Width)) <= m) {
                        Width = Screen.PrimaryScreen.WorkingArea.Width - Left;
                    }

                if (Math.Abs(Top) <= m) {
                        Top = 0;
                        Height = tmpBottom;
                    } else {
                        tmpBottom = Bottom;
                    }

                    if (Math.Abs(Screen.PrimaryScreen.WorkingArea.Height - (Top + Height)) <= m) {
                        Height = Screen.PrimaryScreen.WorkingArea.Height - Top;
                    }                
            }
            }
        }

        private void tmrStartup_Tick(object sender, EventArgs e) {

            // Stopping first makes this startup work run only once.
            tmrStartup.Stop();

            // A configured WindowState of 1 starts hidden, unless a show request arrived.
            if (CMainFunctions.Config.General.WindowState == 1 && !bShow) {
                this.Hide();
            }
            
            _MainFunctions.SearchAndActivatePlugins();

            // Runs after SearchAndActivatePlugins so that the requested tab exists by now.
            if (bShow && PluginNameToShow != String.Empty) {
            Popup(PluginNameToShow);
            PluginNameToShow = "";
            }

            // Sets the plugin menu captions for the tab selected at startup.
            MainTabControl_SelectedIndexChanged(MainTabControl, new EventArgs());
            // The config holds the raw ProcessPriorityClass value, for example 32 for Normal.
            System.Diagnostics.Process.GetCurrentProcess().PriorityClass = (System.Diagnostics.ProcessPriorityClass)CMainFunctions.Config.General.Priority;

            bIsStartup = false;
            bShow = false;

            if (UpdatesEnabled) {
                UpdateCheck();
        }
        }

        private void MainTabControl_SelectedIndexChanged(object sender, EventArgs e) {
            if (MainTabControl.SelectedTab != null) {
                mnuAboutPlugin.Text = "... " + MainTabControl.SelectedTab.Text;
                mnuPluginOptions.Text = MainTabControl.SelectedTab.Text + " Optionen";
            }
        }

        private void mnuOptions_Click(object sender, EventArgs e) {
            _MainFunctions.ShowOptionForm();
        }

        private void mnuPluginOptions_Click(object sender, EventArgs e) {
            if (MainTabControl.SelectedTab != null) {
                // The tab's Name serves as the plugin's key in CMainFunctions.
                _MainFunctions.PluginOptions(MainTabControl.SelectedTab.Name);
            }
        }

        private void mnuPlugins_Click(object sender, EventArgs e) {
            string strBrowserPath = Welmeren.Tools.GetBrowserPath();
            // An empty path means no browser was found, and the click does nothing.
            if (strBrowserPath != "") {
            System.Diagnostics.Process.Start(strBrowserPath, @"http://freeware.example/SmartTools/index.php");
        }
        }

        private void mnuUpdateCheck_Click(object sender, EventArgs e) {
            UpdateCheck();
        }

        private void mnuUpdate_Click(object sender, EventArgs e) {
            // Hidden at once so the download chain cannot be started twice.
            mnuUpdate.Visible = false;
            _Messages.AddMessage(@"Alle erforderlichen Dateien werden jetzt heruntergeladen und die Anwendung neu gestartet.");
            _Updater.GetUpdaterFile();
        }

        private void mnuAboutSmartTools_Click(object sender, EventArgs e) {
            AboutForm frmAbout = new AboutForm();
            frmAbout.ShowDialog(this);
        }

        private void mnuAboutPlugin_Click(object sender, EventArgs e) {
            if (MainTabControl.SelectedTab != null) {
                _MainFunctions.ShowPluginAboutBox(MainTabControl.SelectedTab.Name);
            }
        }

        private void mnuEnd_Click(object sender, EventArgs e) {
            // Makes FormClosing skip the hide-to-tray branch.
            bOverrideExit = true;
            Close();
        }

        internal string ShowPluginName {
            set { PluginNameToShow = value; }
        }
        
        private void SysTray_MouseDoubleClick(object sender, MouseEventArgs e) {
            // Double-clicking the tray icon toggles the window between shown and hidden.
            if (!this.Visible) {
                ctxMnuShow_Click(sender, null);
            } else {
                this.Hide();                
            }
        }

        private void ctxMnuShow_Click(object sender, EventArgs e) {
            // Setting the state to Normal restores a minimized window, and SetForegroundWindow
            // brings it in front of other apps.
            base.Show();
            this.WindowState = FormWindowState.Normal;            
            this.Visible = true;
            WinApi.SetForegroundWindow(this.Handle);
        }

        private void ctxMnuUpdateCheck_Click(object sender, EventArgs e) {
            UpdateCheck();
        }
        private void ctxMnuExit_Click(object sender, EventArgs e) {
            mnuEnd_Click(sender, e);
        }

        private void _UpdaterOnError(string p_msg) {
            _Messages.ActivityEnd();
            _Messages.AddMessage(@"Ein Fehler ist beim Update-Vorgang aufgetreten: " + p_msg);
        }

        private void _UpdaterOnNoNewVersion() {
            _Messages.ActivityDo();
            _Messages.ActivityEnd();
        }

        private void _UpdaterOnNewVersion(string p_Version) {
            _Messages.ActivityDo();
            _Messages.ActivityEnd();
            _Messages.AddMessage(@"Eine neue Version ist online verfügbar. Der Aktualisieren-Button ist jetzt freigegeben.");
            mnuUpdate.Text = @"Aktualisieren ("+p_Version+")";
            mnuUpdate.Visible = true;
            // Brings the window up so the user sees the now-visible update menu item.
            Show();
        }

        private void _UpdaterOnUpdaterFileDownloaded() {
            // The updater file is downloaded first, then the main file.
            _Updater.GetMainFile();
        }

        private void _UpdaterMainFileDownloaded() {
            try {
            // Starts the downloaded updater from the executable's folder and passes this program's
            // file name as its argument; on failure the whole update must be started again.
            System.Diagnostics.Process.Start(Welmeren.Tools.GetExecutingPath() + _Updater.UpdaterFilename, 
                                              Welmeren.Tools.FilenameOf(System.Windows.Forms.Application.ExecutablePath));
            } catch (Exception ex) {
                _Messages.AddMessage(@"Der Updater konnte nicht gestartet werden. Die Aktualisierung muss erneut durchgeführt werden. Fehler: " + ex.Message);
            }
        }

        internal TabControl MainTab { get { return MainTabControl; } }

        //show the main window
        private delegate void VoidString(string p_String);
        /// <summary>
        /// Called from the pipe callback thread in CMain as well as on the UI thread. A non-empty
        /// name is stored before the thread check, so the marshalled call sees it too, while an
        /// empty name re-shows any name already pending. Invoke blocks the caller until the UI
        /// thread has shown the window. The pending name is not cleared here, so a plugin loaded
        /// later can still be selected by a later call. If no tab's Name matches, the selection
        /// stays unchanged.
        /// </summary>
        public void Popup(string p_PluginName) {
            //save the plugin name in PluginNameToShow if not empty; if empty, there might be a plugin saved already in PluginNameToShow which should be displayed (e.g. if the plugin wasn't loaded on startup)
            if (p_PluginName != "") {
                PluginNameToShow = p_PluginName;
            }

            if (InvokeRequired) {
                VoidString popup = new VoidString(Popup);
                Invoke(popup, new Object[] { p_PluginName });
            } else {
                ctxMnuShow_Click(null, null);
                foreach (TabPage tmpPage in MainTab.TabPages) {
                    if (tmpPage.Name == PluginNameToShow) {
                        MainTab.SelectedTab = tmpPage;
                    }
                }                
            }
        }

        public bool UpdatesEnabled { get { return CMainFunctions.Config.General.UpdateCheck == 1; } }
        public void UpdateCheck() {            
                // The status activity opened here is ended by the updater's event handlers.
                _Messages.ActivityStart(@"Prüfe auf Updates...", 2);
                _Updater.CheckUpdate();
            _Messages.ActivityDo();
                _MainFunctions.UpdateCheckPlugins();
        }
        public string AppVersion {
            get {
                return
                    Assembly.GetExecutingAssembly().GetName().Version.Major.ToString()
                    + @"." + Assembly.GetExecutingAssembly().GetName().Version.Minor.ToString() + @"." +
                    Assembly.GetExecutingAssembly().GetName().Version.Build.ToString();
            }
        }

        #endregion 
    }
}
