// Stand-in for the host's plugins (none come with it): two small plugin classes. Each call leaves a
// trace: a line in Plugins/<class>.log, the tab's label, a message box for Options and ShowAboutBox.
using System;
using System.IO;
using System.Windows.Forms;

namespace SamplePlugins
{
    static class Trace
    {
        public static void Write(object plugin, string call)
        {
            File.AppendAllText(Path.Combine(Path.GetDirectoryName(typeof(Trace).Assembly.Location), plugin.GetType().Name + ".log"), call + Environment.NewLine);
        }
    }

    /// <summary>A plugin with every method the host calls.</summary>
    public class Notes
    {
        readonly Label _label = new Label { Dock = DockStyle.Fill };

        public void Add(TabPage page) { page.Controls.Add(_label); _label.Text = "Notes: added"; Trace.Write(this, "Add " + page.Name); }
        public void Init() { _label.Text += ", initialised"; Trace.Write(this, "Init"); }
        public void Load() { _label.Text += ", loaded"; Trace.Write(this, "Load"); }
        public void Save() { Trace.Write(this, "Save"); }
        public void UpdateCheck() { _label.Text += ", update checked"; Trace.Write(this, "UpdateCheck"); }
        public void Options() { Trace.Write(this, "Options"); MessageBox.Show("Notes options"); }
        public void ShowAboutBox() { Trace.Write(this, "ShowAboutBox"); MessageBox.Show("About Notes"); }
        public void Cleanup() { Trace.Write(this, "Cleanup"); }
    }

    /// <summary>A plugin with only some of them: the host skips the others.</summary>
    public class Clock
    {
        public void Add(TabPage page) { page.Controls.Add(new Label { Dock = DockStyle.Fill, Text = "Clock: " + DateTime.Now }); Trace.Write(this, "Add " + page.Name); }
        public void Save() { Trace.Write(this, "Save"); }
        public void ShowAboutBox() { Trace.Write(this, "ShowAboutBox"); MessageBox.Show("About Clock"); }
    }
}
