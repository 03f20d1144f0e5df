using System;
using System.IO;
using Microsoft.Win32;

namespace Welmeren
{
    /// <summary>Path and program helpers.</summary>
    public static class Tools
    {
        /// <summary>The program's folder, ending in a separator.</summary>
        public static string GetExecutingPath()
        {
            return toPath(AppDomain.CurrentDomain.BaseDirectory);
        }

        public static string FilenameOf(string p_Path)
        {
            return Path.GetFileName(p_Path);
        }

        /// <summary>The folder name ending in a separator.</summary>
        public static string toPath(string p_Folder)
        {
            return p_Folder.EndsWith(Path.DirectorySeparatorChar.ToString()) ? p_Folder : p_Folder + Path.DirectorySeparatorChar;
        }

        /// <summary>
        /// The program registered for http URLs (HKEY_CLASSES_ROOT\http\shell\open\command), without
        /// its arguments; "" where none is registered.
        /// </summary>
        public static string GetBrowserPath()
        {
            using (RegistryKey key = Registry.ClassesRoot.OpenSubKey(@"http\shell\open\command"))
            {
                string command = key == null ? null : key.GetValue("") as string;
                if (string.IsNullOrEmpty(command))
                    return "";
                command = command.Trim();
                if (command.StartsWith("\""))
                    return command.Substring(1, command.IndexOf('"', 1) - 1);
                int exe = command.IndexOf(".exe ", StringComparison.OrdinalIgnoreCase);
                return exe >= 0 ? command.Substring(0, exe + 4) : command.Split(' ')[0];
            }
        }
    }
}
