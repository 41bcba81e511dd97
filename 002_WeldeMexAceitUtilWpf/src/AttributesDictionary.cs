/*
 * Keeps XML attribute names and values in a string dictionary whose keys match case-insensitively
 * under the current culture. Static helpers copy and merge dictionaries, read attributes on top of
 * a copy of default attributes, and write them back out, with later values replacing earlier ones
 * for the same key. The Override methods store a value only when it differs from its default.
 */
using System;
using System.Collections.Generic;
using System.Xml;
namespace WeldeMex.Aceit.Util.Wpf
{
    public class AttributesDictionary : Dictionary<String, String>
    {
        public AttributesDictionary() : base(StringComparer.CurrentCultureIgnoreCase) { }
        public AttributesDictionary(Dictionary<String, String> dictionary) : base(dictionary, StringComparer.CurrentCultureIgnoreCase) { }
        public AttributesDictionary(AttributesDictionary dictionary) : base(dictionary, StringComparer.CurrentCultureIgnoreCase) { }
        /// <summary>
        /// Never returns null: a null source yields an empty dictionary, so callers can add to the
        /// result directly.
        /// </summary>
        public static AttributesDictionary Copy(AttributesDictionary source)
        {
            if (source != null)
            {
                return new AttributesDictionary(source);
            }
            return new AttributesDictionary();
        }
        /// <summary>
        /// Source entries overwrite target entries with the same key; a null target is replaced by
        /// a copy of source, so the caller's variable is assigned even when it was null.
        /// </summary>
        public static void Merge(AttributesDictionary source, ref AttributesDictionary target)
        {
            if (target == null)
            {
                target = Copy(source);
            }
            else
            {
                if (source != null)
                {
                    foreach (KeyValuePair<String, String> kv in source)
                    {
                        target[kv.Key] = kv.Value;
                    }
                }
            }
        }
        /// <summary>
        /// Starts from a copy of the defaults, so the passed defaults stay unchanged, and each
        /// attribute on the current node replaces a default of the same name.
        /// </summary>
        public static AttributesDictionary FromXml(XmlReader xmlReader, AttributesDictionary defaultAttributes = null)
        {
            AttributesDictionary result = AttributesDictionary.Copy(defaultAttributes);
            if (xmlReader.HasAttributes)
            {
                while (xmlReader.MoveToNextAttribute())
                {
                    result[xmlReader.Name] = xmlReader.Value;
                }
                // Walking the attributes leaves the reader on the last one; this returns it to the
                // element so later reads continue from there.
                xmlReader.MoveToElement();
            }
            return result;
        }
        public static AttributesDictionary FromXml(XmlNode xmlNode, AttributesDictionary defaultAttributes = null)
        {
            AttributesDictionary result = AttributesDictionary.Copy(defaultAttributes);
            if (xmlNode.Attributes.Count > 0)
            {
                foreach (XmlNode n in xmlNode.Attributes)
                {
                    result[n.Name] = n.Value;
                }
            }
            return result;
        }
        /// <summary>
        /// A null dictionary writes nothing; the writer must be where attributes are allowed, such
        /// as just after WriteStartElement.
        /// </summary>
        public static void ToXml(XmlWriter writer, AttributesDictionary attributes)
        {
            if (attributes != null)
            {
                foreach (KeyValuePair<String, String> kv in attributes)
                {
                    writer.WriteAttributeString(kv.Key, kv.Value);
                }
            }
        }

        #region Default Values
        /// <summary>
        /// When true, Override writes the default text for a value equal to its default instead of
        /// removing an existing key.
        /// </summary>
        public Boolean PreservesDefaultValues { get; set; }

        /// <summary>
        /// Uses a culture-sensitive, case-sensitive comparison, so with default "" a value "abc" is
        /// stored, while null or "" removes or resets an existing key; absent keys stay absent.
        /// </summary>
        public void Override(String key, String value, String @default = "")
        {
            if (value != null && String.Compare(value, @default) != 0)
            {
                this[key] = value;
            }
            else if (ContainsKey(key))
            {
                if (PreservesDefaultValues)
                {
                    this[key] = @default;
                }
                else
                {
                    Remove(key);
                }
            }
        }
        /// <summary>
        /// Uses value.Equals, so Override("Width", 0, 0) removes an existing Width key, or sets it
        /// to "0" when defaults are preserved.
        /// </summary>
        public void Override<T>(String key, T value, T @default)
        {
            if (value != null && value.Equals(@default) == false)
            {
                this[key] = value.ToString();
            }
            else if (ContainsKey(key))
            {
                if (PreservesDefaultValues)
                {
                    if (@default != null)
                    {
                        this[key] = @default.ToString();
                    }
                    else
                    {
                        this[key] = String.Empty;
                    }
                }
                else
                {
                    Remove(key);
                }
            }
        }
        /// <summary>
        /// A null predicate counts as default, so nothing is stored; a preserved default is written
        /// as an empty string.
        /// </summary>
        public void Override<T>(String key, T value, Predicate<T> isDefault)
        {
            if (value != null && isDefault != null && !isDefault(value))
            {
                this[key] = value.ToString();
            }
            else if (ContainsKey(key))
            {
                if (PreservesDefaultValues)
                {
                    this[key] = String.Empty;
                }
                else
                {
                    Remove(key);
                }
            }
        }
        public void Override<T>(String key, T value, Predicate<T> isDefault, T @default)
        {
            if (value != null && isDefault != null && !isDefault(value))
            {
                this[key] = value.ToString();
            }
            else if (ContainsKey(key))
            {
                if (PreservesDefaultValues)
                {
                    if (@default != null)
                    {
                        this[key] = @default.ToString();
                    }
                    else
                    {
                        this[key] = String.Empty;
                    }
                }
                else
                {
                    Remove(key);
                }
            }
        }
        /// <summary>
        /// An empty nullable counts as the default; a present value is stored via ToString, so 5
        /// becomes "5".
        /// </summary>
        public void Override<T>(String key, Nullable<T> value) where T : struct
        {
            if (value.HasValue)
            {
                this[key] = value.ToString();
            }
            else if (ContainsKey(key))
            {
                if (PreservesDefaultValues)
                {
                    this[key] = String.Empty;
                }
                else
                {
                    Remove(key);
                }
            }
        }
        #endregion
    }
}
