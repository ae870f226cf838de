/*
 * Keeps a list of backup file paths, stored as XML through the Configuration base with one Path
 * element per entry. Load drops entries whose files no longer exist, and Add and AddRange merge
 * new paths, removing duplicates that differ only in case and keeping the first occurrence.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Serialization;
using Zenvitor.Infrastructure.Configuration;
using Zenvitor.Infrastructure.Extension;

namespace RenraRix.Data.ConfigFile
{
    [ConfigurationPatternAttribute(Pattern.XmlSerialize)]
    public class XBackups : Configuration
    {
        [XmlElement("Path")]
        public string[] PathList { get; set; }

        public XBackups() : base(Global.BackupsFile)
        {
        }

        public override void Load()
        {
            base.Load();
            // A missing list becomes an empty array.
            PathList = PathList == null ? new string[] { } : PathList.Where(File.Exists).ToArray();
        }

        public void Add(string path)
        {
            PathList = PathList.AddTail(path).Distinct(System.StringComparer.OrdinalIgnoreCase).ToArray();
        }

        public void AddRange(IEnumerable<string> path)
        {
            PathList = PathList.Concat(path).Distinct(System.StringComparer.OrdinalIgnoreCase).ToArray();
        }
    }
}
