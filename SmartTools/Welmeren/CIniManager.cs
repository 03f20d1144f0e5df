using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Welmeren
{
    /// <summary>
    /// An INI file of sections with integer elements. Elements keep their defaults until the file
    /// gives a value; keys the file holds beyond them are added in the file's order.
    /// </summary>
    public class CIniManager
    {
        readonly string _FileName;
        readonly List<CSection> _Sections = new List<CSection>();

        /// <summary>A relative file name lies in the program's folder.</summary>
        public CIniManager(string p_FileName)
        {
            _FileName = Path.IsPathRooted(p_FileName) ? p_FileName : Tools.GetExecutingPath() + p_FileName;
        }

        /// <summary>Adds the section, or puts it in place of the one of the same name.</summary>
        public void AddSection(CSection p_Section)
        {
            int i = _Sections.FindIndex(s => s.Name == p_Section.Name);
            if (i >= 0)
                _Sections[i] = p_Section;
            else
                _Sections.Add(p_Section);
        }

        public CSection this[string p_Name]
        {
            get { return _Sections.First(s => s.Name == p_Name); }
        }

        /// <summary>False when there is no file (all defaults stand).</summary>
        public bool ReadIni()
        {
            if (!File.Exists(_FileName))
                return false;
            CSection section = null;
            foreach (string raw in File.ReadAllLines(_FileName))
            {
                string line = raw.Trim();
                int eq = line.IndexOf('=');
                int value;
                if (line.StartsWith("[") && line.EndsWith("]"))
                    section = _Sections.FirstOrDefault(s => s.Name == line.Substring(1, line.Length - 2));
                else if (section != null && eq > 0 && int.TryParse(line.Substring(eq + 1).Trim(), out value))
                {
                    string name = line.Substring(0, eq).Trim();
                    if (section.Exists(name))
                        section[name].IntValue = value;
                    else
                        section.AddElement(name, value);
                }
            }
            return true;
        }

        public bool WriteIni()
        {
            try
            {
                File.WriteAllLines(_FileName, _Sections.SelectMany(s =>
                    new[] { "[" + s.Name + "]" }.Concat(s.Elements.Select(e => e.Name + "=" + e.IntValue))));
                return true;
            }
            catch (IOException)
            {
                return false;
            }
        }

        public class CElement
        {
            public string Name { get; private set; }
            public int IntValue { get; set; }

            public CElement(string p_Name, int p_Value)
            {
                Name = p_Name;
                IntValue = p_Value;
            }
        }

        public class CSection
        {
            readonly List<CElement> _Elements = new List<CElement>();

            public string Name { get; private set; }

            public CSection(string p_Name)
            {
                Name = p_Name;
            }

            /// <summary>The elements in the order they were added.</summary>
            public IEnumerable<CElement> Elements { get { return _Elements; } }

            public void AddElement(string p_Name, int p_Default)
            {
                _Elements.Add(new CElement(p_Name, p_Default));
            }

            public CElement this[string p_Name]
            {
                get { return _Elements.First(e => e.Name == p_Name); }
            }

            public bool Exists(string p_Name)
            {
                return _Elements.Any(e => e.Name == p_Name);
            }
        }
    }
}
