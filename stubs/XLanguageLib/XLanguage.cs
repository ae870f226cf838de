// Small working replacement of the language library: every lang/*.xml file of the program is a
// language, <Language LangName="English"><Item Key="...">text</Item></Language>, named by its file
// name; the current language is kept in language.txt of the data folder.
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace XLanguageLib
{
    public interface IXLanguage
    {
        void Init(string productName, string dataDir);
        void ParseLanguage(string langDir);
        object GetAllLanguage();
        string GetCurrentLanguage();
        void ChangeCurrentLanguage(string language);
        string GetLanguageValue(string key);
        string GetLanguageAttribute(string language, string attribute);
    }

    public class XLanguageClass : IXLanguage
    {
        private readonly Dictionary<string, XElement> _languages = new Dictionary<string, XElement>();
        private string _currentFile;
        private string _current = "English";

        public void Init(string productName, string dataDir)
        {
            Directory.CreateDirectory(dataDir);
            _currentFile = Path.Combine(dataDir, "language.txt");
            if (File.Exists(_currentFile))
            {
                _current = File.ReadAllText(_currentFile).Trim();
            }
        }

        public void ParseLanguage(string langDir)
        {
            _languages.Clear();
            if (!Directory.Exists(langDir))
            {
                return;
            }
            foreach (var file in Directory.GetFiles(langDir, "*.xml").OrderBy(f => f))
            {
                _languages[Path.GetFileNameWithoutExtension(file)] = XElement.Load(file);
            }
        }

        public object GetAllLanguage()
        {
            return _languages.Keys.ToArray();
        }

        public string GetCurrentLanguage()
        {
            return _current;
        }

        /// <summary>
        /// An unknown language is refused and the current one stays.
        /// </summary>
        public void ChangeCurrentLanguage(string language)
        {
            if (!_languages.ContainsKey(language))
            {
                return;
            }
            _current = language;
            if (_currentFile != null)
            {
                File.WriteAllText(_currentFile, language);
            }
        }

        /// <summary>
        /// The text of the key in the current language, or null.
        /// </summary>
        public string GetLanguageValue(string key)
        {
            XElement root;
            if (!_languages.TryGetValue(_current, out root))
            {
                return null;
            }
            var item = root.Elements("Item").FirstOrDefault(e => (string)e.Attribute("Key") == key);
            return item == null ? null : item.Value;
        }

        public string GetLanguageAttribute(string language, string attribute)
        {
            XElement root;
            return _languages.TryGetValue(language, out root) ? (string)root.Attribute(attribute) : null;
        }
    }
}
