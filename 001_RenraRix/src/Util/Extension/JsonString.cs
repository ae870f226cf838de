/*
 * Extension methods that turn strings into Json.NET tokens or typed objects and turn objects into
 * compact JSON, reading and writing dates as "yyyy-MM-dd HH:mm:ss". Every entry point catches its
 * own exceptions and falls back to null, default(T), an empty container or an empty string. The
 * second ToJson overload builds settings on each call with a private contract resolver that can
 * keep or drop named properties and skip members still holding their [DefaultValue].
 */
using Zenvitor.Infrastructure.Extension;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Newtonsoft.Json.Converters;
using Newtonsoft.Json.Serialization;
using System;
using System.Linq;
using System.ComponentModel;
using System.Collections.Generic;
using System.Reflection;
using Zenvitor.Infrastructure.FastReflection;

namespace RenraRix.Util.Extension
{
    public static class JsonString
    {
        #region Private field

        /// <summary>
        /// Replace makes deserialization assign new collections and objects instead of adding into
        /// ones the target's constructor already created.
        /// </summary>
        private static readonly JsonSerializerSettings JsonReadSerializerSettings = new JsonSerializerSettings
        {
            ObjectCreationHandling = ObjectCreationHandling.Replace,
            Converters = new JsonConverter[]
            {
                new IsoDateTimeConverter
                {
                    DateTimeFormat = "yyyy'-'MM'-'dd' 'HH':'mm':'ss"
                }
            }
        };

        /// <summary>
        /// Output has no indentation, leaves out null members, and silently skips references that
        /// would loop back to an ancestor.
        /// </summary>
        private static readonly JsonSerializerSettings JsonWriteSerializerSettings = new JsonSerializerSettings
        {
            Formatting = Formatting.None,
            NullValueHandling = NullValueHandling.Ignore,
            ReferenceLoopHandling = ReferenceLoopHandling.Ignore,
            Converters = new JsonConverter[]
            {
                new IsoDateTimeConverter
                {
                    DateTimeFormat = "yyyy'-'MM'-'dd' 'HH':'mm':'ss"
                }
            }
        };

        private class PropertiesOrDefaultContractResolver : DefaultContractResolver
        {
            private readonly string[] _properties;
            private readonly bool _includeOrExclude;
            private readonly bool _excludeDefault;

            public PropertiesOrDefaultContractResolver(string[] properties, bool includeOrExclude, bool excludeDefault)
            {
                _properties = properties;
                _includeOrExclude = includeOrExclude;
                _excludeDefault = excludeDefault;
            }

            protected override JsonProperty CreateProperty(MemberInfo member, MemberSerialization memberSerialization)
            {
                var property = base.CreateProperty(member, memberSerialization);

                // The predicate runs for each serialized object and replaces any ShouldSerialize
                // set by the base resolver; a member is dropped when a DefaultValue attribute on
                // it equals its current value, e.g. [DefaultValue(0)] with a value of 0.
                // Properties that cannot be read are never dropped this way.
                if (_excludeDefault)
                {
                    property.ShouldSerialize = obj =>
                    {
                        foreach (var attribute in member.GetCustomAttributes(false).OfType<DefaultValueAttribute>())
                        {
                            switch (member.MemberType)
                            {
                                case MemberTypes.Field:
                                    if (Equals(attribute.Value, ((FieldInfo) member).FastGetValue(obj)))
                                    {
                                        return false;
                                    }
                                    break;
                                case MemberTypes.Property:

                                    if (((PropertyInfo) member).CanRead && Equals(attribute.Value, ((PropertyInfo) member).FastGetValue(obj)))
                                    {
                                        return false;
                                    }
                                    break;
                            }
                        }
                        return true;
                    };
                }

                return property;
            }

            protected override IList<JsonProperty> CreateProperties(Type type, MemberSerialization memberSerialization)
            {
                var props = base.CreateProperties(type, memberSerialization);
                if (_properties != null)
                {
                    // Matching uses the JSON property name. With properties {"Id"},
                    // includeOrExclude true keeps only Id and false keeps everything except Id; a
                    // null list keeps all properties.
                    var ret = props.Where(p => _includeOrExclude == _properties.Contains(p.PropertyName)).ToList();
                    return ret;
                }

                return props;
            }
        }

        #endregion

        /// <summary>
        /// Null or empty input returns null without any parse attempt.
        /// </summary>
        public static JToken ToJToken(this string jsonString)
        {
            try
            {
                if (string.IsNullOrEmpty(jsonString))
                {
                    return null;
                }

                // The catch block also inspects this trimmed text.
                jsonString = jsonString.Trim();

                return JToken.Parse(jsonString);
            }
            catch
            {
                if (string.IsNullOrEmpty(jsonString))
                {
                    return null;
                }

                // Text that cannot be parsed but still looks like an object or an array yields an
                // empty container, e.g. "{bad}" gives {} while "{bad" gives null.
                if (jsonString.StartsWith("{") && jsonString.EndsWith("}"))
                {
                    return new JObject();
                }
                if (jsonString.StartsWith("[") && jsonString.EndsWith("]"))
                {
                    return new JArray();
                }

                return null;
            }
        }

        public static T JsonTo<T>(this string jsonString)
        {
            T result;
            try
            {
                // Empty input, malformed JSON and a literal null all come back as default(T), so
                // callers cannot tell them apart.
                result = string.IsNullOrEmpty(jsonString) ? default(T) : JsonConvert.DeserializeObject<T>(jsonString, JsonReadSerializerSettings);
            }
            catch
            {
                result = default(T);
            }

            return result;
        }

        public static string ToJson(this object @object)
        {
            try
            {
                // Null input and serialization errors both produce an empty string rather than
                // "null".
                return @object == null ? string.Empty : JsonConvert.SerializeObject(@object, JsonWriteSerializerSettings);
            }
            catch
            {
                return string.Empty;
            }
        }

        public static string ToJson(this object @object, string[] properties,bool includeOrExclude = true, bool excludeDefault = false)
        {
            try
            {
                if (@object == null)
                {
                    return string.Empty;
                }

                // These mirror JsonWriteSerializerSettings plus the filtering resolver; a new
                // resolver on each call means contracts built for one property list are not reused
                // for another.
                var setting = new JsonSerializerSettings
                {
                    Formatting = Formatting.None,
                    NullValueHandling = NullValueHandling.Ignore,
                    ReferenceLoopHandling = ReferenceLoopHandling.Ignore,
                    Converters = new JsonConverter[]
                    {
                        new IsoDateTimeConverter
                        {
                            DateTimeFormat = "yyyy'-'MM'-'dd' 'HH':'mm':'ss"
                        }
                    },
                    ContractResolver = new PropertiesOrDefaultContractResolver(properties, includeOrExclude, excludeDefault)
                };

                return JsonConvert.SerializeObject(@object, setting);
            }
            catch
            {
                return string.Empty;
            }
        }
    }
}
