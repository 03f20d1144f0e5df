/*
 * Modal settings dialog that works directly on the shared CMainFunctions.Config.General object and
 * on the caller's PluginList. On Load it copies each stored setting into its control and fills the
 * checked list with the plugins. The user can reorder plugins with the UP/DN buttons and tick
 * which ones are active. OK validates the magnet range, writes every control back into the config
 * and rebuilds PluginList in the displayed order. Abort writes nothing.
 */
namespace SmartTools
{
	using System;
	using System.Diagnostics;
	using System.Windows.Forms;
	using System.Collections.Generic;
	
	public partial class OptionForm : Form
	{
		/// <summary>
		/// The caller must assign this before the form loads, because Load enumerates it; after OK
		/// it holds the same objects in the user's order.
		/// </summary>
		public List<CPluginInfo> PluginList;
		private CheckedListBox lstPlugins;
		private ToolTip TT;
		
		public OptionForm()
		{
			InitializeComponent();
			TT = new ToolTip();
			TT.SetToolTip(chkNotifyToolTip, "Diese Einstellung wird von allen Plugins übermommen");
		}
		
		/// <summary>
		/// An AutoStart value other than 0, 1 or 2 selects no radio here, so the designer default
		/// rbAutoStart1 stays checked.
		/// </summary>
		void OptionForm_Load(object sender, EventArgs e)
		{
			// Einstellungen laden
			if (CMainFunctions.Config.General.AutoStart == 0) {
				rbAutoStart1.Checked = true;
			} else if (CMainFunctions.Config.General.AutoStart == 1) {
				rbAutoStart2.Checked = true;
			} else if (CMainFunctions.Config.General.AutoStart == 2) {
				rbAutoStart3.Checked = true;
			}
			chkStartInTray.Checked = (CMainFunctions.Config.General.WindowState == 1);
			chkTray.Checked = (CMainFunctions.Config.General.Tray == 1);
			chkNotifyToolTip.Checked = CMainFunctions.Config.General.NotifyToolTip == 1;
			chkDocking.Checked = CMainFunctions.Config.General.EnableMagnet == 1;
			txtMagnetRange.Text = CMainFunctions.Config.General.MagnetRange.ToString();
			chkUpdateCheck.Checked = CMainFunctions.Config.General.UpdateCheck == 1;
			
			// The stored priority is a ProcessPriorityClass value. Any stored value
			// other than these two leaves the designer default, Normal, checked.
			if (CMainFunctions.Config.General.Priority == (int)ProcessPriorityClass.AboveNormal)
			{
				rbHigher.Checked = true;
			}
			if (CMainFunctions.Config.General.Priority == (int)ProcessPriorityClass.BelowNormal)
			{
				rbLower.Checked = true;
			}
			
			
			// Plugin Liste
			foreach (CPluginInfo pi in PluginList)
			{
				// The items are the CPluginInfo objects themselves. The list shows each one
				// through ToString, which returns Name, and takes its initial tick from Active.
				lstPlugins.Items.Add(pi, pi.Active);
			}
			
			ToolTip Act = new ToolTip();
			Act.InitialDelay = 500;
			Act.ShowAlways = true;
			Act.SetToolTip(chkStartInTray, "Das Programm im Tray minimiert starten");
			Act.SetToolTip(chkTray, "Statt zu beenden ins Tray minimieren");
			Act.SetToolTip(txtMagnetRange, "5 - 100");
		}
		
		void btMoveUp_Click(object sender, EventArgs e)
		{
			if (lstPlugins.SelectedIndex > 0)
			{
				SwapListItems(lstPlugins.SelectedIndex, lstPlugins.SelectedIndex - 1);
			}
		}
		void btMoveDown_Click(object sender, EventArgs e)
		{
			// SelectedIndex is -1 when nothing is selected, and the last item cannot move further
			// down.
			if (lstPlugins.SelectedIndex >= 0 && lstPlugins.SelectedIndex < lstPlugins.Items.Count - 1)
			{
				SwapListItems(lstPlugins.SelectedIndex, lstPlugins.SelectedIndex + 1);
			}
		}
		
