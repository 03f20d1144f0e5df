namespace SmartTools {
    partial class CMainForm {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CMainForm));
            this.mnuMain = new System.Windows.Forms.MenuStrip();
            this.mnuMainMenu = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuOptions = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuPluginOptions = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.mnuPlugins = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuUpdateCheck = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.mnuEnd = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuUpdate = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuAbout = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuAboutSmartTools = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuAboutPlugin = new System.Windows.Forms.ToolStripMenuItem();
            this.MainTabControl = new System.Windows.Forms.TabControl();
            this.tmrStartup = new System.Windows.Forms.Timer(this.components);
            this.SysTray = new System.Windows.Forms.NotifyIcon(this.components);
            this.contextMenuTray = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.ctxMnuShow = new System.Windows.Forms.ToolStripMenuItem();
            this.ctxMnuUpdateCheck = new System.Windows.Forms.ToolStripMenuItem();
            this.ctxMnuExit = new System.Windows.Forms.ToolStripMenuItem();
            this.lblNotify = new System.Windows.Forms.Label();
            this.mnuMain.SuspendLayout();
            this.contextMenuTray.SuspendLayout();
            this.SuspendLayout();
            // 
            // mnuMain
            // 
            this.mnuMain.BackColor = System.Drawing.Color.Silver;
            this.mnuMain.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuMainMenu,
            this.mnuUpdate,
            this.mnuAbout});
            this.mnuMain.Location = new System.Drawing.Point(0, 0);
            this.mnuMain.Name = "mnuMain";
            this.mnuMain.RenderMode = System.Windows.Forms.ToolStripRenderMode.System;
            this.mnuMain.Size = new System.Drawing.Size(632, 24);
            this.mnuMain.TabIndex = 0;
            this.mnuMain.Text = "menuStrip1";
            // 
            // mnuMainMenu
            // 
            this.mnuMainMenu.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuOptions,
            this.mnuPluginOptions,
            this.toolStripSeparator2,
            this.mnuPlugins,
            this.mnuUpdateCheck,
            this.toolStripSeparator1,
            this.mnuEnd});
            this.mnuMainMenu.Name = "mnuMainMenu";
            this.mnuMainMenu.Size = new System.Drawing.Size(74, 20);
            this.mnuMainMenu.Text = "Hauptmenü";
            // 
            // mnuOptions
            // 
            this.mnuOptions.Name = "mnuOptions";
            this.mnuOptions.Size = new System.Drawing.Size(197, 22);
            this.mnuOptions.Text = "SmartTools Optionen...";
            this.mnuOptions.Click += new System.EventHandler(this.mnuOptions_Click);
            // 
            // mnuPluginOptions
            // 
            this.mnuPluginOptions.Name = "mnuPluginOptions";
            this.mnuPluginOptions.Size = new System.Drawing.Size(197, 22);
            this.mnuPluginOptions.Text = "Plugin Optionen";
            this.mnuPluginOptions.Click += new System.EventHandler(this.mnuPluginOptions_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(194, 6);
            // 
            // mnuPlugins
            // 
            this.mnuPlugins.Name = "mnuPlugins";
            this.mnuPlugins.Size = new System.Drawing.Size(197, 22);
            this.mnuPlugins.Text = "Plugins herunterladen";
            this.mnuPlugins.Click += new System.EventHandler(this.mnuPlugins_Click);
            // 
            // mnuUpdateCheck
            // 
            this.mnuUpdateCheck.Name = "mnuUpdateCheck";
            this.mnuUpdateCheck.Size = new System.Drawing.Size(197, 22);
            this.mnuUpdateCheck.Text = "Auf Updates prüfen";
            this.mnuUpdateCheck.Click += new System.EventHandler(this.mnuUpdateCheck_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(194, 6);
            // 
            // mnuEnd
            // 
            this.mnuEnd.Name = "mnuEnd";
            this.mnuEnd.Size = new System.Drawing.Size(197, 22);
            this.mnuEnd.Text = "Beenden";
            this.mnuEnd.Click += new System.EventHandler(this.mnuEnd_Click);
            // 
            // mnuUpdate
            // 
            this.mnuUpdate.Name = "mnuUpdate";
            this.mnuUpdate.Size = new System.Drawing.Size(86, 20);
            this.mnuUpdate.Text = "Aktualisierung";
            this.mnuUpdate.Visible = false;
            this.mnuUpdate.Click += new System.EventHandler(this.mnuUpdate_Click);
            // 
            // mnuAbout
            // 
            this.mnuAbout.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuAboutSmartTools,
            this.mnuAboutPlugin});
            this.mnuAbout.Name = "mnuAbout";
            this.mnuAbout.Size = new System.Drawing.Size(54, 20);
            this.mnuAbout.Text = "Über...";
            // 
            // mnuAboutSmartTools
            // 
            this.mnuAboutSmartTools.Name = "mnuAboutSmartTools";
            this.mnuAboutSmartTools.Size = new System.Drawing.Size(153, 22);
            this.mnuAboutSmartTools.Text = "... SmartTools";
            this.mnuAboutSmartTools.Click += new System.EventHandler(this.mnuAboutSmartTools_Click);
            // 
            // mnuAboutPlugin
            // 
            this.mnuAboutPlugin.Name = "mnuAboutPlugin";
            this.mnuAboutPlugin.Size = new System.Drawing.Size(153, 22);
            this.mnuAboutPlugin.Text = "... Plugin";
            this.mnuAboutPlugin.Click += new System.EventHandler(this.mnuAboutPlugin_Click);
            // 
            // MainTabControl
            // 
            this.MainTabControl.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.MainTabControl.Location = new System.Drawing.Point(0, 24);
            this.MainTabControl.Name = "MainTabControl";
            this.MainTabControl.SelectedIndex = 0;
            this.MainTabControl.Size = new System.Drawing.Size(634, 410);
            this.MainTabControl.TabIndex = 1;
            this.MainTabControl.SelectedIndexChanged += new System.EventHandler(this.MainTabControl_SelectedIndexChanged);
            // 
            // tmrStartup
            // 
            this.tmrStartup.Interval = 200;
            this.tmrStartup.Tick += new System.EventHandler(this.tmrStartup_Tick);
            // 
            // SysTray
            // 
            this.SysTray.ContextMenuStrip = this.contextMenuTray;
            this.SysTray.Icon = ((System.Drawing.Icon)(resources.GetObject("SysTray.Icon")));
            this.SysTray.Text = "SmartTools";
            this.SysTray.Visible = true;
            this.SysTray.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.SysTray_MouseDoubleClick);
            // 
            // contextMenuTray
            // 
            this.contextMenuTray.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.ctxMnuShow,
            this.ctxMnuUpdateCheck,
            this.ctxMnuExit});
            this.contextMenuTray.Name = "contextMenuTray";
            this.contextMenuTray.ShowItemToolTips = false;
            this.contextMenuTray.Size = new System.Drawing.Size(181, 70);
            // 
            // ctxMnuShow
            // 
            this.ctxMnuShow.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.ctxMnuShow.Name = "ctxMnuShow";
            this.ctxMnuShow.Size = new System.Drawing.Size(180, 22);
            this.ctxMnuShow.Text = "Fenster zeigen";
            this.ctxMnuShow.Click += new System.EventHandler(this.ctxMnuShow_Click);
            // 
            // ctxMnuUpdateCheck
            // 
            this.ctxMnuUpdateCheck.Name = "ctxMnuUpdateCheck";
            this.ctxMnuUpdateCheck.Size = new System.Drawing.Size(180, 22);
            this.ctxMnuUpdateCheck.Text = "Auf Updates prüfen";
            this.ctxMnuUpdateCheck.Click += new System.EventHandler(this.ctxMnuUpdateCheck_Click);
            // 
            // ctxMnuExit
            // 
            this.ctxMnuExit.Name = "ctxMnuExit";
            this.ctxMnuExit.Size = new System.Drawing.Size(180, 22);
            this.ctxMnuExit.Text = "Beenden";
            this.ctxMnuExit.Click += new System.EventHandler(this.ctxMnuExit_Click);
            // 
            // lblNotify
            // 
            this.lblNotify.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.lblNotify.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.lblNotify.Location = new System.Drawing.Point(0, 435);
            this.lblNotify.Name = "lblNotify";
            this.lblNotify.Size = new System.Drawing.Size(632, 18);
            this.lblNotify.TabIndex = 3;
            this.lblNotify.Text = "Meldungen";
            // 
            // CMainForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(632, 453);
            this.Controls.Add(this.MainTabControl);
            this.Controls.Add(this.lblNotify);
            this.Controls.Add(this.mnuMain);
            this.DoubleBuffered = true;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MainMenuStrip = this.mnuMain;
            this.MaximizeBox = false;
            this.MinimumSize = new System.Drawing.Size(640, 480);
            this.Name = "CMainForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "SmartTools";
            this.Load += new System.EventHandler(this.CMainForm_Load);
            this.Move += new System.EventHandler(this.CMainForm_Move);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.CMainForm_FormClosing);
            this.Resize += new System.EventHandler(this.CMainForm_Resize);
            this.mnuMain.ResumeLayout(false);
            this.mnuMain.PerformLayout();
            this.contextMenuTray.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.MenuStrip mnuMain;
        private System.Windows.Forms.TabControl MainTabControl;
        private System.Windows.Forms.ToolStripMenuItem mnuAbout;
        private System.Windows.Forms.Timer tmrStartup;
        private System.Windows.Forms.NotifyIcon SysTray;
        private System.Windows.Forms.ContextMenuStrip contextMenuTray;
        private System.Windows.Forms.ToolStripMenuItem ctxMnuShow;
        private System.Windows.Forms.ToolStripMenuItem ctxMnuExit;
        private System.Windows.Forms.Label lblNotify;
        private System.Windows.Forms.ToolStripMenuItem mnuUpdate;
        private System.Windows.Forms.ToolStripMenuItem mnuMainMenu;
        private System.Windows.Forms.ToolStripMenuItem mnuOptions;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripMenuItem mnuEnd;
        private System.Windows.Forms.ToolStripMenuItem mnuPlugins;
        private System.Windows.Forms.ToolStripMenuItem mnuAboutSmartTools;
        private System.Windows.Forms.ToolStripMenuItem mnuAboutPlugin;
        private System.Windows.Forms.ToolStripMenuItem mnuUpdateCheck;
        private System.Windows.Forms.ToolStripMenuItem ctxMnuUpdateCheck;
        private System.Windows.Forms.ToolStripMenuItem mnuPluginOptions;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
    }
}
