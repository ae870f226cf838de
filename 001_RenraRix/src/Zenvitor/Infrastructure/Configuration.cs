/*
 * Stores settings objects through reflection. A class derives from Configuration and may choose
 * INI keys or XML serialization with ConfigurationPatternAttribute; each public, readable,
 * non-indexed property not marked ConfigurationIgnore is a stored value. The constructor resolves
 * the pattern and section once, Load copies values from the file into the object, Save writes
 * them, and both put a failure in Error instead of throwing.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Serialization;
using LorviVio;

namespace Zenvitor.Infrastructure.Configuration
{
    public enum Pattern
    {
        IniFile,
        XmlSerialize
    }

    /// <summary>
    /// How a configuration class is kept: as keys of an INI section (Parameter names the section)
    /// or as the XML of the whole object.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class)]
    public class ConfigurationPatternAttribute : Attribute
    {
        public ConfigurationPatternAttribute(Pattern pattern, string parameter = null)
        {
            Pattern = pattern;
            Parameter = parameter;
        }

        public Pattern Pattern { get; private set; }

        public string Parameter { get; private set; }
    }

    /// <summary>
    /// A property that is neither read nor written.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class ConfigurationIgnoreAttribute : Attribute
    {
    }

    /// <summary>
    /// A settings file bound to the public properties of the derived class. Load and Save never
    /// throw: the last failure is kept in Error.
    /// </summary>
    public abstract class Configuration
    {
        protected Configuration(string fileName)
        {
            FileName = fileName;
            // The attribute is looked up with inheritance, so a subclass of a configured class
            // keeps its pattern unless it declares its own.
            var attribute = GetType().GetCustomAttributes(typeof(ConfigurationPatternAttribute), true).OfType<ConfigurationPatternAttribute>().FirstOrDefault();
            Pattern = attribute == null ? Pattern.IniFile : attribute.Pattern;
            // Without a parameter the section is the runtime class name, e.g. a class AppConfig
            // with no attribute uses section [AppConfig].
            Parameter = attribute == null || attribute.Parameter == null ? GetType().Name : attribute.Parameter;
        }

        /// <summary>
        /// These bookkeeping properties are kept out of both the XML and the INI keys, so they are
        /// never stored as settings.
        /// </summary>
        [XmlIgnore, ConfigurationIgnore]
        public string FileName { get; private set; }

        [XmlIgnore, ConfigurationIgnore]
        public string Parameter { get; private set; }

        [XmlIgnore, ConfigurationIgnore]
        public Pattern Pattern { get; private set; }

        [XmlIgnore, ConfigurationIgnore]
        public bool ReadOnly { get; set; }

        [XmlIgnore, ConfigurationIgnore]
        public Exception Error { get; private set; }

        private PropertyInfo[] KeptProperties()
        {
            // Indexers are excluded because they cannot be read without arguments.
            return GetType().GetProperties(BindingFlags.Instance | BindingFlags.Public)
                .Where(p => p.CanRead && p.GetIndexParameters().Length == 0 && !p.IsDefined(typeof(ConfigurationIgnoreAttribute), true))
                .ToArray();
        }

        public virtual void Load()
        {
            // Cleared first, so Error describes this call only.
            Error = null;
            try
            {
                if (!File.Exists(FileName))
                {
                    // A missing file is not an error; the constructor's values stay.
                    return;
                }
                if (Pattern == Pattern.XmlSerialize)
                {
                    object loaded;
                    using (var stream = File.OpenRead(FileName))
                    {
                        // The serializer builds a second instance of the runtime type, which needs
                        // a public parameterless constructor; its values are then copied across so
                        // this object, and every reference to it, sees them.
                        loaded = new XmlSerializer(GetType()).Deserialize(stream);
                    }
                    // Properties without a public setter keep their current values.
                    foreach (var property in KeptProperties().Where(p => p.CanWrite && p.GetSetMethod() != null))
                    {
                        property.SetValue(this, property.GetValue(loaded, null), null);
                    }
                    return;
                }
                // Only properties with a public setter are read back; a key that is missing or
                // does not convert keeps the value the constructor gave.
                foreach (var property in KeptProperties().Where(p => p.GetSetMethod() != null))
                {
                    string text = INI.GetINI(Parameter, property.Name, null, FileName);
                    if (text == null)
                    {
                        continue;
                    }
                    try
                    {
                        // Invariant culture, matching Save, so "1.5" reads as 1.5 whatever the
                        // user's locale.
                        property.SetValue(this, TypeDescriptor.GetConverter(property.PropertyType).ConvertFromInvariantString(text), null);
                    }
                    catch (Exception ex)
                    {
                        // A bad key does not stop the rest; Error holds the last conversion
                        // failure.
                        Error = ex;
                    }
                }
            }
            catch (Exception ex)
            {
                Error = ex;
            }
        }

        public virtual void Save()
        {
            Error = null;
            // ReadOnly turns Save into a no-op and leaves Error null.
            if (ReadOnly)
            {
                return;
            }
            try
            {
                // The full path comes first because a bare file name would give an empty directory
                // name, which CreateDirectory rejects.
                Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(FileName)));
                if (Pattern == Pattern.XmlSerialize)
                {
                    using (var stream = File.Create(FileName))
                    {
                        new XmlSerializer(GetType()).Serialize(stream, this);
                    }
                    return;
                }
                // Every kept property is written, including ones without a public setter, which
                // Load never reads back.
                foreach (var property in KeptProperties())
                {
                    object value = property.GetValue(this, null);
                    // A null value is written as an empty string.
                    INI.WriteINI(Parameter, property.Name, value == null ? string.Empty : TypeDescriptor.GetConverter(property.PropertyType).ConvertToInvariantString(value), FileName);
                }
            }
            catch (Exception ex)
            {
                Error = ex;
            }
        }
    }
}
