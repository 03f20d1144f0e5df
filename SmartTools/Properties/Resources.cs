/*
 * Loads the program's embedded resources by name through one shared ResourceManager; the Welmeren
 * property fetches and casts the bitmap again on each read.
 */
using System.Drawing;
using System.Resources;

namespace SmartTools.Properties
{
    /// <summary>The program's resources (Properties/Resources.resx).</summary>
    internal static class Resources
    {
        static readonly ResourceManager _Manager = new ResourceManager("SmartTools.Properties.Resources", typeof(Resources).Assembly);

        internal static Bitmap Welmeren
        {
            get { return (Bitmap)_Manager.GetObject("Welmeren"); }
        }
    }
}
