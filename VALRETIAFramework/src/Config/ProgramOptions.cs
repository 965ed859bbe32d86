// VALRETIA.Framework.Config.ProgramOptions.
//
// Keeps registered option objects in XML files: one global file (GlobalFileName, normally
// <GlobalPath>\<name>.xml) and one private file (<PrivatePath>\<ProgramName>.xml).
// File form: the root node is the program name (its name is not checked on reading); one child
// node per registered object, named after the object's class; in it one node per public
// read/write property. Simple values (string, numbers, Boolean, enums, and everything whose
// TypeConverter converts to and from a string) are stored as text; other values (List(Of String),
// ...) as the XmlSerializer form of the value. Reading fills the registered objects in place
// (an object whose class names no node reads the node at its own position, so the template of an
// older options version reads a file written under another class name); a node or property that
// is missing keeps the object's current value.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Reflection;
using System.Xml;
using System.Xml.Serialization;

namespace VALRETIA.Framework.Config
{
    public class ProgramOptions
    {
        /// <summary>kind of global options file (the file is GlobalFileName for every kind)</summary>
        public enum OptTypeGlobal
        {
            Single = 0,
            ToolGlobalOptions = 2
        }

        /// <summary>kind of private options file (the file is PrivatePath\ProgramName.xml for every kind)</summary>
        public enum OptTypePrivate
        {
            Single = 0,
            ToolPrivateOptions = 3
        }

        private readonly List<object> _privateOptions = new List<object>();
        private readonly List<object> _globalOptions = new List<object>();

        public ProgramOptions(string programName)
        {
            ProgramName = programName ?? "";
            GlobalFileName = "";
            PrivatePath = "";
            GlobalError = "";
            PrivateError = "";
        }

        public string ProgramName { get; private set; }
        public OptTypeGlobal GlobalOptType { get; set; }
        public OptTypePrivate PrivateOptType { get; set; }

        /// <summary>full name of the global options file</summary>
        public string GlobalFileName { get; set; }

        /// <summary>folder of the private options file</summary>
        public string PrivatePath { get; set; }

        /// <summary>full name of the private options file ("" while PrivatePath is not set)</summary>
        public string PrivateFileName
        {
            get
            {
                if (string.IsNullOrEmpty(PrivatePath))
                {
                    return "";
                }
                return Path.Combine(PrivatePath, ProgramName + ".xml");
            }
        }

        public bool GlobalInitialized { get; private set; }
        public bool PrivateInitialized { get; private set; }

        /// <summary>why the last global read or write failed ("" after success)</summary>
        public string GlobalError { get; private set; }

        /// <summary>why the last private read or write failed ("" after success)</summary>
        public string PrivateError { get; private set; }

        public void AddPrivateOption(object option)
        {
            if (option != null && !_privateOptions.Contains(option))
            {
                _privateOptions.Add(option);
            }
        }

        public void RemovePrivateOption(object option)
        {
            _privateOptions.Remove(option);
        }

        public void AddGlobalOption(object option)
        {
            if (option != null && !_globalOptions.Contains(option))
            {
                _globalOptions.Add(option);
            }
        }

        public void RemoveGlobalOption(object option)
        {
            _globalOptions.Remove(option);
        }

        /// <summary>the first registered global option of the given type, or null</summary>
        public object GetGlobalOptionByType(Type optionType)
        {
            foreach (object option in _globalOptions)
            {
                if (optionType != null && optionType.IsInstanceOfType(option))
                {
                    return option;
                }
            }
            return null;
        }

        /// <summary>
        /// Reads the private file into the registered private options; a missing file is created
        /// from them. Returns PrivateInitialized.
        /// </summary>
        public bool InitializePrivate()
        {
            string error;
            if (PrivateFileName.Length > 0 && !File.Exists(PrivateFileName))
            {
                PrivateInitialized = WriteFile(PrivateFileName, _privateOptions, out error);
            }
            else
            {
                PrivateInitialized = ReadFile(PrivateFileName, _privateOptions, out error);
            }
            PrivateError = error;
            return PrivateInitialized;
        }

        /// <summary>
        /// createFile = false: reads the global file into the registered global options (a missing
        /// or bad file gives False and GlobalError). createFile = true: writes the registered
        /// global options to a new global file.
        /// </summary>
        public bool InitializeGlobal(bool createFile)
        {
            string error;
            if (createFile)
            {
                GlobalInitialized = WriteFile(GlobalFileName, _globalOptions, out error);
            }
            else
            {
                GlobalInitialized = ReadFile(GlobalFileName, _globalOptions, out error);
            }
            GlobalError = error;
            return GlobalInitialized;
        }

        /// <summary>reads the private file again into the registered private options</summary>
        public void ReadUserChanges()
        {
            string error;
            PrivateInitialized = ReadFile(PrivateFileName, _privateOptions, out error);
            PrivateError = error;
        }

        /// <summary>writes the registered private options to the private file</summary>
        public void SaveUserChanges()
        {
            string error;
            if (WriteFile(PrivateFileName, _privateOptions, out error))
            {
                PrivateInitialized = true;
            }
            PrivateError = error;
        }

        #region file form

