using System;
using System.Collections.Generic;
using System.IO;

namespace BeldaZoTree
{
    /// <summary>
    /// A plain INI file: [section] lines followed by key=value lines.
    /// </summary>
    public class IniFile
    {
        List<IniSection> sections = new List<IniSection>();

        public void Load(string sFileName)
        {
            sections.Clear();
            IniSection current = null;
            foreach (string rawLine in File.ReadAllLines(sFileName))
            {
                string line = rawLine.Trim();
                if (line.Length == 0 || line.StartsWith(";"))
                {
                    continue;
                }
                if (line.StartsWith("[") && line.EndsWith("]"))
                {
                    current = AddSection(line.Substring(1, line.Length - 2).Trim());
                }
                else if (current != null)
                {
                    int nEq = line.IndexOf('=');
                    string sKey = nEq < 0 ? line : line.Substring(0, nEq).Trim();
                    current.AddKey(sKey).Value = nEq < 0 ? "" : line.Substring(nEq + 1).Trim();
                }
            }
        }

        public void Save(string sFileName)
        {
            using (StreamWriter sw = new StreamWriter(sFileName, false))
            {
                foreach (IniSection sect in sections)
                {
                    sw.WriteLine("[" + sect.Name + "]");
                    foreach (IniSection.IniKey key in sect.Keys)
                    {
                        sw.WriteLine(key.Name + "=" + key.Value);
                    }
                    sw.WriteLine();
                }
            }
        }

        /// <summary>
        /// Returns the section of that name, adding it when there is none.
        /// </summary>
        public IniSection AddSection(string sSection)
        {
            IniSection sect = GetSection(sSection);
            if (sect == null)
            {
                sect = new IniSection(sSection);
                sections.Add(sect);
            }
            return sect;
        }

        public IniSection GetSection(string sSection)
        {
            return sections.Find(s => string.Equals(s.Name, sSection, StringComparison.OrdinalIgnoreCase));
        }

        public class IniSection
        {
            public string Name { get; private set; }
            public List<IniKey> Keys = new List<IniKey>();

            public IniSection(string sName)
            {
                Name = sName;
            }

            /// <summary>
            /// Returns the key of that name, adding it when there is none.
            /// </summary>
            public IniKey AddKey(string sKey)
            {
                IniKey key = GetKey(sKey);
                if (key == null)
                {
                    key = new IniKey(sKey);
                    Keys.Add(key);
                }
                return key;
            }

            public IniKey GetKey(string sKey)
            {
                return Keys.Find(k => string.Equals(k.Name, sKey, StringComparison.OrdinalIgnoreCase));
            }

            public class IniKey
            {
                public string Name { get; private set; }
                public string Value = "";

                public IniKey(string sName)
                {
                    Name = sName;
                }
            }
        }
    }
}
