/*
 * Custom control that draws its current icon at the top-left corner, and draws nothing while no
 * icon is set.
 */
using System.Windows.Forms;
using System.Drawing;

namespace HIconToIcon
{
	public class IconView : System.Windows.Forms.Control
	{
		private System.Drawing.Icon m_Icon;

		public System.Drawing.Icon Icon
		{
			get
			{
				return m_Icon;
			}
			set
			{
				m_Icon = value;
				// Repaints at once so the new icon, or its removal, shows.
				this.Invalidate();
			}
		}

		public IconView()
		{
			InitializeComponent();
		}

		private void InitializeComponent()
		{
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			if(m_Icon != null)
			{
				e.Graphics.DrawIcon(m_Icon, 0, 0);
			}
		}
	}
}
