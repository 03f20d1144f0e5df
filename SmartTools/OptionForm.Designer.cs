namespace SmartTools
{
	partial class OptionForm
	{
		/// <summary>
		/// Designer variable used to keep track of non-visual components.
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		
		/// <summary>
		/// Disposes resources used by the form.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing) {
				if (components != null) {
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}
		
		/// <summary>
		/// This method is required for Windows Forms designer support.
		/// Do not change the method contents inside the source code editor. The Forms designer might
		/// not be able to load this method if it was changed manually.
		/// </summary>
		private void InitializeComponent()
		{
			this.btOk = new System.Windows.Forms.Button();
			this.btAbort = new System.Windows.Forms.Button();
			this.panel1 = new System.Windows.Forms.Panel();
			this.groupBox6 = new System.Windows.Forms.GroupBox();
			this.rbLower = new System.Windows.Forms.RadioButton();
			this.rbNormal = new System.Windows.Forms.RadioButton();
			this.rbHigher = new System.Windows.Forms.RadioButton();
			this.groupBox5 = new System.Windows.Forms.GroupBox();
			this.chkUpdateCheck = new System.Windows.Forms.CheckBox();
			this.label3 = new System.Windows.Forms.Label();
			this.txtMagnetRange = new System.Windows.Forms.TextBox();
			this.chkDocking = new System.Windows.Forms.CheckBox();
			this.chkNotifyToolTip = new System.Windows.Forms.CheckBox();
			this.groupBox2 = new System.Windows.Forms.GroupBox();
			this.groupBox4 = new System.Windows.Forms.GroupBox();
			this.chkTray = new System.Windows.Forms.CheckBox();
			this.chkStartInTray = new System.Windows.Forms.CheckBox();
			this.groupBox3 = new System.Windows.Forms.GroupBox();
			this.rbAutoStart1 = new System.Windows.Forms.RadioButton();
			this.rbAutoStart2 = new System.Windows.Forms.RadioButton();
			this.rbAutoStart3 = new System.Windows.Forms.RadioButton();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.btMoveDown = new System.Windows.Forms.Button();
			this.btMoveUp = new System.Windows.Forms.Button();
			this.label1 = new System.Windows.Forms.Label();
			this.lstPlugins = new System.Windows.Forms.CheckedListBox();
			this.label2 = new System.Windows.Forms.Label();
			this.panel1.SuspendLayout();
			this.groupBox6.SuspendLayout();
			this.groupBox5.SuspendLayout();
			this.groupBox2.SuspendLayout();
			this.groupBox4.SuspendLayout();
			this.groupBox3.SuspendLayout();
			this.groupBox1.SuspendLayout();
			this.SuspendLayout();
			// 
			// btOk
			// 
			this.btOk.Location = new System.Drawing.Point(545, 418);
			this.btOk.Name = "btOk";
			this.btOk.Size = new System.Drawing.Size(75, 23);
			this.btOk.TabIndex = 12;
			this.btOk.Text = "Bestätigen";
			this.btOk.UseVisualStyleBackColor = true;
			this.btOk.Click += new System.EventHandler(this.btOk_Click);
			// 
			// btAbort
			// 
			this.btAbort.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btAbort.Location = new System.Drawing.Point(464, 418);
			this.btAbort.Name = "btAbort";
			this.btAbort.Size = new System.Drawing.Size(75, 23);
			this.btAbort.TabIndex = 11;
			this.btAbort.Text = "Abbrechen";
			this.btAbort.UseVisualStyleBackColor = true;
			this.btAbort.Click += new System.EventHandler(this.btAbort_Click);
			// 
			// panel1
			// 
			this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.panel1.Controls.Add(this.groupBox6);
			this.panel1.Controls.Add(this.groupBox5);
			this.panel1.Controls.Add(this.groupBox2);
			this.panel1.Controls.Add(this.groupBox1);
			this.panel1.Location = new System.Drawing.Point(12, 38);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(608, 374);
			this.panel1.TabIndex = 3;
			// 
			// groupBox6
			// 
			this.groupBox6.Controls.Add(this.rbLower);
			this.groupBox6.Controls.Add(this.rbNormal);
			this.groupBox6.Controls.Add(this.rbHigher);
			this.groupBox6.Location = new System.Drawing.Point(5, 217);
			this.groupBox6.Name = "groupBox6";
			this.groupBox6.Size = new System.Drawing.Size(161, 91);
			this.groupBox6.TabIndex = 6;
			this.groupBox6.TabStop = false;
			this.groupBox6.Text = "Priorität";
			// 
			// rbLower
			// 
			this.rbLower.AutoSize = true;
			this.rbLower.Location = new System.Drawing.Point(13, 65);
			this.rbLower.Name = "rbLower";
			this.rbLower.Size = new System.Drawing.Size(67, 17);
			this.rbLower.TabIndex = 2;
			this.rbLower.Text = "Niedriger";
			this.rbLower.UseVisualStyleBackColor = true;
			// 
			// rbNormal
			// 
			this.rbNormal.AutoSize = true;
			this.rbNormal.Checked = true;
			this.rbNormal.Location = new System.Drawing.Point(13, 42);
			this.rbNormal.Name = "rbNormal";
			this.rbNormal.Size = new System.Drawing.Size(58, 17);
			this.rbNormal.TabIndex = 1;
			this.rbNormal.TabStop = true;
			this.rbNormal.Text = "Normal";
			this.rbNormal.UseVisualStyleBackColor = true;
			// 
			// rbHigher
			// 
			this.rbHigher.AutoSize = true;
			this.rbHigher.Location = new System.Drawing.Point(13, 19);
			this.rbHigher.Name = "rbHigher";
			this.rbHigher.Size = new System.Drawing.Size(54, 17);
			this.rbHigher.TabIndex = 0;
			this.rbHigher.Text = "Höher";
			this.rbHigher.UseVisualStyleBackColor = true;
			// 
			// groupBox5
			// 
			this.groupBox5.Controls.Add(this.chkUpdateCheck);
			this.groupBox5.Controls.Add(this.label3);
			this.groupBox5.Controls.Add(this.txtMagnetRange);
			this.groupBox5.Controls.Add(this.chkDocking);
			this.groupBox5.Controls.Add(this.chkNotifyToolTip);
			this.groupBox5.Location = new System.Drawing.Point(5, 122);
			this.groupBox5.Name = "groupBox5";
			this.groupBox5.Size = new System.Drawing.Size(331, 89);
			this.groupBox5.TabIndex = 5;
			this.groupBox5.TabStop = false;
			this.groupBox5.Text = "Allgemeine Einstellungen";
			// 
			// chkUpdateCheck
			// 
			this.chkUpdateCheck.AutoSize = true;
			this.chkUpdateCheck.Location = new System.Drawing.Point(13, 65);
			this.chkUpdateCheck.Name = "chkUpdateCheck";
			this.chkUpdateCheck.Size = new System.Drawing.Size(189, 17);
			this.chkUpdateCheck.TabIndex = 14;
			this.chkUpdateCheck.Text = "Suche nach Updates beim Starten";
			this.chkUpdateCheck.UseVisualStyleBackColor = true;
			// 
			// label3
			// 
			this.label3.AutoSize = true;
			this.label3.Location = new System.Drawing.Point(222, 46);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(100, 13);
			this.label3.TabIndex = 13;
			this.label3.Text = "Pixel, Reaktionsfeld";
			// 
			// txtMagnetRange
			// 
			this.txtMagnetRange.Location = new System.Drawing.Point(189, 42);
			this.txtMagnetRange.MaxLength = 3;
			this.txtMagnetRange.Name = "txtMagnetRange";
			this.txtMagnetRange.Size = new System.Drawing.Size(23, 20);
			this.txtMagnetRange.TabIndex = 7;
			this.txtMagnetRange.Text = "15";
			this.txtMagnetRange.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.txtMagnetRange.WordWrap = false;
			this.txtMagnetRange.Leave += new System.EventHandler(this.txtMagnetRange_Leave);
			this.txtMagnetRange.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtMagnetRange_KeyPress);
			// 
			// chkDocking
			// 
			this.chkDocking.AutoSize = true;
			this.chkDocking.Location = new System.Drawing.Point(13, 42);
			this.chkDocking.Name = "chkDocking";
			this.chkDocking.Size = new System.Drawing.Size(170, 17);
			this.chkDocking.TabIndex = 6;
			this.chkDocking.Text = "Andocken an Bildschirmränder";
			this.chkDocking.UseVisualStyleBackColor = true;
			// 
			// chkNotifyToolTip
			// 
			this.chkNotifyToolTip.AutoSize = true;
			this.chkNotifyToolTip.Location = new System.Drawing.Point(12, 19);
			this.chkNotifyToolTip.Name = "chkNotifyToolTip";
			this.chkNotifyToolTip.Size = new System.Drawing.Size(262, 17);
			this.chkNotifyToolTip.TabIndex = 5;
			this.chkNotifyToolTip.Text = "Zeige Hinweis bei neuer Status-Meldung (ToolTip)";
			this.chkNotifyToolTip.UseVisualStyleBackColor = true;
			// 
			// groupBox2
			// 
			this.groupBox2.Controls.Add(this.groupBox4);
			this.groupBox2.Controls.Add(this.groupBox3);
			this.groupBox2.Location = new System.Drawing.Point(5, 3);
			this.groupBox2.Name = "groupBox2";
			this.groupBox2.Size = new System.Drawing.Size(331, 113);
			this.groupBox2.TabIndex = 4;
			this.groupBox2.TabStop = false;
			this.groupBox2.Text = "Startverhalten";
			// 
			// groupBox4
			// 
			this.groupBox4.Controls.Add(this.chkTray);
			this.groupBox4.Controls.Add(this.chkStartInTray);
			this.groupBox4.Location = new System.Drawing.Point(167, 16);
			this.groupBox4.Name = "groupBox4";
			this.groupBox4.Size = new System.Drawing.Size(155, 87);
			this.groupBox4.TabIndex = 1;
			this.groupBox4.TabStop = false;
			this.groupBox4.Text = "Fenster";
			// 
			// chkTray
			// 
			this.chkTray.AutoSize = true;
			this.chkTray.Location = new System.Drawing.Point(7, 38);
			this.chkTray.Name = "chkTray";
			this.chkTray.Size = new System.Drawing.Size(82, 17);
			this.chkTray.TabIndex = 4;
			this.chkTray.Text = "X -> Systray";
			this.chkTray.UseVisualStyleBackColor = true;
			// 
			// chkStartInTray
			// 
			this.chkStartInTray.AutoSize = true;
			this.chkStartInTray.Location = new System.Drawing.Point(7, 19);
			this.chkStartInTray.Name = "chkStartInTray";
			this.chkStartInTray.Size = new System.Drawing.Size(107, 17);
			this.chkStartInTray.TabIndex = 3;
			this.chkStartInTray.Text = "In Systray starten";
			this.chkStartInTray.UseVisualStyleBackColor = true;
			// 
			// groupBox3
			// 
			this.groupBox3.Controls.Add(this.rbAutoStart1);
			this.groupBox3.Controls.Add(this.rbAutoStart2);
			this.groupBox3.Controls.Add(this.rbAutoStart3);
			this.groupBox3.Location = new System.Drawing.Point(6, 16);
			this.groupBox3.Name = "groupBox3";
			this.groupBox3.Size = new System.Drawing.Size(155, 87);
			this.groupBox3.TabIndex = 0;
			this.groupBox3.TabStop = false;
			this.groupBox3.Text = "Autostart";
			// 
			// rbAutoStart1
			// 
			this.rbAutoStart1.AutoSize = true;
			this.rbAutoStart1.Checked = true;
			this.rbAutoStart1.Location = new System.Drawing.Point(7, 57);
			this.rbAutoStart1.Name = "rbAutoStart1";
			this.rbAutoStart1.Size = new System.Drawing.Size(91, 17);
			this.rbAutoStart1.TabIndex = 2;
			this.rbAutoStart1.TabStop = true;
			this.rbAutoStart1.Text = "Kein Autostart";
			this.rbAutoStart1.UseVisualStyleBackColor = true;
			// 
			// rbAutoStart2
			// 
			this.rbAutoStart2.AutoSize = true;
			this.rbAutoStart2.Location = new System.Drawing.Point(7, 38);
			this.rbAutoStart2.Name = "rbAutoStart2";
			this.rbAutoStart2.Size = new System.Drawing.Size(131, 17);
			this.rbAutoStart2.TabIndex = 1;
			this.rbAutoStart2.Text = "Für aktuellen Benutzer";
			this.rbAutoStart2.UseVisualStyleBackColor = true;
			// 
			// rbAutoStart3
			// 
			this.rbAutoStart3.AutoSize = true;
			this.rbAutoStart3.Location = new System.Drawing.Point(6, 19);
			this.rbAutoStart3.Name = "rbAutoStart3";
			this.rbAutoStart3.Size = new System.Drawing.Size(104, 17);
			this.rbAutoStart3.TabIndex = 0;
			this.rbAutoStart3.Text = "Für alle Benutzer";
			this.rbAutoStart3.UseVisualStyleBackColor = true;
			// 
			// groupBox1
			// 
			this.groupBox1.Controls.Add(this.btMoveDown);
			this.groupBox1.Controls.Add(this.btMoveUp);
			this.groupBox1.Controls.Add(this.label1);
			this.groupBox1.Controls.Add(this.lstPlugins);
			this.groupBox1.Location = new System.Drawing.Point(342, 3);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(258, 368);
			this.groupBox1.TabIndex = 3;
			this.groupBox1.TabStop = false;
			this.groupBox1.Text = "Plugin Steuerung";
			// 
			// btMoveDown
			// 
			this.btMoveDown.AutoSize = true;
			this.btMoveDown.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.btMoveDown.Location = new System.Drawing.Point(219, 230);
			this.btMoveDown.Name = "btMoveDown";
			this.btMoveDown.Size = new System.Drawing.Size(33, 23);
			this.btMoveDown.TabIndex = 10;
			this.btMoveDown.Text = "DN";
			this.btMoveDown.UseVisualStyleBackColor = true;
			this.btMoveDown.Click += new System.EventHandler(this.btMoveDown_Click);
			// 
			// btMoveUp
			// 
			this.btMoveUp.AutoSize = true;
			this.btMoveUp.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.btMoveUp.Location = new System.Drawing.Point(220, 185);
			this.btMoveUp.Name = "btMoveUp";
			this.btMoveUp.Size = new System.Drawing.Size(32, 23);
			this.btMoveUp.TabIndex = 9;
			this.btMoveUp.Text = "UP";
			this.btMoveUp.UseVisualStyleBackColor = true;
			this.btMoveUp.Click += new System.EventHandler(this.btMoveUp_Click);
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(6, 16);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(246, 54);
			this.label1.TabIndex = 1;
			this.label1.Text = "Hier kann ausgewählt werden, welche Plugins geladen werden und aktiv sein sollen.";
			// 
			// lstPlugins
			// 
			this.lstPlugins.FormattingEnabled = true;
			this.lstPlugins.Location = new System.Drawing.Point(6, 73);
			this.lstPlugins.Name = "lstPlugins";
			this.lstPlugins.Size = new System.Drawing.Size(208, 289);
			this.lstPlugins.TabIndex = 8;
			this.lstPlugins.ThreeDCheckBoxes = true;
			// 
			// label2
			// 
			this.label2.AutoSize = true;
			this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 16F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.label2.Location = new System.Drawing.Point(12, 9);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(217, 26);
			this.label2.TabIndex = 4;
			this.label2.Text = "SmartTools Optionen";
			// 
			// OptionForm
			// 
			this.AcceptButton = this.btOk;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.btAbort;
			this.ClientSize = new System.Drawing.Size(632, 453);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.panel1);
			this.Controls.Add(this.btAbort);
			this.Controls.Add(this.btOk);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.Name = "OptionForm";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "SmartTools.Optionen";
			this.Load += new System.EventHandler(this.OptionForm_Load);
			this.panel1.ResumeLayout(false);
			this.groupBox6.ResumeLayout(false);
			this.groupBox6.PerformLayout();
			this.groupBox5.ResumeLayout(false);
			this.groupBox5.PerformLayout();
			this.groupBox2.ResumeLayout(false);
			this.groupBox4.ResumeLayout(false);
			this.groupBox4.PerformLayout();
			this.groupBox3.ResumeLayout(false);
			this.groupBox3.PerformLayout();
			this.groupBox1.ResumeLayout(false);
			this.groupBox1.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		private System.Windows.Forms.Button btOk;
		private System.Windows.Forms.Button btAbort;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.GroupBox groupBox2;
		private System.Windows.Forms.GroupBox groupBox3;
		private System.Windows.Forms.RadioButton rbAutoStart1;
		private System.Windows.Forms.RadioButton rbAutoStart2;
		private System.Windows.Forms.RadioButton rbAutoStart3;
		private System.Windows.Forms.GroupBox groupBox4;
		private System.Windows.Forms.CheckBox chkStartInTray;
		private System.Windows.Forms.CheckBox chkTray;
		private System.Windows.Forms.GroupBox groupBox5;
		private System.Windows.Forms.CheckBox chkNotifyToolTip;
		private System.Windows.Forms.Button btMoveUp;
		private System.Windows.Forms.Button btMoveDown;
		private System.Windows.Forms.CheckBox chkDocking;
		private System.Windows.Forms.TextBox txtMagnetRange;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.GroupBox groupBox6;
		private System.Windows.Forms.RadioButton rbLower;
		private System.Windows.Forms.RadioButton rbNormal;
		private System.Windows.Forms.RadioButton rbHigher;
		private System.Windows.Forms.CheckBox chkUpdateCheck;
	}
}
