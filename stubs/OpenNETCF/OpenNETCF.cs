// Stand-in for the OpenNETCF Smart Device Framework (not available here): only the members that
// SmartTools and HIconToIcon call. Window and GDI calls go to coredll as on the device (here the
// libcoredll.so stand-in); processes and program starts use this machine's; battery, memory, object
// store and storage cards are read from the device-state file (DeviceState.Path).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;

namespace OpenNETCF
{
    /// <summary>The device-state text file: "Name=value" lines; "Card=name;total MB;free MB" once a card.</summary>
    public static class DeviceState
    {
        /// <summary>DEVICE_STATE, or device-state.txt beside this library.</summary>
        public static string Path
        {
            get
            {
                string p = System.Environment.GetEnvironmentVariable("DEVICE_STATE");
                return string.IsNullOrEmpty(p) ? System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "device-state.txt") : p;
            }
        }

        internal static IEnumerable<KeyValuePair<string, string>> Lines()
        {
            foreach (string line in File.ReadAllLines(Path))
            {
                int i = line.IndexOf('=');
                if (i > 0 && !line.StartsWith("#"))
                    yield return new KeyValuePair<string, string>(line.Substring(0, i).Trim(), line.Substring(i + 1).Trim());
            }
        }

        internal static double Number(string name)
        {
            foreach (var kv in Lines())
                if (string.Equals(kv.Key, name, StringComparison.OrdinalIgnoreCase))
                    return double.Parse(kv.Value, CultureInfo.InvariantCulture);
            throw new Win32.WinAPIException("no " + name + " in " + Path);
        }

        internal const long MB = 1024 * 1024;
    }

    public static class Environment
    {
        public enum SpecialFolder { Startup }

        /// <summary>The device's folders: with MONO_IOMAP=all "\Windows\StartUp" is /Windows/StartUp here.</summary>
        public static string GetFolderPath(SpecialFolder folder)
        {
            // The folder argument is ignored and this fixed path is always returned, whereas the
            // library asks the device for the special folder.
            return @"\Windows\StartUp";
        }
    }
}

namespace OpenNETCF.Diagnostics
{
    public static class Process
    {
        public static System.Diagnostics.Process Start(string fileName, string arguments)
        {
            return System.Diagnostics.Process.Start(fileName, arguments);
        }
    }
}

namespace OpenNETCF.ToolHelp
{
    /// <summary>A snapshot of a process, as ToolHelp takes it: name and id as they were then.</summary>
    public class Process
    {
        public string ProcessName { get; private set; }

        /// <summary>The process id, as the device's process handle.</summary>
        public IntPtr Handle { get; private set; }

        public static Process[] GetProcesses()
        {
            var list = new List<Process>();
            foreach (var p in System.Diagnostics.Process.GetProcesses())
                try
                {
                    list.Add(new Process { ProcessName = p.ProcessName, Handle = new IntPtr(p.Id) });
                }
                catch (InvalidOperationException)
                {
                    // it ended while the snapshot was taken
                }
            return list.ToArray();
        }

        public void Kill()
        {
            System.Diagnostics.Process.GetProcessById(Handle.ToInt32()).Kill();
        }
    }
}

namespace OpenNETCF.IO
{
    public class ObjectStoreInformation
    {
        public int StoreSize { get; private set; }
        public int FreeSize { get; private set; }

        public static ObjectStoreInformation GetStoreInformation()
        {
            return new ObjectStoreInformation
            {
                StoreSize = (int)(DeviceState.Number("ObjectStoreMB") * DeviceState.MB),
                FreeSize = (int)(DeviceState.Number("ObjectStoreFreeMB") * DeviceState.MB)
            };
        }
    }

    public class DiskFreeSpace
    {
        public long TotalBytes { get; internal set; }
        public long TotalFreeBytes { get; internal set; }
    }

    public static class StorageCard
    {
        static IEnumerable<string[]> Cards()
        {
            return DeviceState.Lines().Where(kv => string.Equals(kv.Key, "Card", StringComparison.OrdinalIgnoreCase))
                .Select(kv => kv.Value.Split(';').Select(s => s.Trim()).ToArray());
        }

