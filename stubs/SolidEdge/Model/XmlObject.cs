// Stand-in for Solid Edge (not rebuilt): base of the in-memory objects. Every document element is a
// view on one XML element of the document file: a property reads the attribute of its own name and a
// setter writes it back, so a file that nobody changed is saved as it was read.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;

namespace SEStandIn
{
    /// <summary>Settings of the stand-in: environment variables SE_STANDIN_VERSION and SE_STANDIN_LANGUAGE.</summary>
    public static partial class Settings
    {
        /// <summary>Application.Version and SEInstallData.GetVersion: SE_STANDIN_VERSION, default "226.00.00.000".</summary>
        public static string Version
        {
            get
            {
                string v = System.Environment.GetEnvironmentVariable("SE_STANDIN_VERSION");
                if (string.IsNullOrWhiteSpace(v)) return "226.00.00.000";
                v = v.Trim();
                return v.Contains(".") ? v : v + ".00.00.000";
            }
        }

        public static int VersionPart(int index)
        {
            string[] parts = Version.Split('.');
            int n;
            return index < parts.Length && int.TryParse(parts[index], out n) ? n : 0;
        }

        /// <summary>SE_STANDIN_LANGUAGE: an LCID (1031) or a culture name (de-DE); default 1033 (en-US).</summary>
        public static int LanguageID
        {
            get
            {
                string l = System.Environment.GetEnvironmentVariable("SE_STANDIN_LANGUAGE");
                if (string.IsNullOrWhiteSpace(l)) return 1033;
                int lcid;
                if (int.TryParse(l.Trim(), out lcid)) return lcid;
                try { return CultureInfo.GetCultureInfo(l.Trim()).LCID; } catch { return 1033; }
            }
        }

        public static string InstallPath
        {
            get { return System.IO.Path.GetDirectoryName(typeof(Settings).Assembly.Location); }
        }

        internal static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
    }

    /// <summary>One object of a document, backed by one XML element (attribute = interop member name).</summary>
    public partial class XmlObject
    {
        public XElement Xml { get; private set; }
        public Document OwnerDocument { get; private set; }

        public XmlObject(Document doc, XElement xml) { OwnerDocument = doc ?? (this as Document); Xml = xml; }

        /// <summary>The same wrapper for the same element, so the objects can be compared by reference.</summary>
        public static T Wrap<T>(XElement xml, Func<T> create) where T : class
        {
            if (xml == null) return null;
            var box = xml.Annotation<WrapperBox>();
            if (box == null) { box = new WrapperBox(); xml.AddAnnotation(box); }
            object o;
            if (!box.ByType.TryGetValue(typeof(T), out o)) { o = create(); box.ByType[typeof(T)] = o; }
            return (T)o;
        }
        class WrapperBox { public Dictionary<Type, object> ByType = new Dictionary<Type, object>(); }

        /// <summary>The attribute name (def when it is missing); every Get*/Set goes through Get, so a class
        /// that keeps its values elsewhere (DimStyle) overrides Get and Set only.</summary>
        public virtual string Get(string name, string def = "")
        {
            var a = Xml.Attribute(name);
            return a == null ? def : a.Value;
        }
        public double GetD(string name, double def = 0)
        {
            double d;
            return double.TryParse(Get(name, null), NumberStyles.Float, Settings.Inv, out d) ? d : def;
        }
        public int GetI(string name, int def = 0)
        {
            int i;
            string s = Get(name, null);
            if (s == null) return def;
            if (int.TryParse(s, NumberStyles.Integer, Settings.Inv, out i)) return i;
            bool b;
            return bool.TryParse(s, out b) ? (b ? -1 : 0) : def;
        }
        public bool GetB(string name, bool def = false)
        {
            string s = Get(name, null);
            if (s == null) return def;
            bool b; int i;
            if (bool.TryParse(s, out b)) return b;
            return int.TryParse(s, out i) ? i != 0 : def;
        }
        public TEnum GetE<TEnum>(string name, TEnum def) where TEnum : struct
        {
            string s = Get(name, null);
            TEnum e;
            return s != null && Enum.TryParse(s, out e) ? e : def;
        }

        /// <summary>Writes the attribute only when the value changes (so the file stays as it was).</summary>
        public virtual void Set(string name, object value)
        {
            string s = AttributeText(value);
            if (Get(name, null) == s) return;
            Xml.SetAttributeValue(name, s);
            if (OwnerDocument != null) OwnerDocument.Dirty = true;
        }

        /// <summary>A value as an attribute text: invariant culture, booleans as true/false.</summary>
        protected static string AttributeText(object value)
        {
            return value == null ? null : Convert.ToString(value is bool ? ((bool)value ? "true" : "false") : value, Settings.Inv);
        }

        /// <summary>Name used by Item("name") of a collection.</summary>
        public virtual string ItemName { get { return Get("Name"); } }

        /// <summary>Short text for the host's element list.</summary>
        public virtual string Describe()
        {
            string n = Get("Name", null);
            return Xml.Name.LocalName + (n != null ? " " + n : "");
        }

        public override string ToString() { return Describe(); }
    }

    /// <summary>A COM-style collection (Item 1-based or by name, Count, For Each) over model objects.</summary>
    [DefaultMember("Item")]
    public partial class ObjectList<T> : IEnumerable where T : class
    {
        readonly Func<IEnumerable<T>> _source;
        public ObjectList(Func<IEnumerable<T>> source) { _source = source; }

        public int Count { get { return _source().Count(); } }

        public T Item(object Index)
        {
            var list = _source().ToList();
            if (Index is string)
            {
                string s = (string)Index;
                int n;
                var byName = list.FirstOrDefault(o => o is XmlObject && string.Equals(((XmlObject)(object)o).ItemName, s, StringComparison.OrdinalIgnoreCase));
                if (byName != null || !int.TryParse(s, out n)) return byName ?? throw new ArgumentException("No item named " + s);
                Index = n;
            }
            int i = Convert.ToInt32(Index, Settings.Inv);
            if (i < 1 || i > list.Count) throw new ArgumentOutOfRangeException("Index", "Index " + i + " of " + list.Count + " (1-based)");
            return list[i - 1];
        }

        public IEnumerator GetEnumerator() { return _source().ToList().GetEnumerator(); }
    }
}