        private bool ReadFile(string fileName, List<object> options, out string error)
        {
            error = "";
            if (string.IsNullOrEmpty(fileName))
            {
                error = "No options file name set for " + ProgramName;
                return false;
            }
            if (!File.Exists(fileName))
            {
                error = "File not found: " + Environment.NewLine + fileName;
                return false;
            }
            try
            {
                XmlDocument doc = new XmlDocument();
                doc.Load(fileName);
                Dictionary<string, int> seen = new Dictionary<string, int>();
                List<XmlElement> children = new List<XmlElement>();
                foreach (XmlNode child in doc.DocumentElement.ChildNodes)
                {
                    if (child is XmlElement)
                    {
                        children.Add((XmlElement)child);
                    }
                }
                for (int position = 0; position < options.Count; position++)
                {
                    object option = options[position];
                    string name = option.GetType().Name;
                    int index;
                    seen.TryGetValue(name, out index);
                    seen[name] = index + 1;
                    XmlNodeList nodes = doc.DocumentElement.SelectNodes(name);
                    if (index < nodes.Count)
                    {
                        ReadObject((XmlElement)nodes[index], option);
                    }
                    else if (nodes.Count == 0 && position < children.Count)
                    {
                        // an object of another class than the one that wrote the file (the
                        // template of an older options version) reads the node at its position
                        ReadObject(children[position], option);
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                error = ex.Message + Environment.NewLine + fileName;
                return false;
            }
        }

        private bool WriteFile(string fileName, List<object> options, out string error)
        {
            error = "";
            if (string.IsNullOrEmpty(fileName))
            {
                error = "No options file name set for " + ProgramName;
                return false;
            }
            try
            {
                string folder = Path.GetDirectoryName(fileName);
                if (!string.IsNullOrEmpty(folder) && !Directory.Exists(folder))
                {
                    Directory.CreateDirectory(folder);
                }
                XmlDocument doc = new XmlDocument();
                doc.AppendChild(doc.CreateXmlDeclaration("1.0", "utf-8", null));
                XmlElement root = doc.CreateElement(RootName());
                doc.AppendChild(root);
                foreach (object option in options)
                {
                    XmlElement node = doc.CreateElement(option.GetType().Name);
                    root.AppendChild(node);
                    WriteObject(node, option);
                }
                XmlWriterSettings settings = new XmlWriterSettings { Indent = true };
                using (XmlWriter writer = XmlWriter.Create(fileName, settings))
                {
                    doc.Save(writer);
                }
                return true;
            }
            catch (Exception ex)
            {
                error = ex.Message + Environment.NewLine + fileName;
                return false;
            }
        }

        private string RootName()
        {
            try
            {
                return XmlConvert.VerifyName(ProgramName);
            }
            catch (Exception)
            {
                return "ProgramOptions";
            }
        }

        private static IEnumerable<PropertyInfo> StoredProperties(object option)
        {
            foreach (PropertyInfo prop in option.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance))
            {
                if (prop.CanRead && prop.CanWrite && prop.GetIndexParameters().Length == 0
                    && prop.GetSetMethod() != null && prop.GetGetMethod() != null)
                {
                    yield return prop;
                }
            }
        }

        private static TypeConverter TextConverter(Type type)
        {
            TypeConverter converter = TypeDescriptor.GetConverter(type);
            if (converter != null && converter.CanConvertTo(typeof(string)) && converter.CanConvertFrom(typeof(string)))
            {
                return converter;
            }
            return null;
        }

        private static void WriteObject(XmlElement node, object option)
        {
            foreach (PropertyInfo prop in StoredProperties(option))
            {
                object value;
                try
                {
                    value = prop.GetValue(option, null);
                }
                catch (Exception)
                {
                    continue;
                }
                if (value == null)
                {
                    continue;
                }
                XmlElement propNode = node.OwnerDocument.CreateElement(prop.Name);
                TypeConverter converter = TextConverter(prop.PropertyType);
                if (converter != null)
                {
                    propNode.InnerText = converter.ConvertToInvariantString(value);
                }
                else
                {
                    try
                    {
                        XmlSerializer serializer = new XmlSerializer(prop.PropertyType);
                        StringWriter text = new StringWriter();
                        XmlSerializerNamespaces noNamespaces = new XmlSerializerNamespaces();
                        noNamespaces.Add("", "");
                        serializer.Serialize(text, value, noNamespaces);
                        XmlDocument valueDoc = new XmlDocument();
                        valueDoc.LoadXml(text.ToString());
                        propNode.AppendChild(node.OwnerDocument.ImportNode(valueDoc.DocumentElement, true));
                    }
                    catch (Exception)
                    {
                        // a value that has no XML form is not stored
                        continue;
                    }
                }
                node.AppendChild(propNode);
            }
        }

        private static void ReadObject(XmlElement node, object option)
        {
            foreach (PropertyInfo prop in StoredProperties(option))
            {
                XmlElement propNode = node[prop.Name];
                if (propNode == null)
                {
                    continue;
                }
                try
                {
                    object value;
                    TypeConverter converter = TextConverter(prop.PropertyType);
                    if (converter != null)
                    {
                        value = converter.ConvertFromInvariantString(propNode.InnerText);
                    }
                    else
                    {
                        XmlElement valueNode = null;
                        foreach (XmlNode child in propNode.ChildNodes)
                        {
                            if (child is XmlElement)
                            {
                                valueNode = (XmlElement)child;
                                break;
                            }
                        }
                        if (valueNode == null)
                        {
                            continue;
                        }
                        XmlSerializer serializer = new XmlSerializer(prop.PropertyType);
                        using (XmlReader reader = new XmlNodeReader(valueNode))
                        {
                            value = serializer.Deserialize(reader);
                        }
                    }
                    prop.SetValue(option, value, null);
                }
                catch (Exception)
                {
                    // a value that does not fit the property keeps the current value
                }
            }
        }

        #endregion
    }
}