        public static string[] GetStorageCardNames()
        {
            return Cards().Select(c => c[0]).ToArray();
        }

        public static DiskFreeSpace GetDiskFreeSpace(string name)
        {
            foreach (string[] c in Cards())
                if (c[0] == name)
                    return new DiskFreeSpace
                    {
                        TotalBytes = (long)(double.Parse(c[1], CultureInfo.InvariantCulture) * DeviceState.MB),
                        TotalFreeBytes = (long)(double.Parse(c[2], CultureInfo.InvariantCulture) * DeviceState.MB)
                    };
            throw new Win32.WinAPIException("no storage card " + name);
        }
    }
}

namespace OpenNETCF.Win32
{
    public class WinAPIException : Exception
    {
        public WinAPIException(string message) : base(message) { }
    }

    public class Core
    {
        public enum ACLineStatus : byte { Offline = 0, Online = 1, Unknown = 255 }

        public class SystemPowerStatus
        {
            public ACLineStatus ACLineStatus;
            public byte BatteryLifePercent;
            public byte BackupBatteryLifePercent;
        }

        public class MemoryStatus
        {
            public int TotalPhysical;
            public int AvailablePhysical;
        }

        /// <summary>
        /// The update argument is ignored, unlike the library, which passes it to the device's
        /// GetSystemPowerStatusEx; ACLine gives only Online or Offline, never Unknown.
        /// </summary>
        public static SystemPowerStatus GetSystemPowerStatusEx(bool update)
        {
            return new SystemPowerStatus
            {
                BatteryLifePercent = (byte)DeviceState.Number("MainBattery"),
                BackupBatteryLifePercent = (byte)DeviceState.Number("BackupBattery"),
                ACLineStatus = DeviceState.Number("ACLine") != 0 ? ACLineStatus.Online : ACLineStatus.Offline
            };
        }

        public static MemoryStatus GlobalMemoryStatus()
        {
            return new MemoryStatus
            {
                TotalPhysical = (int)(DeviceState.Number("MemoryMB") * DeviceState.MB),
                AvailablePhysical = (int)(DeviceState.Number("MemoryFreeMB") * DeviceState.MB)
            };
        }

        [DllImport("coredll")]
        public static extern IntPtr GetDC(IntPtr hWnd);

        [DllImport("coredll")]
        public static extern IntPtr SelectObject(IntPtr hdc, IntPtr hgdiobj);
    }

    public static class Win32Window
    {
        public enum GetWindowParam { GW_HWNDFIRST = 0, GW_HWNDLAST = 1, GW_HWNDNEXT = 2, GW_HWNDPREV = 3, GW_OWNER = 4, GW_CHILD = 5 }

        public enum SetWindowPosZOrder { HWND_TOP = 0, HWND_BOTTOM = 1, HWND_TOPMOST = -1, HWND_NOTOPMOST = -2 }

        [Flags]
        public enum SetWindowPosFlags { SWP_NOSIZE = 0x1, SWP_NOMOVE = 0x2, SWP_NOZORDER = 0x4, SWP_SHOWWINDOW = 0x40 }

        [Flags]
        public enum WindowStyle { WS_BORDER = 0x00800000, WS_CAPTION = 0x00C00000 }

        [DllImport("coredll")]
        public static extern IntPtr GetWindow(IntPtr hWnd, GetWindowParam uCmd);

        [DllImport("coredll")]
        public static extern IntPtr GetFocus();

        [DllImport("coredll")]
        public static extern bool SetForegroundWindow(IntPtr hWnd);

        [DllImport("coredll")]
        public static extern bool SetWindowPos(IntPtr hWnd, SetWindowPosZOrder pos, int x, int y, int cx, int cy, SetWindowPosFlags flags);

        [DllImport("coredll")]
        static extern int SetWindowLong(IntPtr hWnd, int index, int value);

        public static void SetWindowStyle(IntPtr hWnd, WindowStyle style)
        {
            SetWindowLong(hWnd, -16, (int)style); // GWL_STYLE
        }
    }
}
