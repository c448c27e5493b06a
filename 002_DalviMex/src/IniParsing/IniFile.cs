using System.Collections.Generic;
using IniParser;
using IniParser.Model;

namespace IniParsing
{
    /// <summary>
    /// An INI file held in memory: sections of keys with values. Reading and writing are handed on
    /// to the IniParser package.
    /// </summary>
    public class IniFile
    {
        private IniData m_data = new IniData();

        public void Load(string sFileName)
        {
            m_data = new FileIniDataParser().ReadFile(sFileName);
        }

        public void Save(string sFileName)
        {
            new FileIniDataParser().WriteFile(sFileName, m_data);
        }

        public List<IniSection> GetSections()
        {
            List<IniSection> sections = new List<IniSection>();
            foreach (SectionData section in m_data.Sections) sections.Add(new IniSection(section));
            return sections;
        }

        /// <summary>
        /// The value of the key in the section, or null when the section or the key is missing.
        /// </summary>
        public string GetKeyValue(string sSection, string sKey)
        {
            KeyDataCollection keys = m_data.Sections[sSection];
            return keys == null ? null : keys[sKey];
        }

        /// <summary>
        /// The section of that name, added when it is missing.
        /// </summary>
        public IniSection Section(string sSection)
        {
            if (!m_data.Sections.ContainsSection(sSection)) m_data.Sections.AddSection(sSection);
            return new IniSection(m_data.Sections.GetSectionData(sSection));
        }

        public class IniSection
        {
            private readonly SectionData m_section;

            internal IniSection(SectionData section) { m_section = section; }

            public string GetName() { return m_section.SectionName; }

            /// <summary>
            /// The key of that name, added when it is missing.
            /// </summary>
            public IniKey Key(string sKey)
            {
                if (!m_section.Keys.ContainsKey(sKey)) m_section.Keys.AddKey(sKey);
                return new IniKey(m_section.Keys.GetKeyData(sKey));
            }
        }

        public class IniKey
        {
            private readonly KeyData m_key;

            internal IniKey(KeyData key) { m_key = key; }

            public void Value(string sValue) { m_key.Value = sValue; }
        }
    }
}
