namespace SmartTools
{
	using System;
	using System.Reflection;
	using System.Windows.Forms;
	
	/// <summary>
	/// Holds one plugin's loaded class instance, its tab page and the reflected entry points the
	/// host invokes.
	/// </summary>
	public class CPluginInfo
	{
		private string _PluginName;
		private TabPage _PluginTab;
		/// <summary>
		/// Found marks plugins that exist. Active is the user's choice to load the plugin, set from
		/// the options dialog.
		/// </summary>
		private Boolean _Found;
		private Boolean _Active;
		
		/// <summary>
		/// The plugin instance that the MethodInfo entries below are invoked on.
		/// </summary>
		private Object _ClassObject;
		private MethodInfo _MethodAdd;
		private MethodInfo _MethodInit;
		private MethodInfo _MethodLoad;
		private MethodInfo _MethodSave;
		private MethodInfo _MethodUpdateCheck;
		private MethodInfo _MethodOptions;
		private MethodInfo _MethodShowAboutBox;
		private MethodInfo _MethodCleanup;

		/// <summary>
		/// Name of Plugin Class.
		/// </summary>
		public string Name
		{
			get { return (_PluginName); }
			set { _PluginName = value; }
		}

		/// <summary>
		/// Tab page of the plugin.
		/// </summary>
		public TabPage PluginTab
		{
			get { return (_PluginTab); }
			set { _PluginTab = value; }
		}
		
		/// <summary>
		/// Flag for Plugins that exist
		/// </summary>
		public bool Found
		{
			get { return (_Found); }
			set { _Found = value; }
		}

		public bool Active
		{
			get { return (_Active); }
			set { _Active = value; }
		}


		/// <summary>
		/// Main Class.
		/// </summary>
		public Object ClassObject
		{
			get { return (_ClassObject); }
			set { _ClassObject = value; }
		}

		/// <summary>
		/// MethodData for Plugin Add().
		/// </summary>
		public MethodInfo MethodAdd
		{
			get { return (_MethodAdd); }
			set { _MethodAdd = value; }
		}
		/// <summary>
		/// MethodData for Plugin Init().
		/// </summary>
		public MethodInfo MethodInit
		{
			get { return (_MethodInit); }
			set { _MethodInit = value; }
		}
		/// <summary>
		/// MethodData for Plugin Load().
		/// </summary>
		public MethodInfo MethodLoad
		{
			get { return (_MethodLoad); }
			set { _MethodLoad = value; }
		}
		/// <summary>
		/// MethodData for Plugin Save().
		/// </summary>
		public MethodInfo MethodSave
		{
			get { return (_MethodSave); }
			set { _MethodSave = value; }
		}
		/// <summary>
		/// MethodData for Plugin UpdateCheck().
		/// </summary>
		public MethodInfo MethodUpdateCheck
		{
			get { return (_MethodUpdateCheck); }
			set { _MethodUpdateCheck = value; }
		}
		/// <summary>
		/// MethodData for Plugin Options().
		/// </summary>
		public MethodInfo MethodOptions
		{
			get { return (_MethodOptions); }
			set { _MethodOptions = value; }
		}
		/// <summary>
		/// MethodData for Plugin ShowAboutBox().
		/// </summary>
		public MethodInfo MethodShowAboutBox
		{
			get { return (_MethodShowAboutBox); }
			set { _MethodShowAboutBox = value; }
		}
		/// <summary>
		/// MethodData for Plugin Cleanup().
		/// </summary>
		public MethodInfo MethodCleanup
		{
			get { return (_MethodCleanup); }
			set { _MethodCleanup = value; }
		}
		
		/// <summary>
		/// CheckedListBox shows items through ToString, so the plugin name is what appears in the
		/// options list. A null Name shows an empty entry.
		/// </summary>
		public override string ToString()
		{
			return Name;
		}

	}
}
