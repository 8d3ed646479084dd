/*
 * Wraps registry and XML-file access in static helpers that keep exceptions from callers, except
 * where GetXPathValue is asked to rethrow. The registry methods open a key under HKLM or HKCU and
 * read or write one named value, and the getters return null when anything fails. The XPath
 * methods load the whole file on each call, select the first matching node and read or replace its
 * Value, and SetXPathValue saves the file only when a node was found.
 */
using System;

namespace ElvaRia.Components.Configuration
{
    public class RegistryHelper
    {
        public static object GetLocalMachineRegistryKeyValue(string masterKey, string valueName)
        {
            object returnValue = null;

            try
            {
                // Registry key names are case-insensitive, so upper-casing does not change which
                // key is read. No key is created here.
                masterKey = masterKey.ToUpper();
                // OpenSubKey opens the key read-only and returns null if it is absent, so a read
                // needs only read access to HKLM.
                Microsoft.Win32.RegistryKey key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(masterKey);

                if (key != null)
                {
                    // GetValue returns null for a missing value name and otherwise an object typed
                    // by the value kind, such as a string for REG_SZ or an int for REG_DWORD.
                    returnValue = key.GetValue(valueName);
                }
            }
            catch { }

            return returnValue;
        }

        public static object SetLocalMachineRegistryKeyValue(string masterKey, string valueName, object value)
        {
            object returnValue = null;

            try
            {
                // CreateSubKey creates any missing keys on the path or opens the existing key for
                // writing, which under HKLM normally needs administrative rights.
                Microsoft.Win32.RegistryKey key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(masterKey);
                // The key is returned before SetValue runs, so a non-null result shows only that
                // the key opened, not that the value was written; null means the key could not be
                // opened or created.
                returnValue = key;

                if (key != null)
                {
                    key.SetValue(valueName, value);
                }
            }
            catch { }

            return returnValue;
        }

        public static object GetCurrentUserRegistryKeyValue(string masterKey, string valueName)
        {
            object returnValue = null;

            try
            {
                // Unlike the HKLM reader, this uses CreateSubKey, so a read creates the key under
                // HKCU if it is absent, and the value read from a new key is null.
                Microsoft.Win32.RegistryKey key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(masterKey);

                if (key != null)
                {
                    returnValue = key.GetValue(valueName);
                }
            }
            catch { }

            return returnValue;
        }

        public static object SetCurrentUserRegistryKeyValue(string masterKey, string valueName, object value)
        {
            object returnValue = null;

            try
            {
                Microsoft.Win32.RegistryKey key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(masterKey);
                // As in the HKLM setter, a non-null result does not prove the value was written.
                returnValue = key;

                if (key != null)
                {
                    key.SetValue(valueName, value);
                }
            }
            catch { }

            return returnValue;
        }
    }

    public class XmlHelper
    {
        public static string GetXPathValue(string xPath, string xmlFile)
        {
            // Errors are swallowed, so callers get null alike for a missing file, bad XML, an
            // invalid XPath or no matching node.
            return XmlHelper.GetXPathValue(xPath, xmlFile, false);
        }

        public static string GetXPathValue(string xPath, string xmlFile, bool throwException)
        {
            string returnValue = null;

            try
            {
                System.Xml.XmlDocument xmlDoc = new System.Xml.XmlDocument();
                xmlDoc.Load(xmlFile);

                System.Xml.XmlNode node = xmlDoc.SelectSingleNode(xPath);
                if (node != null)
                {
                    // For an attribute node Value is its text, while for an element node it is
                    // null, so an XPath must end at an attribute or text node to yield anything.
                    returnValue = node.Value;
                }
            }
            catch (Exception exp)
            {
                if (throwException)
                {
                    // Rethrows as a plain Exception with the same message and the original as
                    // InnerException; a path that matches nothing still returns null without
                    // throwing.
                    throw new Exception(exp.Message, exp);
                }
            }

            return returnValue;
        }

        public static bool SetXPathValue(string xPath, string xmlFile, string value)
        {
            bool returnValue = false;

            try
            {
                System.Xml.XmlDocument xmlDoc = new System.Xml.XmlDocument();
                xmlDoc.Load(xmlFile);

                System.Xml.XmlNode node = xmlDoc.SelectSingleNode(xPath);
                // Nothing is saved when the XPath matches nothing, so a setter cannot add a
                // missing attribute; the result is true only after a successful save.
                if (node != null)
                {
                    node.Value = value;
                    xmlDoc.Save(xmlFile);
                    returnValue = true;
                }
            }
            catch { }

            return returnValue;
        }
    }
}
