/*
 * Keeps the program's settings in the static Config and runs the plugins found beside the program.
 * SearchAndActivatePlugins loads each *.dll in the Plugins folder, creates one object per
 * qualifying class, records its name in Config's Plugins section, sorts PluginList by that section
 * and marks as active those stored with 1, then shows their tabs. Save, cleanup and update check
 * go only to active plugins, while options and the about box are looked up by name among all of
 * them. On OK, ShowOptionForm writes a new Plugins section from the list's order and flags, stops
 * plugins that were turned off and rebuilds the tabs.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.Win32;

namespace SmartTools
{
    /// <summary>
    /// The host's settings (MainConfig.ini) and its plugins: the public classes of the assemblies in
    /// the Plugins folder beside the program that have any of the plugin methods (Add(TabPage),
    /// Init, Load, Save, UpdateCheck, Options, ShowAboutBox, Cleanup); a method a plugin lacks is
    /// skipped.
    /// </summary>
    internal class CMainFunctions
    {
        public const string DEFAULTSTATUS = "Bereit.";
        const string RunKey = @"Software\Microsoft\Windows\CurrentVersion\Run";
        /// <summary>
        /// GetMethod matches by name alone, so one of these with any parameters still qualifies a
        /// class, and an overloaded name makes it throw AmbiguousMatchException.
        /// </summary>
        static readonly string[] PluginMethods = { "Add", "Init", "Load", "Save", "UpdateCheck", "Options", "ShowAboutBox", "Cleanup" };

        internal static CSmartToolsIni Config = new CSmartToolsIni();
        readonly CMainForm _MainForm;
        /// <summary>
        /// After the search this follows the Plugins section's order; the option dialog is handed
        /// this same list, and ShowOptionForm reads its order and Active flags back after OK.
        /// </summary>
        internal readonly List<CPluginInfo> PluginList = new List<CPluginInfo>();

        public CMainFunctions(CMainForm p_MainForm)
        {
            _MainForm = p_MainForm;
        }

        public void LoadConfig()
        {
            Config.Load();
        }

        public void SaveConfig()
        {
            Config.Save();
        }

        public void SearchAndActivatePlugins()
        {
            // GetExecutingPath ends in a separator, so this is the Plugins folder beside the
            // program; without that folder no plugin is found, yet the tabs are still rebuilt,
            // empty.
            string folder = Welmeren.Tools.GetExecutingPath() + "Plugins";
            if (Directory.Exists(folder))
                foreach (string file in Directory.GetFiles(folder, "*.dll"))
                    foreach (Type type in Assembly.LoadFrom(file).GetExportedTypes())
                        if (type.IsClass && !type.IsAbstract && type.GetConstructor(Type.EmptyTypes) != null
                            && PluginMethods.Any(m => type.GetMethod(m) != null))
                        {
                            CPluginInfo pi = new CPluginInfo();
                            pi.Name = type.Name;
                            pi.Found = true;
                            pi.ClassObject = Activator.CreateInstance(type);
                            pi.MethodAdd = type.GetMethod("Add");
                            pi.MethodInit = type.GetMethod("Init");
                            pi.MethodLoad = type.GetMethod("Load");
                            pi.MethodSave = type.GetMethod("Save");
                            pi.MethodUpdateCheck = type.GetMethod("UpdateCheck");
                            pi.MethodOptions = type.GetMethod("Options");
                            pi.MethodShowAboutBox = type.GetMethod("ShowAboutBox");
                            pi.MethodCleanup = type.GetMethod("Cleanup");
                            PluginList.Add(pi);
                            Config.Plugins.AddModule(pi.Name);
                        }
            List<string> order = Config.Plugins.Elements.Select(e => e.Name).ToList();
            // Sorts by position in the section: with Clock listed before Notes, Clock gets index 0
            // and Notes 1, so Clock's tab comes first; a name the section lacks gets -1 and goes
            // ahead of all others.
            PluginList.Sort((a, b) => order.IndexOf(a.Name).CompareTo(order.IndexOf(b.Name)));
            foreach (CPluginInfo pi in PluginList)
                pi.Active = Config.Plugins.ValueOf(pi.Name) == 1;
            ShowPluginTabs();
        }

        /// <summary>One tab per active plugin in the list's order; a plugin without a tab yet gets one and is started.</summary>
        void ShowPluginTabs()
        {
            TabControl tabs = _MainForm.MainTab;
            // Clearing only detaches the pages: each stays in its plugin's PluginTab with its
            // controls, so putting it back does not start the plugin again.
            tabs.TabPages.Clear();
            foreach (CPluginInfo pi in PluginList.Where(p => p.Active))
            {
                // A null tab means the plugin was never shown or was stopped in ShowOptionForm;
                // the page joins the control before Add, and Init and Load follow in that order.
                if (pi.PluginTab == null)
                {
                    pi.PluginTab = new TabPage(pi.Name);
                    pi.PluginTab.Name = pi.Name;
                    tabs.TabPages.Add(pi.PluginTab);
                    Invoke(pi, pi.MethodAdd, pi.PluginTab);
                    Invoke(pi, pi.MethodInit);
                    Invoke(pi, pi.MethodLoad);
                }
                else
                    tabs.TabPages.Add(pi.PluginTab);
            }
        }

        /// <summary>
        /// A method the plugin lacks is null, and nothing is called. Parameterless methods get no
        /// arguments; only Add is passed any, so any other plugin method that takes parameters
        /// makes MethodInfo.Invoke throw. An exception thrown by the plugin comes out wrapped in
        /// TargetInvocationException.
        /// </summary>
        static void Invoke(CPluginInfo p_Plugin, MethodInfo p_Method, params object[] p_Args)
        {
            if (p_Method != null)
                p_Method.Invoke(p_Plugin.ClassObject, p_Method.GetParameters().Length == 0 ? null : p_Args);
        }

        CPluginInfo Plugin(string p_Name)
        {
            return PluginList.FirstOrDefault(p => p.Name == p_Name);
        }

        public void SavePluginConfigs()
        {
            foreach (CPluginInfo pi in PluginList.Where(p => p.Active))
                Invoke(pi, pi.MethodSave);
        }

        public void CleanUpPlugins()
        {
            foreach (CPluginInfo pi in PluginList.Where(p => p.Active))
                Invoke(pi, pi.MethodCleanup);
        }

        public void UpdateCheckPlugins()
        {
            foreach (CPluginInfo pi in PluginList.Where(p => p.Active))
                Invoke(pi, pi.MethodUpdateCheck);
        }

        public void PluginOptions(string p_Name)
        {
            CPluginInfo pi = Plugin(p_Name);
            if (pi != null)
                Invoke(pi, pi.MethodOptions);
        }

        public void ShowPluginAboutBox(string p_Name)
        {
            CPluginInfo pi = Plugin(p_Name);
            if (pi != null)
                Invoke(pi, pi.MethodShowAboutBox);
        }

        /// <summary>On OK: settings saved, tooltip and autostart applied, plugin flags and order stored, tabs rebuilt.</summary>
        public void ShowOptionForm()
        {
            OptionForm form = new OptionForm();
            form.PluginList = PluginList;
            if (form.ShowDialog(_MainForm) != DialogResult.OK)
                return;
            CNotifier.ToolTipEnabled = Config.General.NotifyToolTip == 1;
            SetAutoStart(Config.General.AutoStart);

            // A new section built from the list, so the stored order is the list's current one and
            // every plugin appears, the inactive ones disabled.
            CSectionPlugins plugins = new CSectionPlugins("Plugins");
            foreach (CPluginInfo pi in PluginList)
            {
                plugins.AddModule(pi.Name);
                if (!pi.Active)
                {
                    plugins.DisableModule(pi.Name);
                    // A page means the plugin was started: it is saved and cleaned up, and the
                    // cleared tab makes a later reactivation run Add, Init and Load again on the
                    // same object.
                    if (pi.PluginTab != null)
                    {
                        Invoke(pi, pi.MethodSave);
                        Invoke(pi, pi.MethodCleanup);
                        pi.PluginTab = null;
                    }
                }
            }
            Config.AddSection(plugins);
            SaveConfig();
            ShowPluginTabs();
        }

        /// <summary>0: no Run entry; 1: the current user's; 2: all users' (the local machine's).</summary>
        internal static void SetAutoStart(int p_AutoStart)
        {
            string command = "\"" + Application.ExecutablePath + "\" /startup";
            // Both roots are visited on each call, so choosing one removes the other's entry: 1
            // writes only the current user's value, 2 only the local machine's, and 0 or any other
            // value deletes both; DeleteValue with false does not throw when the value is absent.
            foreach (RegistryKey root in new[] { Registry.CurrentUser, Registry.LocalMachine })
                using (RegistryKey run = root.CreateSubKey(RunKey))
                {
                    if ((p_AutoStart == 1 && root == Registry.CurrentUser) || (p_AutoStart == 2 && root == Registry.LocalMachine))
                        run.SetValue("SmartTools", command);
                    else
                        run.DeleteValue("SmartTools", false);
                }
        }
    }
}
