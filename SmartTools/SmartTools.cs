/*
 * Provides the tray tool's About dialog, a status-line notifier, a named wait handle that carries
 * a plugin name, the INI sections for the main configuration, and an asynchronous updater.
 * CNotifier owns one output control: queued, timestamped messages are shown one at a time, and
 * while an activity runs it hosts a progress bar as that control's first child. CSmartToolsIni
 * builds its two sections, CSectionGeneral and CSectionPlugins, on top of CIniManager. CUpdater
 * runs in order on one WebClient: a version check, then the updater download, then the main file
 * download, each reporting back through its delegate fields.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Net;
using System.Reflection;
using System.Security.Cryptography;
using System.Threading;
using System.Windows.Forms;

using Welmeren;
using SmartTools.Properties;

namespace SmartTools
{
    /// <summary>
    /// Fixed-size dialog that shows the headline, the running assembly version, a read-only history
    /// text and a clickable website label.
    /// </summary>
    public class AboutForm : Form
    {
        #region Designer generated stuff

        private System.ComponentModel.IContainer components;

        private Label lblHeadline;
        private Label lblText;
        private PictureBox pictureBox1;
        private Label lblVersion;
        private TextBox txtHistory;
        private Label label1;
        private Label lblWebsite;

        public AboutForm()
        {
            InitializeComponent();
        }

        void AboutForm_Load(object sender, EventArgs e)
        {
            lblVersion.Text = @"Assembly-Version: " + Assembly.GetExecutingAssembly().GetName().Version.ToString();
            // The history box has TabIndex 0, so it gets focus first; an empty selection at
            // position 0 keeps its text from showing up highlighted.
            txtHistory.Select(0, 0);
        }

        void lblWebsite_Click(object sender, EventArgs e)
        {
            // A process is started only when a non-empty browser path comes back; otherwise the
            // click does nothing.
            String path = Welmeren.Tools.GetBrowserPath();
            if (path != "")
                Process.Start(path, "http://freeware.tools.example");
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AboutForm));
            this.lblHeadline = new System.Windows.Forms.Label();
            this.lblText = new System.Windows.Forms.Label();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.lblVersion = new System.Windows.Forms.Label();
            this.txtHistory = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.lblWebsite = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.SuspendLayout();
            // 
            // lblHeadline
            // 
            this.lblHeadline.AutoSize = true;
            this.lblHeadline.Font = new System.Drawing.Font("Microsoft Sans Serif", 16F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblHeadline.Location = new System.Drawing.Point(12, 9);
            this.lblHeadline.Name = "lblHeadline";
            this.lblHeadline.Size = new System.Drawing.Size(123, 26);
            this.lblHeadline.TabIndex = 5;
            this.lblHeadline.Text = "SmartTools";
            // 
            // lblText
            // 
            this.lblText.Location = new System.Drawing.Point(14, 47);
            this.lblText.Name = "lblText";
            this.lblText.Size = new System.Drawing.Size(336, 60);
            this.lblText.TabIndex = 6;
            this.lblText.Text = "Plugin-Manager und Container für Systray Tools.\r\n\r\nIdee und Implementierung: Max " +
                "Mustermann\r\nFreeware! (aber kein Open Source)";
            // 
            // pictureBox1
            // 
            this.pictureBox1.Image = global::SmartTools.Properties.Resources.Welmeren;
            this.pictureBox1.Location = new System.Drawing.Point(356, 12);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(144, 225);
            this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.pictureBox1.TabIndex = 8;
            this.pictureBox1.TabStop = false;
            // 
            // lblVersion
            // 
            this.lblVersion.AutoSize = true;
            this.lblVersion.Location = new System.Drawing.Point(14, 107);
            this.lblVersion.Name = "lblVersion";
            this.lblVersion.Size = new System.Drawing.Size(42, 13);
            this.lblVersion.TabIndex = 9;
            this.lblVersion.Text = "Version";
            // 
            // txtHistory
            // 
            this.txtHistory.BackColor = System.Drawing.SystemColors.Window;
            this.txtHistory.Cursor = System.Windows.Forms.Cursors.Default;
            this.txtHistory.Location = new System.Drawing.Point(17, 146);
            this.txtHistory.Multiline = true;
            this.txtHistory.Name = "txtHistory";
            this.txtHistory.ReadOnly = true;
            this.txtHistory.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtHistory.Size = new System.Drawing.Size(333, 136);
            this.txtHistory.TabIndex = 0;
            this.txtHistory.Text = resources.GetString("txtHistory.Text");
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(14, 130);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(102, 13);
            this.label1.TabIndex = 11;
            this.label1.Text = "Versionsgeschichte:";
            // 
            // lblWebsite
            // 
            this.lblWebsite.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.lblWebsite.Cursor = System.Windows.Forms.Cursors.Hand;
            this.lblWebsite.ForeColor = System.Drawing.Color.Blue;
            this.lblWebsite.Location = new System.Drawing.Point(356, 269);
            this.lblWebsite.Name = "lblWebsite";
            this.lblWebsite.Size = new System.Drawing.Size(144, 13);
            this.lblWebsite.TabIndex = 12;
            this.lblWebsite.Text = "freeware.tools.example";
            this.lblWebsite.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.lblWebsite.Click += new System.EventHandler(this.lblWebsite_Click);
            // 
            // AboutForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(512, 300);
            this.Controls.Add(this.lblWebsite);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.txtHistory);
            this.Controls.Add(this.lblVersion);
            this.Controls.Add(this.pictureBox1);
            this.Controls.Add(this.lblText);
            this.Controls.Add(this.lblHeadline);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AboutForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "AboutForm";
            this.Load += new System.EventHandler(this.AboutForm_Load);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion Designer generated stuff
    }

    /// <summary>
    /// Shows status messages in one control. The queue's head is the visible message, a left click
    /// moves on to the next one and a right click clears them all. While an activity runs, a
    /// ProgressBar sits at Controls[0] of the output control, and mouse clicks are ignored.
    /// </summary>
    public class CNotifier
    {
        Control _TextOutput;
        List<String> _MessageQueue;
        ToolTip _ToolTip;
        /// <summary>
        /// Second tooltip that shows a message's full text when the message is too wide for the
        /// visible part of the control.
        /// </summary>
        ToolTip _TTLongMsg;
        String _DefaultMessage;
        /// <summary>
        /// Static, so one setting covers every notifier instance.
        /// </summary>
        private static Boolean _ToolTipEnabled;

        public CNotifier(Control p_Output, String p_Default)
        {
            _MessageQueue = new List<String>();
            _TextOutput = p_Output;
            _DefaultMessage = p_Default;

            _TextOutput.MouseMove += new MouseEventHandler(_TextOutput_MouseMove);
            _TextOutput.MouseDown += new MouseEventHandler(_TextOutput_MouseDown);

            _ToolTip = new ToolTip();
            _TTLongMsg = new ToolTip();
            // Starts inactive; PutMessage turns it on only for messages that don't fit.
            _TTLongMsg.Active = false;
            _TTLongMsg.InitialDelay = 100;
            _TTLongMsg.AutoPopDelay = 10000;
            _TTLongMsg.ReshowDelay = 0;
            p_Output.Text = _DefaultMessage;
            _StackCounter = 0;
        }

        void _TextOutput_MouseDown(object sender, MouseEventArgs e)
        {
            // A child control means a progress bar is shown, so clicks must not replace the
            // activity text.
            if (_TextOutput.Controls.Count >= 1)
                return; // Sperre, solange InfoBar mit fortschreitendem Prozess belegt ist

            // Hint im Textbereich verstecken, sobald der User klickt
            _ToolTip.Hide(_TextOutput);
            if (e.Button == MouseButtons.Left)  // linke Maustaste : naechste Msg, falls vorhanden
                DisplayNext();
            if (e.Button == MouseButtons.Right) // rechte Maustaste : alle Msgs loeschen
            {
                // The text is set directly here rather than through PutMessage, so the
                // long-message tooltip keeps its previous state.
                _MessageQueue.Clear();
                _TextOutput.Text = _DefaultMessage;
            }
        }

        void _TextOutput_MouseMove(object sender, MouseEventArgs e)
        {
            // Hints im Textbereich verstecken, sobald der User nur mit der Maus langt
            _ToolTip.Hide(_TextOutput);
        }

        public String DefaultMessage
        {
            get { return _DefaultMessage; }
            set { _DefaultMessage = value; }
        }

        internal static Boolean ToolTipEnabled
        {
            get { return _ToolTipEnabled; }
            set { _ToolTipEnabled = value; }
        }

        /// <summary>
        /// Sets the text, then measures it with GDI+ against the width left over beside the
        /// progress bar. Example: a 400 px control with a 100 px bar leaves 300 px, so a message
        /// measuring 320 px gets a tooltip with its full text.
        /// </summary>
        private void PutMessage(String p_Msg)
        {
            Graphics g = System.Drawing.Graphics.FromHwnd(_TextOutput.Handle);

            _TextOutput.Text = p_Msg;

            int VisibleWidth = (_TextOutput.Controls.Count == 0 ? _TextOutput.Width : _TextOutput.Width - _TextOutput.Controls[0].Width);
            if (g.MeasureString(p_Msg, _TextOutput.Font).Width > VisibleWidth)
            {
                _TTLongMsg.SetToolTip(_TextOutput, p_Msg);
                _TTLongMsg.Active = true;
            }
            else
                _TTLongMsg.Active = false;
            // The Graphics object created from the control's handle is released once measuring is
            // done.
            g.Dispose();
        }

        public void AddMessage(String p_Message)
        {
            // Datum zur Message hinzufuegen
            p_Message = System.DateTime.Now.ToString("dd.MM.yy HH:mm> ") + p_Message;
            _MessageQueue.Add(p_Message);
            // A count of 1 means the queue was empty before, so the new message is shown at once;
            // otherwise it waits behind the message that is currently displayed.
            if (_MessageQueue.Count == 1) // wenn die Queue evtl. ganz leer war
            {
                PutMessage(p_Message);
                if (_ToolTipEnabled)
                    _ToolTip.Show("Hier klicken, um eventuelle nachfolgende Meldungen zu sehen!", _TextOutput);
            }

            // Pumps the message loop so the new text paints even when the caller keeps the UI
            // thread busy.
            Application.DoEvents();           // anzeigen
        }

        /// <summary>
        /// Drops the head, which is the message on display, then shows the new head or the default
        /// text. Example: with [A, B] showing A, one call leaves [B] and shows B, and a second call
        /// leaves the queue empty and shows the default.
        /// </summary>
        public void DisplayNext()
        {
            if (_MessageQueue.Count != 0)
                _MessageQueue.RemoveAt(0);

            if (_MessageQueue.Count >= 1)
            {
                PutMessage(_MessageQueue[0]);
            }
            else
            {
                PutMessage(_DefaultMessage);
            }
        }

        // vorerst keine verschachtelbaren Activities
        int _StackCounter;
        public void ActivityStart(String p_Message, int p_Steps)
        {
            ++_StackCounter;
            // A bar already exists, so a nested start only raises the counter and keeps the
            // running bar and its text.
            if (_TextOutput.Controls.Count >= 1)
                return;

            PutMessage(p_Message);

            // The bar becomes Controls[0], 100 px wide and as tall as the control, and sits flush
            // with its right edge; PutMessage and the click lock both rely on that index.
            _TextOutput.Controls.Add(new ProgressBar());
            _TextOutput.Controls[0].Height = _TextOutput.Size.Height;
            _TextOutput.Controls[0].Width = 100;
            _TextOutput.Controls[0].Left = _TextOutput.Size.Width - 100;
            ((ProgressBar)_TextOutput.Controls[0]).Style = ProgressBarStyle.Continuous;
            ((ProgressBar)_TextOutput.Controls[0]).Maximum = (p_Steps > 0 ? p_Steps : 1);
            ((ProgressBar)_TextOutput.Controls[0]).Step = 1;

            Application.DoEvents();
        }

        public void ActivityDo()
        {
            ActivityDo("", true);
        }

        public void ActivityDo(String p_Message)
        {
            ActivityDo(p_Message, true);
        }

        public void ActivityDo(Boolean p_PerformStep)
        {
            ActivityDo("", p_PerformStep);
        }

        /// <summary>
        /// Does nothing when no bar is shown. An empty message leaves the text as it is, and each
        /// step advances the bar by its Step of 1; exceptions are only written to the console.
        /// </summary>
        public void ActivityDo(String p_Message, Boolean p_PerformStep)
        {
            if (_TextOutput.Controls.Count == 0)
                return;

            try
            {
                if (p_Message != "")
                    PutMessage(p_Message);
                if (p_PerformStep == true)
                    ((ProgressBar)_TextOutput.Controls[0]).PerformStep();
            }
            catch
            {
                Console.WriteLine("Exception in: ActivityDo()");
            }
            Application.DoEvents();
        }

        public void ActivityEnd()
        {
            if (_TextOutput.Controls.Count == 0)
                return;
            if (--_StackCounter > 0) // noch nicht letzte Aufruf von End, also nix tun
                return;

            // Removes the bar and brings back the queue head, or the default text if the queue is
            // empty.
            VoidDelegate vd = delegate
            {
                _TextOutput.Controls.RemoveAt(0);
                if (_MessageQueue.Count >= 1) PutMessage(_MessageQueue[0]);
                else PutMessage(_DefaultMessage);
            };
            // Invoke runs the delegate on the thread that owns the control, so ActivityEnd can be
            // called from a worker thread; it waits until the delegate has finished.
            _TextOutput.Invoke(vd);
        }

        /// <summary>
        /// Returns whatever is on display: the queue head, the default text or the latest activity
        /// message.
        /// </summary>
        public String GetCurrentMessage()
        {
            return _TextOutput.Text;
        }
    }

    /// <summary>
    /// Named system event that also carries the name of a plugin; the name is empty until someone
    /// sets it.
    /// </summary>
    internal class CSmartEventWaitHandle : EventWaitHandle
    {
        private String _PluginName;

        /// <summary>
        /// As with EventWaitHandle, p_Created reports whether this call created the named event or
        /// opened one that already existed.
        /// </summary>
        public CSmartEventWaitHandle(Boolean p_InitialState, EventResetMode p_Mode, String p_Name, out Boolean p_Created)
            : base(p_InitialState, p_Mode, p_Name, out p_Created)
        {
            _PluginName = "";
        }

        public String PluginName
        {
            get { return _PluginName; }
            set { _PluginName = value; }
        }
    }

    internal class CSectionGeneral : CIniManager.CSection
    {
        /// <summary>
        /// Key names as they are written in the INI section.
        /// </summary>
        private static String _XPos = "XPos";
        private static String _YPos = "YPos";
        private static String _Width = "Width";
        private static String _Height = "Height";
        private static String _WindowState = "WindowState";
        private static String _Priority = "Priority";
        private static String _AutoStart = "Autostart";
        private static String _Tray = "UseTray";
        private static String _UpdateCheck = "UpdateCheck";
        private static String _NotifyToolTip = "NotifyToolTip";
        private static String _EnableMagnet = "Magnet";
        private static String _MagnetRange = "MagnetRange";
        private static String _Modules = "Modules";

        /// <summary>
        /// Field initializers run before the base constructor, so Init, which the constructor
        /// calls, already sees these defaults.
        /// </summary>
        public int XPosDefault = 25;
        public int YPosDefault = 25;
        public int WidthDefault = 640;
        public int HeightDefault = 480;
        public int WindowStateDefault = 0;
        /// <summary>
        /// The enum value is stored as an int, like every other setting in this section.
        /// </summary>
        public int PriorityDefault = (int)ProcessPriorityClass.BelowNormal;
        public int AutoStartDefault = 0;
        public int TrayDefault = 0;
        public int UpdateCheckDefault = 1;
        public int NotifyToolTipDefault = 1;
        public int EnableMagnetDefault = 1;
        public int MagnetRangeDefault = 15;
        public int ModulesDefault = 0;

        public CSectionGeneral(String p_Name)
            : base(p_Name)
        {
            Init();
        }

        /// <summary>
        /// Registers every key with its default. Each property below reads or writes the element
        /// registered here under the same key through the section indexer.
        /// </summary>
        public void Init()
        {
            AddElement(_XPos, XPosDefault);
            AddElement(_YPos, YPosDefault);
            AddElement(_Width, WidthDefault);
            AddElement(_Height, HeightDefault);
            AddElement(_WindowState, WindowStateDefault);
            AddElement(_Priority, PriorityDefault);
            AddElement(_AutoStart, AutoStartDefault);
            AddElement(_Tray, TrayDefault);
            AddElement(_UpdateCheck, UpdateCheckDefault);
            AddElement(_NotifyToolTip, NotifyToolTipDefault);
            AddElement(_EnableMagnet, EnableMagnetDefault);
            AddElement(_MagnetRange, MagnetRangeDefault);
            AddElement(_Modules, ModulesDefault);
        }

        public int XPos
        {
            get { return this[_XPos].IntValue; }
            set { this[_XPos].IntValue = value; }
        }

        public int YPos
        {
            get { return this[_YPos].IntValue; }
            set { this[_YPos].IntValue = value; }
        }

        public int Width
        {
            get { return this[_Width].IntValue; }
            set { this[_Width].IntValue = value; }
        }

        public int Height
        {
            get { return this[_Height].IntValue; }
            set { this[_Height].IntValue = value; }
        }

        public int WindowState
        {
            get { return this[_WindowState].IntValue; }
            set { this[_WindowState].IntValue = value; }
        }

        public int Priority
        {
            get { return this[_Priority].IntValue; }
            set { this[_Priority].IntValue = value; }
        }

        public int AutoStart
        {
            get { return this[_AutoStart].IntValue; }
            set { this[_AutoStart].IntValue = value; }
        }

        public int Tray
        {
            get { return this[_Tray].IntValue; }
            set { this[_Tray].IntValue = value; }
        }

        public int UpdateCheck
        {
            get { return this[_UpdateCheck].IntValue; }
            set { this[_UpdateCheck].IntValue = value; }
        }

        public int NotifyToolTip
        {
            get { return this[_NotifyToolTip].IntValue; }
            set { this[_NotifyToolTip].IntValue = value; }
        }

        public int EnableMagnet
        {
            get { return this[_EnableMagnet].IntValue; }
            set { this[_EnableMagnet].IntValue = value; }
        }

        public int MagnetRange
        {
            get { return this[_MagnetRange].IntValue; }
            set { this[_MagnetRange].IntValue = value; }
        }

        public int Modules
        {
            get { return this[_Modules].IntValue; }
            set { this[_Modules].IntValue = value; }
        }


    }

    /// <summary>
    /// Plugin section in which each key is a plugin name and its value is 1 for enabled or 0 for
    /// disabled.
    /// </summary>
    internal class CSectionPlugins : CIniManager.CSection
    {
        List<String> _ModuleList;

        public CSectionPlugins(String p_Name)
            : base(p_Name)
        {
            Init();
        }

        public void Init()
        {
            _ModuleList = new List<String>();
        }

        /// <summary>
        /// Adds a new name as enabled and returns true; a name that already exists keeps its value,
        /// and the call returns false.
        /// </summary>
        public Boolean AddModule(String p_Name)
        {
            if (!Exists(p_Name))
            {
                AddElement(p_Name, 1);
                return true;
            }

            return false;
        }

        public void EnableModule(String p_Name)
        {
            // Names that aren't present are ignored, here and in DisableModule.
            if (Exists(p_Name))
                this[p_Name].IntValue = 1;
        }

        public void DisableModule(String p_Name)
        {
            if (Exists(p_Name))
                this[p_Name].IntValue = 0;
        }

        /// <summary>
        /// An unknown name gives 0, the same as a disabled plugin.
        /// </summary>
        public int ValueOf(String p_Name)
        {
            if (Exists(p_Name))
                return this[p_Name].IntValue;
            return 0;
        }
    }

    /// <summary>
    /// Main configuration stored in MainConfig.ini with a "General" and a "Plugins" section. The
    /// accessors cast the stored sections back to their concrete types.
    /// </summary>
    internal class CSmartToolsIni : CIniManager
    {
        private static String _SectionGeneral = "General";
        private static String _SectionPlugins = "Plugins";

        public CSmartToolsIni()
            : base("MainConfig.ini")
        {
            AddSection(new CSectionGeneral(_SectionGeneral));
            AddSection(new CSectionPlugins(_SectionPlugins));
        }

        public CSectionGeneral General
        {
            get { return (CSectionGeneral)this[_SectionGeneral]; }
        }

        public CSectionPlugins Plugins
        {
            get { return (CSectionPlugins)this[_SectionPlugins]; }
        }

        public Boolean Load()
        {
            // Passes on the Boolean result of the base class's read; Save does the same for
            // writing.
            return ReadIni();
        }

        public Boolean Save()
        {
            return WriteIni();
        }
    }

    /// <summary>
    /// Updater built on a single WebClient. CheckUpdate compares the published version string with
    /// the application's version, and GetUpdaterFile and GetMainFile download into the
    /// application's directory. Results come back through the delegate fields, each of which may be
    /// null.
    /// </summary>
    public class CUpdater
    {
        WebClient _WC;
        String _AppVersion;
        Uri _BaseURL;
        String _BasePath;
        Uri _VersionURL;
        String _MainFile;

        public delegate void CUpdaterStringEvent(String msg);
        public delegate void CUpdaterEvent();

        public CUpdaterStringEvent OnError;
        public CUpdaterStringEvent OnNewVersion;
        public CUpdaterEvent OnUpdaterFileDownloaded;
        public CUpdaterEvent OnMainFileDownloaded;
        public CUpdaterEvent OnNoNewVersion;

        public CUpdater(String p_AppVersion, String p_BaseURL, String p_BasePath , String p_VersionFile , String p_UpdaterFile , String p_MainFile)
        {
            // Sets TLS 1.2 for the whole process through ServicePointManager, not just for this
            // client.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;
            _WC = new WebClient();
            // Only the version-check handler stays attached for good; the file handlers are
            // attached for each download and detached when it completes.
            _WC.DownloadStringCompleted += new DownloadStringCompletedEventHandler(_WC_DownloadVersionStringCompleted);

            // Appends a missing trailing slash, so a base ending in "dir" becomes "dir/" and file
            // names are added inside that folder and not joined onto its last part.
            p_BaseURL += (p_BaseURL.EndsWith("/") ? "" : "/");
            _BaseURL = new Uri(p_BaseURL);
            // Keeps the part before the last backslash or slash, so "C:\Apps\Tool.exe" gives
            // "C:\Apps". A path with no separator makes Substring throw.
            _BasePath = Welmeren.Tools.toPath(p_BasePath.Substring(0, p_BasePath.LastIndexOfAny(new char[] { '\\', '/' })));
            _VersionURL = new Uri(p_BaseURL + p_VersionFile);
            UpdaterFilename = p_UpdaterFile;
            _MainFile = p_MainFile;
            _AppVersion = p_AppVersion;
        }

        public String UpdaterFilename
        {
            get;
            set;
        }

        void _WC_DownloadVersionStringCompleted(object sender, DownloadStringCompletedEventArgs e)
        {
            if (e.Error != null)
            {
                if (OnError != null)
                    OnError(e.Error.Message);
                return;
            }

            try
            {
                Version actVersion = new Version(int.Parse(_AppVersion.Split(new char[] { '.' }, 3)[0]), int.Parse(_AppVersion.Split(new char[] { '.' }, 3)[1]), int.Parse(_AppVersion.Split(new char[] { '.' }, 3)[2]));
                Version newVersion = new Version(int.Parse(e.Result.Split(new char[] { '.' }, 3)[0]), int.Parse(e.Result.Split(new char[] { '.' }, 3)[1]), int.Parse(e.Result.Split(new char[] { '.' }, 3)[2]));
                // Compares numerically, so a server version of "1.10.2" beats "1.4.0". If a newer
                // version exists but no OnNewVersion handler is set, OnNoNewVersion is raised.
                if (newVersion > actVersion && OnNewVersion != null)
                {
                    // Event des Updater-Dialogfensters aufrufen.
                    OnNewVersion(e.Result);
                }
                else
                    if (OnNoNewVersion != null)
                        OnNoNewVersion();
            }
            catch (Exception ex)
            {
                Console.WriteLine("Fehler in _WC_DownloadVersionStringCompleted(): " + ex.Message);
                if (OnError != null)
                    OnError(ex.Message);
            }
        }

        void _WC_DownloadUpdaterFileCompleted(object sender, System.ComponentModel.AsyncCompletedEventArgs e)
        {
            // Delegate h ist erst dann wieder frei, wenn der Updater-Download sauber durchgelaufen ist.
            _WC.DownloadFileCompleted -= new AsyncCompletedEventHandler(_WC_DownloadUpdaterFileCompleted);

            if (e.Error != null)
            {
                if (OnError != null)
                    OnError(e.Error.Message);
                return;
            }

            if (OnUpdaterFileDownloaded != null)
                OnUpdaterFileDownloaded();
        }

        void _WC_DownloadMainFileCompleted(object sender, System.ComponentModel.AsyncCompletedEventArgs e)
        {
            _WC.DownloadFileCompleted -= new AsyncCompletedEventHandler(_WC_DownloadMainFileCompleted);

            if (e.Error != null)
            {
                if (OnError != null)
                    OnError(e.Error.Message);
                return;
            }

            if (OnMainFileDownloaded != null)
                OnMainFileDownloaded();
        }

        public void CheckUpdate()
        {
            try
            {
                // WebClient allows one operation at a time; starting while another is still
                // running throws, and that is reported through OnError.
                _WC.DownloadStringAsync(_VersionURL);
            }
            catch (Exception ex) // a check or download still running
            {
                if (OnError != null)
                    OnError(ex.Message);
            }
        }

        public void GetUpdaterFile()
        {
            _WC.DownloadFileCompleted += new AsyncCompletedEventHandler(_WC_DownloadUpdaterFileCompleted);
            // The handler is attached before the download starts, so a quick completion is not
            // missed. The file is saved under its own name in the base directory.
            _WC.DownloadFileAsync(new Uri(_BaseURL.ToString() + UpdaterFilename), _BasePath + UpdaterFilename);
        }

        public void GetMainFile()
        {
            try
            {
                _WC.DownloadFileCompleted += new AsyncCompletedEventHandler(_WC_DownloadMainFileCompleted);
                // The main file is saved under its name wrapped in '#' characters, so "Tool.exe"
                // becomes "#Tool.exe#" and any file with the plain name stays where it is.
                _WC.DownloadFileAsync(new Uri(_BaseURL.ToString() + _MainFile), _BasePath + "#" + _MainFile + "#");
            }
            catch (Exception ex)
            {
                // A failure to start is only written to the console; OnError is not raised here.
                Console.WriteLine(ex.Message);
            }
        }
    }
}
