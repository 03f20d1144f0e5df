// Stand-in for MHCF.Utils.NotifyIcon (the device's tray icon library, not available here), over
// Windows Forms' NotifyIcon. res.dll's art is missing: the icon is blank and its text is the icon id.
using System;
using System.Drawing;

namespace MHCF.Utils
{
    public class NotifyIcon
    {
        readonly System.Windows.Forms.NotifyIcon _icon = new System.Windows.Forms.NotifyIcon();

        public event EventHandler Click;

        public NotifyIcon()
        {
            _icon.Click += (s, e) => Click?.Invoke(this, e);
        }

        public void AddIconFromLibrary(string library, string id)
        {
            using (var blank = new Bitmap(16, 16))
                _icon.Icon = Icon.FromHandle(blank.GetHicon());
            _icon.Text = id;
            _icon.Visible = true;
        }

        public void ModifyIconFromLibrary(string library, string id)
        {
            _icon.Text = id;
        }

        public void RemoveIcon()
        {
            _icon.Visible = false;
        }
    }
}