		void txtMagnetRange_KeyPress(object sender, KeyPressEventArgs e)
		{
			// Digits and control keys such as Backspace pass; '-' counts as punctuation, so a
			// negative number cannot be typed.
			if (char.IsLetter(e.KeyChar) || char.IsPunctuation(e.KeyChar) || char.IsSymbol(e.KeyChar) || char.IsWhiteSpace(e.KeyChar))
			{
				e.KeyChar = '\0';
			}
		}
		
		/// <summary>
		/// Empty text, text that is no number, or a value outside 5..100, reverts to the stored MagnetRange. A bad entry is
		/// never kept once the box loses focus.
		/// </summary>
		void txtMagnetRange_Leave(object sender, EventArgs e)
		{
			if ((txtMagnetRange.Text == "" || !int.TryParse(txtMagnetRange.Text, out int range) || range < 5 || range > 100))
			{
				txtMagnetRange.Text = CMainFunctions.Config.General.MagnetRange.ToString();
			}
		}
		
		void btOk_Click(object sender, EventArgs e)
		{
			// Config aufbauen
			txtMagnetRange_Leave(txtMagnetRange, EventArgs.Empty); // Enter (AcceptButton) does not leave the box
			if (rbAutoStart1.Checked == true) {
				CMainFunctions.Config.General.AutoStart = 0;
			}
			if (rbAutoStart2.Checked == true) {
				CMainFunctions.Config.General.AutoStart = 1;
			}
			if (rbAutoStart3.Checked == true) {
				CMainFunctions.Config.General.AutoStart = 2;
			}
			CMainFunctions.Config.General.WindowState = (chkStartInTray.Checked) ? 1 : 0;
			CMainFunctions.Config.General.Tray = chkTray.Checked ? 1 : 0;
			CMainFunctions.Config.General.NotifyToolTip = chkNotifyToolTip.Checked ? 1 : 0;
			CMainFunctions.Config.General.EnableMagnet = chkDocking.Checked ? 1 : 0;
			// After the Leave call above, the text is either a value in 5..100 or the stored
			// range, so this parse gets a plain number.
			CMainFunctions.Config.General.MagnetRange = Int32.Parse(txtMagnetRange.Text);
			CMainFunctions.Config.General.UpdateCheck = chkUpdateCheck.Checked ? 1 : 0;
			if (rbHigher.Checked == true) CMainFunctions.Config.General.Priority = (int)ProcessPriorityClass.AboveNormal;
			if (rbNormal.Checked == true) CMainFunctions.Config.General.Priority = (int)ProcessPriorityClass.Normal;
			if (rbLower.Checked == true) CMainFunctions.Config.General.Priority = (int)ProcessPriorityClass.BelowNormal;
			
			// Plugins
			PluginList.Clear();
			// The Active flag is set on the caller's own objects. Example: with [A, B, C],
			// selecting C and pressing UP once leaves PluginList as [A, C, B].
			for (int i = 0; i < lstPlugins.Items.Count; i++)
			{
				((CPluginInfo)lstPlugins.Items[i]).Active = lstPlugins.GetItemChecked(i);
				PluginList.Add(((CPluginInfo)lstPlugins.Items[i]));
			}
			DialogResult = DialogResult.OK;
			Close();
		}
		
		void btAbort_Click(object sender, EventArgs e)
		{
			DialogResult = DialogResult.Abort;
			Close();
		}
		#region MISC
		/// <summary>
		/// Both check states are read before the items are replaced and written back afterwards, so
		/// each tick moves with its plugin. Selecting p_to lets repeated clicks keep moving the
		/// same entry.
		/// </summary>
		void SwapListItems(int p_from, int p_to)
		{
			object from = lstPlugins.Items[p_from];
			object to = lstPlugins.Items[p_to];
			
			bool checked_from = lstPlugins.GetItemChecked(p_from);
			bool checked_to = lstPlugins.GetItemChecked(p_to);
			
			lstPlugins.Items[p_to] = from;
			lstPlugins.Items[p_from] = to;
			
			lstPlugins.SetItemChecked(p_to, checked_from);
			lstPlugins.SetItemChecked(p_from, checked_to);
			
			lstPlugins.SelectedIndex = p_to;
		}
		#endregion
	}
}
