// Stand-in for Windows Mobile's ConfigurationManager: applies a provisioning document's Registry
// characteristic (keys, parm values with their datatypes, noparm and nocharacteristic removals)
// to this machine's registry, and refuses any other characteristic type with an exception.
using System;
using System.Linq;
using System.Xml;
using Microsoft.Win32;

namespace Microsoft.WindowsMobile.Configuration
{
    public static class ConfigurationManager
    {
        /// <summary>
        /// metabaseQuery is never read, and the document passed in is returned as it is. The
        /// device's ConfigurationManager instead returns a result document that its configuration
        /// service providers build.
        /// </summary>
        public static XmlDocument ProcessConfiguration(XmlDocument configDoc, bool metabaseQuery)
        {
            foreach (XmlElement characteristic in configDoc.DocumentElement.ChildNodes.OfType<XmlElement>())
            {
                string type = characteristic.GetAttribute("type");
                if (characteristic.Name != "characteristic" || type != "Registry")
                    throw new NotSupportedException("Only the Registry characteristic is applied here, not " + characteristic.Name + " " + type + ".");
                foreach (XmlElement key in characteristic.ChildNodes.OfType<XmlElement>())
                    ApplyKey(key, key.GetAttribute("type"));
            }
            return configDoc;
        }

        static void ApplyKey(XmlElement element, string path)
        {
            int split = path.IndexOf('\\');
            RegistryKey root = Root(split < 0 ? path : path.Substring(0, split));
            string subKey = split < 0 ? "" : path.Substring(split + 1);
            if (element.Name == "nocharacteristic")
            {
                root.DeleteSubKeyTree(subKey, false);
                return;
            }
            using (RegistryKey key = root.CreateSubKey(subKey))
                foreach (XmlElement child in element.ChildNodes.OfType<XmlElement>())
                {
                    string name = child.GetAttribute("name");
                    if (child.Name == "parm")
                        SetValue(key, name, child.GetAttribute("value"), child.GetAttribute("datatype"));
                    else if (child.Name == "noparm")
                        key.DeleteValue(name, false);
                    else
                        ApplyKey(child, path + "\\" + child.GetAttribute("type"));
                }
        }

        static RegistryKey Root(string name)
        {
            switch (name.ToUpperInvariant())
            {
                case "HKLM": case "HKEY_LOCAL_MACHINE": return Registry.LocalMachine;
                case "HKCU": case "HKEY_CURRENT_USER": return Registry.CurrentUser;
                case "HKCR": case "HKEY_CLASSES_ROOT": return Registry.ClassesRoot;
                case "HKU": case "HKEY_USERS": return Registry.Users;
            }
            throw new ArgumentException("Unknown registry root " + name + ".");
        }

        static void SetValue(RegistryKey key, string name, string value, string datatype)
        {
            switch (datatype.ToLowerInvariant())
            {
                case "": case "string": key.SetValue(name, value, RegistryValueKind.String); break;
                case "integer": key.SetValue(name, unchecked((int)uint.Parse(value)), RegistryValueKind.DWord); break;
                case "boolean": key.SetValue(name, value == "1" || value.ToLowerInvariant() == "true" ? 1 : 0, RegistryValueKind.DWord); break;
                case "multiplestring": key.SetValue(name, value.Split('\uF000'), RegistryValueKind.MultiString); break;
                case "binary": key.SetValue(name, Convert.FromBase64String(value), RegistryValueKind.Binary); break;
                default: throw new NotSupportedException("Unknown datatype " + datatype + " for " + name + ".");
            }
        }
    }
}
