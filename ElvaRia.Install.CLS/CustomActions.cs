/*
 * Windows Installer custom actions that back up and restore the database file, copy shortcuts and
 * config files, probe video and encoder support through assemblies loaded from the install folder,
 * grant the Users group access to folders and a registry key, upgrade channel XML files, check
 * credentials and proxy settings, and activate the product online. Each action reads and writes
 * string properties on the installer session, and a dialog can show the error text it leaves
 * there. Deferred actions take their input from the single CustomActionData property. All network
 * calls build their proxy through GetCurrentProxy from the same session properties.
 * ValidateProxySettings can set USE_SYSTEM_PROXY, which changes the proxy that every later call
 * builds. ValidatePublisherServerInstance and RunActivationTask each chain several private helpers
 * in a fixed order and stop at the first step that fails.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.IO;
using System.DirectoryServices;
using System.DirectoryServices.AccountManagement;
using System.Security.AccessControl;
using System.Security.Principal;
using System.Diagnostics;
using System.Linq.Expressions;
using System.Reflection;
using System.Xml.Linq;
using Microsoft.Deployment.WindowsInstaller;
using Microsoft.Win32;
using ElvaRia.Components.Configuration;
using FenviNor;
using FenviNor.Security;
using ElvaRia.License;
using ElvaRia.License.HomeAdmin;
using ElvaRia.ErrorDialogs;
using ZalroNex;
using System.Net;
using System.ComponentModel;

namespace ElvaRia.Install.CLS
{
    /// <summary>
    /// Each public static method with the CustomAction attribute is an installer entry point that
    /// takes the session and returns an ActionResult. User-correctable validation failures return
    /// NotExecuted rather than Failure, so the install is not aborted and the dialog can read the
    /// error property instead. Failure is kept for the component, reflection and permission
    /// actions, and some actions let exceptions escape.
    /// </summary>
    public class CustomActions
    {
        /// <summary>
        /// OSNAME is set to "UNKNOWN" before the lookup, so if GetOSInfo throws the property still
        /// holds a defined value. OSEDITION is left untouched in that case. Failures return
        /// NotExecuted, so setup continues without OS details.
        /// </summary>
        [CustomAction]
        public static ActionResult CheckOSVersion(Session session)
        {
            try
            {
                session["OSNAME"] = "UNKNOWN";
                OSInfo info = OSVersionInfo.GetOSInfo();
                session["OSNAME"] = info.OSName;
                session["OSEDITION"] = info.Edition;
                session.Log("OS: {0}, {1}, {2}, product type {3}", info.OSName, info.OSVersionString, info.OSServicePack,info.ProductType);
                return ActionResult.Success;               
            }
            catch (Exception exp)
            {
                session.Log("Failed to check OS version. Details: {0}",exp.ToString());
                return ActionResult.NotExecuted;
            }
        }

        /// <summary>
        /// Backup CVDB file.
        /// </summary>
        [CustomAction]
        public static ActionResult BackupCVDB(Session session)
        {
            // The install location is joined by plain concatenation, so it must end in a path
            // separator, as installer directory properties do; "C:\App\" gives
            // "C:\App\Backup\CVDB". The Backup parent is created before its CVDB child.
            string installLocation = session["RENVOVELINSTALLLOCATION"];
            string backupFolder = installLocation + "Backup\\CVDB";
            if (!Directory.Exists(backupFolder)) {
                if (!Directory.Exists(installLocation + "Backup"))
                {
                    Directory.CreateDirectory(installLocation + "Backup");
                }
                Directory.CreateDirectory(backupFolder);
            }
            
            // The configured database path is used only if it is set and the file exists.
            // Otherwise the code falls back to cvdb.mdb in the install folder. If neither exists,
            // no backup is made and the action still succeeds.
            string cvdbPath=CConfig.Library.DatabasePath;
            if (string.IsNullOrEmpty(cvdbPath) || !File.Exists(cvdbPath) )
            {
                cvdbPath = installLocation+"cvdb.mdb";
            }
            if (File.Exists(cvdbPath))
            {
                // The name carries a minute-precision stamp, which is 12 digits. If a backup from
                // the same minute already exists, a second attempt adds seconds to make 14 digits.
                // Two runs in the same second would still collide, and File.Copy would then throw
                // because it does not overwrite.
                string targetFile = string.Format("{0}\\CVDB_{1}.mdb", backupFolder, DateTime.Now.ToString("yyyyMMddHHmm"));
                if (File.Exists(targetFile))
                {
                    targetFile = string.Format("{0}\\CVDB_{1}.mdb", backupFolder, DateTime.Now.ToString("yyyyMMddHHmmss"));                    
                }
                // BackupCVDBPath is published before the copy, so it already names the target if
                // File.Copy throws. No exception is caught in this action, so a failed copy
                // propagates to the installer.
                session["BackupCVDBPath"] = targetFile;
                File.Copy(cvdbPath, targetFile);                
            }           
            return ActionResult.Success;
        }

        [CustomAction]
        public static ActionResult CopyShortcut(Session session)
        {
            // Only the top level of the program menu folder is scanned. Each file whose name
            // contains the product string is copied to the desktop of the account running the
            // action. The match is case-sensitive, and files already on the desktop are left alone
            // and never overwritten.
            string desktopPath = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory);
            string programMenuPath = session["ProgramMenuFolder"];
            string[] files= Directory.GetFiles(programMenuPath);
            foreach(string f in files){
                string fileName = System.IO.Path.GetFileName(f);
                string targetFile=desktopPath+"\\"+fileName;
                if(!File.Exists(targetFile) && fileName.Contains("ElvaRia")){
                    File.Copy(f, targetFile);
                }
            }
            return ActionResult.Success;
        }

        [CustomAction]
        public static ActionResult RevertCVDBFor171(Session session)
        {
            session.Log("RevertCVDBFor171: " + session["CustomActionData"]);
            // CustomActionData is a semicolon list: a flag that must be non-empty, the backup file
            // path, and the install location ending in a separator. For example,
            // "1;X:\b\CVDB_1.mdb;X:\App\" copies the backup to X:\App\CVDB.mdb. An empty flag, an
            // empty path or location, or an existing target all lead to NotExecuted.
            string[] temp = session["CustomActionData"].Split(';');
            if (!string.IsNullOrEmpty(temp[0]))
            {                
                string backupPath=temp[1];
                string installLocation =temp[2];                
                session.Log("RevertCVDBFor171 backupPath: "+backupPath);
                session.Log("RevertCVDBFor171 installLocation: " + installLocation);
                if (!string.IsNullOrEmpty(backupPath) && !string.IsNullOrEmpty(installLocation))
                {
                    // An existing database is never overwritten. The restore only happens when
                    // CVDB.mdb is missing from the install folder.
                    string targetPath = installLocation + "CVDB.mdb";
                    if (!File.Exists(targetPath))
                    {
                        File.Copy(backupPath, targetPath);
                        session.Log(string.Format("Revert from {0} to {1}.",backupPath,targetPath));
                        return ActionResult.Success;
                    }
                }
            }
            return ActionResult.NotExecuted;
        }

        [CustomAction]
        public static ActionResult OverwriteDefaultProfile(Session session)
        {
            try
            {
                session.Log("overwrite default profile");
                string installPath = session["CustomActionData"];
                // The profile assembly is loaded from the install folder named in
                // CustomActionData, which must end in a separator. Its public static
                // OverwriteDefault method is then called late-bound with that folder as the single
                // argument. GetType with throwOnError true turns a missing type into an exception,
                // which becomes Failure.
                Assembly assembly = Assembly.LoadFile(installPath + "ElvaRia.Components.ProfileManager.dll");
                Type type = assembly.GetType("ElvaRia.Components.ProfileManager.Configuration", true);
                type.InvokeMember("OverwriteDefault",
                    BindingFlags.Static | BindingFlags.Public | BindingFlags.InvokeMethod,
                    null, null, new object[] { installPath });
                return ActionResult.Success;
            }
            catch (Exception ex)
            {
                session.Log(ex.ToString());
                return ActionResult.Failure;
            }
        }

        [CustomAction]
        public static ActionResult CaptureAndConvertInitialize(Session session)
        {
            session.Log("Checking mp3 encoder.");
            try
            {
                // CustomActionData holds the install folder with a trailing separator, because the
                // assembly name is appended directly.
                string installPath = session["CustomActionData"];

                // check and fix mp3 encoder registration
                string filterPath =
                    Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.SystemX86), "l3codecp.acm");
                session.Log(filterPath + " exists: " + File.Exists(filterPath).ToString());
                Assembly assembly = Assembly.LoadFile(installPath + "CaptureAndConvert.dll");
                Type type = assembly.GetType("CaptureAndConvert.Utilities.DirectShowUtils", true);
                BindingFlags flags = BindingFlags.Static | BindingFlags.Public | BindingFlags.InvokeMethod;
                // Any exception from loading the assembly, finding the type or running the encoder
                // check ends the action with Failure, through the outer catch.
                type.InvokeMember("CheckAndFixMp3EncoderRegistration", flags, null, null, new object[] { filterPath });

                // check mainconcept splitter registration only on XP.
                OperatingSystem osInfo = Environment.OSVersion;
                Version version = osInfo.Version;
                // Major version 5 covers Windows 2000, XP and Server 2003. The splitter check's
                // return value is ignored; only an exception counts. Such an exception fails the
                // action only when the minor version is 1 (XP). On 5.0 and 5.2 it is logged and
                // the action still succeeds.
                if (version.Major == 5)
                {
                    try
                    {
                        type.InvokeMember("IsMainconceptMPEGSplitterRegistered", flags, null, null, new object[] { });
                    }
                    catch (Exception exp)
                    {
                        session.Log(exp.ToString());
                        if (version.Minor == 1)
                        {
                            return ActionResult.Failure;
                        }
                    }
                }

                return ActionResult.Success;
            }
            catch (Exception exp)
            {
                session.Log(exp.ToString());
                return ActionResult.Failure;
            }
        }

        // Returns if a value exists in the key with the given name (include values with no name)
        private static Boolean HasValue(RegistryKey key, String name)
        {
			// The scan compares names case-insensitively, as the registry does. Callers use it to
			// write defaults only where no value exists yet, so settings a user already has are
			// never replaced.
			String[] valueNames = key.GetValueNames();
			foreach (String valueName in valueNames)
			{
				if (String.Equals(valueName, name, StringComparison.OrdinalIgnoreCase))
				{
					return true;
				}
			}
			return false;
		}

        [CustomAction]
        public static ActionResult IsVMR9Supported(Session session)
        {
            session.Log("Checking VMR value.");
            try
            {
                // EVR support takes priority and records 10. Only if EVR is unsupported is VMR9
                // probed, recording 9. If neither is supported, nothing is written and the action
                // still returns Success. Because the writer only adds missing values, a VMR value
                // from an earlier install wins over the probe result.
                string installPath = session["CustomActionData"];
                session.Log("install location:"+installPath);
                Assembly assembly = Assembly.LoadFile(installPath + "CaptureAndConvert.dll");
                Type type = assembly.GetType("CaptureAndConvert.Utilities.DirectShowUtils", true);
                BindingFlags flags = BindingFlags.Static | BindingFlags.Public | BindingFlags.InvokeMethod;
                bool isEVRSupported = (bool) type.InvokeMember("IsEVRSupported", flags, null, null, null);
                session.Log("The graphics card supports EVR: {0}", isEVRSupported);
                if (isEVRSupported)
                {
                    WriteLibraryEditVMRValues(10);
                }
                else
                {
                    bool isVMR9Supported = (bool) type.InvokeMember("IsVMR9Supported", flags, null, null, null);
                    session.Log("The graphics card supports VMR9: {0}", isVMR9Supported);
                    if (isVMR9Supported)
                    {
                        WriteLibraryEditVMRValues(9);
                    }
                }

                return ActionResult.Success;
            }
            catch (Exception exp)
            {
                session.Log("Exception in IsVMR9Supported(): {0}", exp.ToString());
                return ActionResult.Failure;
            }
        }

        private static void WriteLibraryEditVMRValues(int vmrValue)
        {
            // CreateSubKey opens the key under HKLM or creates it. A null result is skipped
            // without error, so the action can succeed without writing anything.
            using (RegistryKey regKey = Registry.LocalMachine.CreateSubKey(
                "SOFTWARE\\ElvaRia\\ElvaRia Library"))
            {
                if (regKey != null)
                {
                    try
                    {
                        if (!HasValue(regKey, "VMR"))
                        {
                            // The integer is stored as a string value, so 10 is written as "10".
                            // The second value defaults to "0" and is likewise added only when it
                            // is absent.
                            regKey.SetValue("VMR", vmrValue, RegistryValueKind.String);
                        }
                        if (!HasValue(regKey, "ElecardHA"))
                        {
                            regKey.SetValue("ElecardHA", "0");
                        }
                    }
                    finally
                    {
                        regKey.Close();
                    }
                }
            }
        }

        private static void WriteDVRCaptureVMRValues(int vmrValue)
        {
            using (RegistryKey regKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\\ElvaRia\\ElvaRia DVR"))
            {
                if (regKey != null)
                {
                    try
                    {
                        // The same missing-only defaults are applied to the subkeys Source1
                        // through Source6, creating each subkey as needed. Existing values in any
                        // source are kept.
                        for (int i = 1; i <= 6; i++)
                        {
                            using (RegistryKey sourceKey = regKey.CreateSubKey("Source" + i.ToString()))
                            {
                                if (sourceKey != null)
                                {
                                    try
                                    {
                                        if (!HasValue(sourceKey, "VMR"))
                                        {
                                            sourceKey.SetValue("VMR", vmrValue, RegistryValueKind.String);
                                        }
                                        if (!HasValue(sourceKey, "ElecardHA"))
                                        {
                                            sourceKey.SetValue("ElecardHA", "0");
                                        }
                                    }
                                    finally
                                    {
                                        sourceKey.Close();
                                    }
                                }
                            }
                        }
                    }
                    finally
                    {
                        regKey.Close();
                    }
                }
            }

        }

        [CustomAction]
        public static ActionResult SetNTUsersPermission(Session session)
        {
            bool success = true;
            // CustomActionData is a '|'-separated list of directories. An empty property skips the
            // folder grants, and then only the registry result decides the outcome.
            string installDirectories = session["CustomActionData"];
            session.Log("Install Location: {0}",installDirectories);
            // The account is resolved by the name "Users", so the grants go to whatever local
            // account or group has that name on the machine.
            NTAccount account = new NTAccount("Users");
            // grant registry key

            using (RegistryKey elvaRiaRegistryKey =
                Registry.LocalMachine.CreateSubKey("SOFTWARE\\ElvaRia"))
            {
                // The compound &= always runs the grant, even after an earlier failure. So every
                // directory is attempted, and any single failure still makes the action return
                // Failure.
                success &= SetRegistryPermissionToAccount(elvaRiaRegistryKey, account);
            }
            session.Log("Grant registry permission: {0}", success);

            if (!string.IsNullOrEmpty(installDirectories))
            {
                foreach (string path in installDirectories.Split('|'))
                {
                    success &= SetDirectoryPermissionToAccount(session, new DirectoryInfo(path), account);
                    // The logged flag is the running total, not the result for this path. If the
                    // first directory fails and the second succeeds, both lines log False.
                    session.Log("Grant library folder permission: {0} {1}", Path.GetFullPath(path), success);
                }
            }

            if (!success)
            {
                return ActionResult.Failure;
            }
            return ActionResult.Success;
        }

        [CustomAction]
        public static ActionResult SetCommonApplicationDataFolderUsersPermission(Session session)
        {
            bool success = true;
            // The folder is the product folder under the all-users application data location. It
            // is created if missing, so unlike SetNTUsersPermission a missing folder does not
            // cause a failure here.
            string commonAppDataDirectory = Path.Combine(
                Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ElvaRia");
            session.Log("Common Application Data Location: {0}", commonAppDataDirectory);
            NTAccount account = new NTAccount("Users");

            if (!string.IsNullOrEmpty(commonAppDataDirectory))
            {
                if (!Directory.Exists(commonAppDataDirectory))
                {
                    Directory.CreateDirectory(commonAppDataDirectory);
                }
                success = SetDirectoryPermissionToAccount(session, new DirectoryInfo(commonAppDataDirectory), account);
                session.Log("Grant Common Application Data folder permission: {0} {1}", commonAppDataDirectory, success);
            }

            if (!success)
            {
                return ActionResult.Failure;
            }
            return ActionResult.Success;
        }

        private static bool SetRegistryPermissionToAccount(RegistryKey regKeyRoot, NTAccount account)
        {
            try
            {
                // The whole security descriptor is read and written back with one extra allow rule
                // for read, write and delete. ContainerInherit carries the rule to subkeys. Any
                // exception, such as lacking rights to change the ACL, returns false and nothing
                // is logged.
                RegistrySecurity regsec = regKeyRoot.GetAccessControl(AccessControlSections.All);

                RegistryAccessRule ruleUsers =
                    new RegistryAccessRule(account,
                        RegistryRights.ReadKey | RegistryRights.WriteKey | RegistryRights.Delete,
                        InheritanceFlags.ContainerInherit |
                        InheritanceFlags.ObjectInherit,
                        PropagationFlags.None,
                        AccessControlType.Allow);

                regsec.AddAccessRule(ruleUsers);
                regKeyRoot.SetAccessControl(regsec);
                return true;
            }
            catch
            {
                return false;
            }
        }

        private static bool SetDirectoryPermissionToAccount(Session session, DirectoryInfo directory, NTAccount account)
        {
            try
            {
                // The directory must already exist; a missing one is logged and returns false
                // without being created. The rule grants full control, is inherited by subfolders
                // and files, and with PropagationFlags.None it applies to the folder itself and to
                // all descendants.
                if (directory.Exists)
                {
                    DirectorySecurity dirsec = directory.GetAccessControl();
                    dirsec.AddAccessRule(
                        new FileSystemAccessRule(account,
                            FileSystemRights.FullControl,
                            InheritanceFlags.ContainerInherit | InheritanceFlags.ObjectInherit,
                            PropagationFlags.None,
                            AccessControlType.Allow));
                    directory.SetAccessControl(dirsec);
                    return true;
                }

                session.Log("Directory '{0}' does not exist.", directory.FullName);
                return false;
            }
            catch (Exception ex)
            {
                session.Log(ex.ToString());
                return false;
            }
        }

        [CustomAction]
        public static ActionResult UpgradeDTC(Session session)
        {
            // Candidate folders are the Library key's capturePath, if set, plus one folder per
            // profile. Each folder is checked for DigitalTvChannel.xml and T1 to T6
            // _DTTChannels.xml, which makes seven files. Missing files are logged, each transform
            // failure is logged and skipped, and the action always returns Success.
            List<string> dtcPaths = new List<string>();

            using(RegistryKey regKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\\ElvaRia\\ElvaRia Library"))
            {
                if (regKey != null)
                {
                    string capturePath = (string)regKey.GetValue("capturePath");
                    if (!string.IsNullOrEmpty(capturePath))
                    {
                        dtcPaths.Add(capturePath);
                    }
                    regKey.Close();
                }
            }

            string userProfile = Path.GetFullPath(Environment.ExpandEnvironmentVariables("%userprofile%"));
            string pathPattern = Path.GetFullPath(Environment.ExpandEnvironmentVariables("%temp%\\elvaria\\capture"));
            // The trailing separator makes Uri treat the profile as a directory. The relative path
            // then starts inside it: with profile C:\Users\A and temp
            // C:\Users\A\AppData\Local\Temp\elvaria\capture, it is
            // AppData\Local\Temp\elvaria\capture. Without the separator it would begin with the
            // folder name A.
            pathPattern = GetRelativePath(userProfile + "\\", pathPattern);
            // Every subfolder of the profile parent gets the same relative path. C:\Users\B
            // becomes C:\Users\B\AppData\Local\Temp\elvaria\capture. Folders that are not real
            // profiles just produce files that are not found.
            string userProfileRoot = Path.GetDirectoryName(userProfile);
            foreach (string dir in Directory.GetDirectories(userProfileRoot))
            {
                string path = Path.Combine(dir, pathPattern);
                path = Path.GetFullPath(path);
                dtcPaths.Add(path);
            }

            foreach (string dtcPath in dtcPaths)
            {
                List<string> xmlFiles = new List<string>();
                xmlFiles.Add(Path.Combine(dtcPath, "DigitalTvChannel.xml"));

                for (int i = 1; i <= 6; i++)
                {
                    xmlFiles.Add(Path.Combine(dtcPath, string.Format("T{0}_DTTChannels.xml",i)));
                }

                foreach (string xmlFile in xmlFiles)
                {
                    if (File.Exists(xmlFile))
                    {
                        session.Log("Upgrading " + xmlFile);
                        try
                        {
                            DTVCXMLTransformer dtvcxmlTransformer = new DTVCXMLTransformer(xmlFile);
                            dtvcxmlTransformer.Transform();
                        }
                        catch (Exception exp)
                        {
                            session.Log("Failed to upgrade {0}", xmlFile);
                            session.Log(exp.ToString());
                        }
                    }
                    else
                    {
                        session.Log("'{0}' does not been found.", xmlFile);
                    }
                }
            }
 
            return ActionResult.Success;
        }

        private static string GetRelativePath(string pathFrom, string pathTo)
        {
           // The result is built by MakeRelativeUri, unescaped so that %20 becomes a space, and
           // switched to backslashes. A result with no separator gets ".\" in front, so "capture"
           // becomes ".\capture". If Uri returned an absolute file URI, as across drives, the
           // "file:" scheme text is cut off.
           Uri relativePathFrom = new Uri(pathFrom);            
           string relPath = Uri.UnescapeDataString(relativePathFrom.MakeRelativeUri(new Uri(pathTo)).ToString()).Replace(Path.AltDirectorySeparatorChar, Path.DirectorySeparatorChar);
           if (!relPath.Contains(Path.DirectorySeparatorChar.ToString()))
            {
              relPath = "." + Path.DirectorySeparatorChar + relPath;
            }
           if (relPath.StartsWith("file:\\\\"))
           {
               relPath = relPath.Substring(("file:".Length));
           }
           return relPath;
        }

        [CustomAction()]
        public static ActionResult ValidateADCredentials(Session session)
        {
            string ldap_out = null;
            string ustr = session["USERNAME_TO_VALIDATE"];
            string pstr = session["PASSWORD_TO_VALIDATE"];
            int count = ustr.Count(x => x == '\\'); // count char back slash in ustr
            if (!string.IsNullOrEmpty(ustr) || !string.IsNullOrEmpty(pstr))
            {
                if (count == 1)
                {
                    // Splitting on the single backslash gives exactly two tokens: the domain in
                    // the first and the user in the second.
                    string[] tokens = ustr.Split("\\".ToCharArray());
                    string d = tokens[0];
                    string u = tokens[1];
                    ContextType contextType = ContextType.Domain;
                    // if domain name is empty, then use local machine name, as per IT feedback.
                    if (d.Length == 0)
                    {
                        d = System.Environment.MachineName;
                        contextType = ContextType.Machine;
                    }

                    // do validation
                    try
                    {
                        using (PrincipalContext ctx = new PrincipalContext(contextType, d))
                        {
                            bool valid = ctx.ValidateCredentials(u, pstr);
                            ldap_out = valid.ToString();
                            session["LOGON_VALID"] = ldap_out;
                            // bool.ToString yields "True" or "False", so LOGON_VALID ends up as
                            // one of those. Only the "True" path clears LOGON_ERROR and returns
                            // Success. A rejected pair returns NotExecuted with a message asking
                            // the user to go back.
                            if (ldap_out == "False")
                            {
                                session["LOGON_ERROR"] = "The username and/or password is not valid in the domain specified. Press Back to re-enter.";
                                return ActionResult.NotExecuted;
                            }
                            else
                            {
                                session["LOGON_ERROR"] = null;
                                return ActionResult.Success;
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        // Any error from PrincipalContext, such as an unreachable domain, is
                        // reported as an invalid logon with the exception message appended for the
                        // user.
                        session["LOGON_VALID"] = "False";
                        session["LOGON_ERROR"] = "The following error has occurred when validating the entered details: " + ex.Message.ToString();
                        return ActionResult.NotExecuted;
                    }
                }
                else
                {
                    // ldap_out is still null here, so LOGON_VALID is cleared rather than set to
                    // "False".
                    session["LOGON_VALID"] = ldap_out;
                    session["LOGON_ERROR"] = "The entered Custom Account detail is not in the format specified. Press Back to re-enter.";
                    return ActionResult.NotExecuted;
                }
            }
            else
            {
                session["LOGON_VALID"] = ldap_out;
                session["LOGON_ERROR"] = "Custom account details are not entered. Press Back to re-enter.";
                return ActionResult.NotExecuted;
            }
        }

        [CustomAction]
        public static ActionResult CopyHomeSyncConfig(Session session)
        {
            // CustomActionData is a folder path without a trailing separator, because "\" is added
            // before the fixed name. A temp file whose name contains "_ElvaRiaHomeSyncConfig" is
            // moved to ElvaRiaHomeSyncConfig.xml only when that file is absent. If several temp
            // files match, the first one listed wins and the rest are deleted.
            string path = session["CustomActionData"];
            string[] files = Directory.GetFiles(path);
            foreach (string f in files)
            {
                string fileName = System.IO.Path.GetFileName(f);
                string targetFile = path + "\\ElvaRiaHomeSyncConfig.xml";
                // If the file is not existing in the target location and the file contains the right name
                if (!File.Exists(targetFile) && fileName.Contains("_ElvaRiaHomeSyncConfig"))
                {
                    File.Copy(f, targetFile);
                    File.Delete(f);
                }

                // if the file already exists (by an admin) in the target folder, then remove the temp file overwriting it.
                if (File.Exists(targetFile) && fileName.Contains("_ElvaRiaHomeSyncConfig"))
                {
                    // This check also fires right after a move, when the source has already been
                    // deleted. File.Delete does not throw for a missing file. The fixed-name
                    // target itself never matches the underscore pattern, so it is never removed
                    // here.
                    File.Delete(f);
                }
            }
            return ActionResult.Success;
        }

        [CustomAction]
        public static ActionResult SearchHomeSyncConfig(Session session)
        {
            session["LOG1"] = "Look for ElvaRiaHomeSyncConfig.xml in user target directory..";
            // HOMESYNCCONFIGFOUND becomes "1" or "0" only when the install folder exists.
            // Otherwise it keeps any earlier value. LOG1 to LOG3 are trace properties that show
            // how far the action got.
            string installLocation = session["RENVOVELINSTALLLOCATION"];
            string targetFile = installLocation + "\\ElvaRiaHomeSyncConfig.xml";

            if (Directory.Exists(installLocation))
            {
                session["LOG2"] = "Directory exists";
                if (!File.Exists(targetFile))
                {
                    session["HOMESYNCCONFIGFOUND"] = "0";
                }

                if (File.Exists(targetFile))
                {
                    session["HOMESYNCCONFIGFOUND"] = "1";
                }
                session["LOG3"] = "actions executed.";
            }
            return ActionResult.Success;
        }

        [CustomAction]
        public static ActionResult SetLocalCachePath(Session session)
        {
            if (session == null)
                throw new ArgumentNullException("session");

            try
            {
                // The prefix test is case-sensitive. With install "C:\App\" and data "C:\App\Data"
                // nothing is set. With data "D:\Data", LOCALCACHEPATHINSTALLLOCATION becomes
                // "D:\Data\ElvaRiaLocalCache". A missing data path throws inside the try and
                // returns NotExecuted.
                string installLocation = session["RENVOVELINSTALLLOCATION"];
                string dataPath = session["ELVARIADATAPATHINSTALLLOCATION"];
                
                // Local cache resource folder is running from install location so no need to set local cache path 
                if (dataPath.StartsWith(installLocation))
                {
                    return ActionResult.Success;
                }
                
                string cachePath = Path.Combine(dataPath, "ElvaRiaLocalCache");
                session["LOCALCACHEPATHINSTALLLOCATION"] = cachePath;
                session.Log("Local cache path has been set based on the user-defined data path.");
            }
            catch (Exception ex)
            {
                session.Log("Exception in SetLocalCachePath(): {0}", ex.ToString());
                return ActionResult.NotExecuted;
            }

            return ActionResult.Success;
        }

        [CustomAction]
        public static ActionResult ValidatePublisherServerInstance(Session session)
        {
            string cacheServerAddress = null;

            if (session == null)
                throw new ArgumentNullException("session");

            try
            {
                // The outputs are reset first. SERVER_INSTANCE_VALIDATION turns "True" only on the
                // two success paths, and "NO_ERROR" marks a result with no message.
                session["SERVER_INSTANCE_VALIDATION"] = "False";
                session["SERVER_INSTANCE_VALIDATION_ERROR"] = "NO_ERROR";
                session["SERVER_INSTANCE_VALIDATION_ERROR_FOOTER"] = string.Empty;

                string activationKey = session["ACTIVATION_KEY"];
                if (activationKey != null)
                {
                    activationKey = activationKey.Trim();
                }

                if (string.IsNullOrEmpty(activationKey))
                {
                    session["SERVER_INSTANCE_VALIDATION_ERROR"] = string.Format(
                        @"Activation key is required to proceed the installation.{0}{0}Please contact your IT staff to obtain the activation key in order to continue the installation.",
                        Environment.NewLine);
                    session["SERVER_INSTANCE_VALIDATION_ERROR_FOOTER"] = "Alternatively you can contact ElvaRia to obtain one.";
                    return ActionResult.NotExecuted;
                }

                // The key must be exactly eight characters from 0 to 9 and uppercase A to F.
                // "1A2B3C4D" passes, while "1a2b3c4d" and the seven-character "1A2B3C4" fail.
                // Surrounding spaces are trimmed before the test.
                Regex regexActivationKey = new Regex("^[0-9A-F]{8}$");
                if (!regexActivationKey.IsMatch(activationKey))
                {
                    session["SERVER_INSTANCE_VALIDATION_ERROR"] = string.Format(
                        @"Activation key should contain only digits (0 to 9) and letters (A to F) and be 8 characters long.{0}{0}Please contact your IT staff to obtain the activation key in order to continue the installation.", 
                        Environment.NewLine);
                    session["SERVER_INSTANCE_VALIDATION_ERROR_FOOTER"] = "Alternatively you can contact ElvaRia to obtain one.";
                    return ActionResult.NotExecuted;
                }
                activationKey = activationKey.ToUpper();

                string errDesc = string.Empty;
                string errFooter = string.Empty;
                // The steps run in a fixed order: decrypt the account details from the licence
                // data, fetch the account settings from the web service, read the local host names
                // and addresses, then either claim or compare the cache server location. Each
                // failure writes its own message and footer.
                string homeAccountDetails = GetHomeAccountDetails(activationKey, session, out errDesc, out errFooter);
                if (string.IsNullOrEmpty(homeAccountDetails))
                {
                    session["SERVER_INSTANCE_VALIDATION_ERROR"] = errDesc;
                    session["SERVER_INSTANCE_VALIDATION_ERROR_FOOTER"] = errFooter;
                    return ActionResult.NotExecuted;
                }

                Settings homeSecuritySettings = GetCacheServerLocation(homeAccountDetails, session);
                if (homeSecuritySettings == null || homeSecuritySettings.Options == null)
                {
                    session["SERVER_INSTANCE_VALIDATION_ERROR"] = string.Format(
                        "Failed to retrieve the registered server location from ElvaRia Online.{0}{0}Please ensure the network connectivity is available and try again.",
                        Environment.NewLine);
                    session["SERVER_INSTANCE_VALIDATION_ERROR_FOOTER"] = "Please contact ElvaRia Support team on how to resolve this issue.";
                    return ActionResult.NotExecuted;
                }
                cacheServerAddress = homeSecuritySettings.Options.CacheServerLocation;
                // A null location is treated as invalid. An empty string instead means no cache
                // server is registered yet, and that case is handled below by registering this
                // machine.
                if (cacheServerAddress == null)
                {
                    session["SERVER_INSTANCE_VALIDATION_ERROR"] = string.Format(
                        "Invalid cache server location is retrieved from ElvaRia Online.{0}{0}Please contact ElvaRia Support for assistance.",
                        Environment.NewLine);
                    session["SERVER_INSTANCE_VALIDATION_ERROR_FOOTER"] = "Please contact ElvaRia Support team on how to resolve this issue.";
                    return ActionResult.NotExecuted;
                }

                HostProperties hostInfo = GetLocalHostProperties(session);
                if (hostInfo == null)
                {
                    session["SERVER_INSTANCE_VALIDATION_ERROR"] = string.Format(
                        "Failed to retrieve the local host information.{0}{0}Please ensure the DNS is configured and running properly and try again.",
                        Environment.NewLine);
                    session["SERVER_INSTANCE_VALIDATION_ERROR_FOOTER"] = "If problem persists, please visit our Knowledge Base article by clicking on the button below.";
                    return ActionResult.NotExecuted;
                }

                // An unregistered account is claimed for this machine. Validation succeeds only if
                // the web service accepts the new location.
                if (string.IsNullOrEmpty(cacheServerAddress))
                {
                    bool saveResult = SaveLocalCacheLocation(homeSecuritySettings, homeAccountDetails, hostInfo, session);
                    if (saveResult)
                    {
                        session["SERVER_INSTANCE_VALIDATION"] = "True";
                        return ActionResult.Success;
                    }

                    session["SERVER_INSTANCE_VALIDATION_ERROR"] = string.Format(
                        "The Setup Wizard is unable to save the cache server location to ElvaRia Online.{0}{0}Please ensure the network connectivity is available and try again.",
                        Environment.NewLine);
                    session["SERVER_INSTANCE_VALIDATION_ERROR_FOOTER"] = "Please contact ElvaRia Support team on how to resolve this issue.";
                    return ActionResult.NotExecuted;
                }

                // The stored location matches if it equals the FQDN or the host name, ignoring
                // case, or if it equals one of the local IPv4 addresses exactly. For example,
                // "srv01" matches host name "SRV01".
                if (
                    string.Compare(cacheServerAddress, hostInfo.FullQualifiedDomainName, true) == 0 ||
                    string.Compare(cacheServerAddress, hostInfo.HostName, true) == 0 ||
                    (hostInfo.HostIpAddress != null && hostInfo.HostIpAddress.Contains(cacheServerAddress))
                )
                {
                    session["SERVER_INSTANCE_VALIDATION"] = "True";
                    return ActionResult.Success;
                }

                // On a mismatch, the stored and the local addresses are published for the dialog
                // to show. The action returns NotExecuted with SERVER_INSTANCE_VALIDATION still
                // "False". CURRENT_SERVER_IP falls back to the loopback address.
                session["CACHE_SERVER_LOCATION"] = cacheServerAddress;
                session["CACHE_SERVER_IP"] = GetIpAddress(cacheServerAddress, session);
                session["CURRENT_SERVER_FQDN"] = hostInfo.FullQualifiedDomainName;
                if (hostInfo.HostIpAddress != null)
                {
                    session["CURRENT_SERVER_IP"] = hostInfo.HostIpAddress[0];
                }
                else
                {
                    session["CURRENT_SERVER_IP"] = "127.0.0.1";
                }
                return ActionResult.NotExecuted;
            }
            catch (Exception ex)
            {
                session.Log("Exception in ValidatePublisherServerInstance(): {0}", ex.ToString());
                return ActionResult.NotExecuted;
            }
        }

        private static string GetHomeAccountDetails(string activationKey, Session session, out string errorDescription, out string errorFooter)
        {
            // The process-wide default proxy is replaced first, so every later WebRequest in this
            // process uses the session's proxy settings. The result is the decrypted licence of
            // the product named "Online", which the callers split at the first '-' into account
            // name and password. If the download returns null, the method returns null and both
            // error texts stay empty.
            string homeAccountDetails = null;
            errorDescription = string.Empty;
            errorFooter = string.Empty;
            try
            {
                //use proxy settings from the IE's
                WebRequest.DefaultWebProxy = GetCurrentProxy(session);

                ActivateData activateData = ActivateDataDownloader.GetData(activationKey);

                if (activateData != null)
                {
                    // SingleOrDefault throws if more than one "Online" licence is present. That
                    // exception, like the one for an empty result, lands in the general catch as
                    // an unknown error.
                    ProductLicense onlineProductLicense =
                        activateData.ProductLicenses.SingleOrDefault(l => l.Product == "Online");
                    if (onlineProductLicense != null && !string.IsNullOrEmpty(onlineProductLicense.License))
                    {
                        homeAccountDetails = Encryption.Decrypt(onlineProductLicense.License);
                    }

                    if (string.IsNullOrEmpty(homeAccountDetails))
                    {
                        throw new Exception("The returned homeAccountDetails was empty.");
                    }
                }
            }
            catch (System.ServiceModel.FaultException fe)
            {
                session.Log("FaultException in GetHomeAccountDetails(): {0}", fe.ToString());
                // The fault code name selects the message by case-insensitive comparison.
                // KeyNotFound and InvalidKey point the user to IT staff, and every other code,
                // including none, gets the server-error text.
                string errorCode = fe.Code.Name ?? string.Empty;
                if (errorCode.Equals("KeyNotFound", StringComparison.CurrentCultureIgnoreCase))
                {
                    errorDescription = string.Format(
                        "Activation key was not found in the server.{0}{0}Please contact your IT staff to obtain a valid activation key in order to continue the installation.",
                        Environment.NewLine);
                    errorFooter = "Alternatively you can contact ElvaRia to obtain one.";
                    session.Log("KeyNotFound FaultException in GetHomeAccountDetails");
                }
                else if (errorCode.Equals("InvalidKey", StringComparison.CurrentCultureIgnoreCase))
                {
                    errorDescription = string.Format(
                        "Activation key is invalid.{0}{0}Please contact your IT staff to obtain a valid activation key in order to continue the installation.",
                        Environment.NewLine);
                    errorFooter = "Alternatively you can contact ElvaRia to obtain one.";
                    session.Log("InvalidKey FaultException in GetHomeAccountDetails()");
                }
                else if (errorCode.Equals("ServerError", StringComparison.CurrentCultureIgnoreCase))
                {
                    errorDescription = string.Format(
                        "There might be an error in ElvaRia licensing server.{0}{0}Please try again later or contact ElvaRia support to address this issue.",
                        Environment.NewLine);
                    errorFooter = "Please contact ElvaRia Support on how to resolve this issue.";
                    session.Log("ServerError FaultException in GetHomeAccountDetails()");
                }
                else if (errorCode.Equals("UnknownServerError", StringComparison.CurrentCultureIgnoreCase))
                {
                    errorDescription = string.Format(
                        "There might be an error in ElvaRia licensing server.{0}{0}Please try again later or contact ElvaRia support to address this issue.",
                        Environment.NewLine);
                    errorFooter = "Please contact ElvaRia Support on how to resolve this issue.";
                    session.Log("UnknownServerError FaultException in GetHomeAccountDetails()");
                }
                else
                {
                    errorDescription = string.Format(
                        "There might be an error in ElvaRia licensing server.{0}{0}Please try again later or contact ElvaRia support to address this issue.",
                        Environment.NewLine);
                    errorFooter = "Please contact ElvaRia Support on how to resolve this issue.";
                    session.Log("No error code was returned by licencing server in GetHomeAccountDetails()");
                }
            }
            catch (System.ServiceModel.EndpointNotFoundException eex)
            {
                // A proxy that needs credentials is recognised only by "407" appearing in the
                // message of the inner WebException. Any other endpoint failure is reported as no
                // connection.
                WebException webEx = eex.InnerException as WebException;
                // The proxy needs credentials before the request can be processed.
                if (webEx != null && !string.IsNullOrWhiteSpace(webEx.Message)
                        && webEx.Message.Contains("407"))
                {
                    errorDescription = "There was a problem with authenticating with your internet proxy server.";
                    errorFooter = "Please contact your IT staff to check proxy server credentials.";
                    session.Log("WebException in GetHomeAccountDetails(): {0}", eex.ToString());
                    return homeAccountDetails;
                }
                errorDescription = "Couldn't connect to ElvaRia server. Please check your network connection or proxy server to ensure that the Internet connectivity is available and try again.";
                errorFooter = "Please contact ElvaRia Support on how to resolve this issue.";
                session.Log("EndpointNotFoundException in GetHomeAccountDetails(): {0}", eex.ToString());
            }
            catch (Exception ex)
            {
                errorDescription = "An unknown error occurred. Details of error has been logged. Please check your log file for more information.";
                errorFooter = "Please contact ElvaRia Support team on how to resolve this issue.";
                session.Log("Exception in GetHomeAccountDetails(): {0}", ex.ToString());
            }
            return homeAccountDetails;
        }

        private static Settings GetCacheServerLocation(string homeAccountDetails, Session session)
        {
            Settings settings = null;
            try
            {
                // The split happens only at the first '-', so the password may contain dashes:
                // "acct-pa-ss" gives "acct" and "pa-ss". A string with no usable second part, such
                // as "-x", leaves one token. Reading tokens[1] then throws, and the method returns
                // null.
                string[] tokens = homeAccountDetails.Split(new char[] { '-' }, 2, StringSplitOptions.RemoveEmptyEntries);
                string username = tokens[0];
                string password = tokens[1];
                
                wsAdmin homeAdmin = new wsAdmin();
                homeAdmin.Proxy = GetCurrentProxy(session);
                settings = homeAdmin.ValidateAccountForLibrary(username, password);
            }
            catch (Exception ex)
            {
                session.Log("Exception in GetCacheServerLocation(): {0}", ex.ToString());
            }
            return settings;
        }

        private static HostProperties GetLocalHostProperties(Session session)
        {
            HostProperties hostProperties = null;
            try
            {
                hostProperties = new HostProperties();
                // The FQDN comes from resolving the local host name through DNS, and only IPv4
                // addresses are kept. Host and domain names come from the IP global properties. On
                // an exception the partly filled object is returned, not null, so null only
                // appears if construction itself fails.
                IPHostEntry iphe = Dns.GetHostEntry(Dns.GetHostName());
                hostProperties.FullQualifiedDomainName = iphe.HostName;
                hostProperties.HostIpAddress = iphe.AddressList
                    .Where(ip => ip.AddressFamily == System.Net.Sockets.AddressFamily.InterNetwork)
                    .Select(ip => ip.ToString())
                    .ToList();
                var ipGlobalProperties = System.Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties();
                hostProperties.DomainName = ipGlobalProperties.DomainName;
                hostProperties.HostName = ipGlobalProperties.HostName;
            }
            catch (Exception ex)
            {
                session.Log("Exception in GetLocalHostProperties(): {0}", ex.ToString());
            }
            return hostProperties;
        }

        private static bool SaveLocalCacheLocation(Settings homeSecuritySettings, string homeAccountDetails, HostProperties hostInfo, Session session)
        {
            bool result = false;
            try
            {
                string[] tokens = homeAccountDetails.Split(new char[] { '-' }, 2, StringSplitOptions.RemoveEmptyEntries);
                string username = tokens[0];
                string password = tokens[1];
                string currentServerLocation = null;

                // The location saved online prefers the FQDN, then the first IPv4 address, then
                // the loopback address.
                if (!string.IsNullOrEmpty(hostInfo.FullQualifiedDomainName))
                {
                    currentServerLocation = hostInfo.FullQualifiedDomainName;
                }
                else if (hostInfo.HostIpAddress != null)
                {
                    currentServerLocation = hostInfo.HostIpAddress[0];
                }
                else
                {
                    currentServerLocation = "127.0.0.1";
                }

                // The allowed referrer URLs are copied and sorted with the default string comparer
                // before they are sent back.
                List<string> referrers = new List<string>();
                if (homeSecuritySettings.Referrers != null)
                {
                    referrers.Clear();
                    foreach (Referrer r in homeSecuritySettings.Referrers.Allowed)
                    {
                        referrers.Add(r.Url);
                    }
                }
                //sort the referrers
                referrers.Sort();
                string[] referrerARR = referrers.ToArray();

                wsAdmin homeAdmin = new wsAdmin();
                homeAdmin.Proxy = GetCurrentProxy(session);
                // The existing referrer, anonymous and cache options are sent back unchanged, so
                // only the server location changes.
                result = homeAdmin.SecuritySettingsForLibraryV2(
                    username, password,
                    homeSecuritySettings.Options.IsReferrerEnabled,
                    homeSecuritySettings.Options.IsAnonymousEnabled, referrerARR,
                    homeSecuritySettings.Options.IsCacheEnabled,
                    currentServerLocation);
                if (result)
                {
                    // The registry copy is written only after the web service accepts the change.
                    // A registry failure is logged, but the method still reports success.
                    if (!SaveLocalCacheLocationToRegistry(currentServerLocation, session))
                    {
                        session.Log("Failed to save the cache server location to the registry!");
                    }
                }
            }
            catch (Exception ex)
            {
                session.Log("Exception in SaveLocalCacheLocationToOnline(): {0}", ex.ToString());
            }
            return result;
        }

        private static bool SaveLocalCacheLocationToRegistry(string cacheServerAddress, Session session)
        {
            bool result = false;
            try
            {
                // The address is stored as CacheServerAddress under the Home key, which is created
                // if needed. An empty address returns false without writing.
                using (RegistryKey regKey = Registry.LocalMachine.CreateSubKey(@"Software\ElvaRia\ElvaRia Home"))
                {
                    if (regKey != null && !string.IsNullOrEmpty(cacheServerAddress))
                    {
                        regKey.SetValue("CacheServerAddress", cacheServerAddress);
                        result = true;
                    }
                }
            }
            catch (Exception ex)
            {
                session.Log("Exception in SaveLocalCacheLocationToRegistry(): {0}", ex.ToString());
            }
            return result;
        }

        [CustomAction]
        public static ActionResult ValidateProxySettings(Session session)
        {
            bool enableProxy = false;
            bool useManualProxy = true;
            bool authenticationRequired = false;
            if (session == null)
                throw new ArgumentNullException("session");

            try
            {
                session["PROXY_VALIDATION"] = "False";
                session["PROXY_VALIDATION_ERROR"] = "NO_ERROR";

                // ENABLE_PROXY and USER_AUTHENTICATION_REQUIRED count as on for any non-empty
                // value. Manual mode needs MANUAL_PROXY_ENABLED to be exactly "1"; anything else
                // means an automatic script. GetCurrentProxy reads these properties the same way.
                if (!string.IsNullOrEmpty(session["ENABLE_PROXY"]))
                {
                    enableProxy = true;
                }
                if (session["MANUAL_PROXY_ENABLED"] != "1")
                {
                    useManualProxy = false;
                }
                if (!string.IsNullOrEmpty(session["USER_AUTHENTICATION_REQUIRED"]))
                {
                    authenticationRequired = true;
                }
                string testWebSite = session["ELVARIA_WEBSITE"];
                
                // With the proxy disabled, no connection test is made at all.
                if (!enableProxy)
                {
                    session["PROXY_VALIDATION"] = "True";
                    session.Log("Proxy settings is disabled. And no validation is required.");
                    return ActionResult.Success;
                }

                if (useManualProxy)
                {
                    if (string.IsNullOrEmpty(session["MANUAL_PROXY_ADDRESS"]) ||
                        string.IsNullOrEmpty(session["MANUAL_PROXY_PORT"]))
                    {
                        session["PROXY_VALIDATION_ERROR"] =
                            @"Proxy server address and port number cannot be empty. Please specify a HTTP proxy with the applicable port number and then try again.";
                        return ActionResult.NotExecuted;
                    }
                }
                else
                {
                    if (string.IsNullOrEmpty(session["AUTO_PROXY_ADDRESS"]))
                    {
                        session["PROXY_VALIDATION_ERROR"] =
                            @"Automatic proxy server address can not be empty. Please specify an automatic proxy server address and try again.";
                        return ActionResult.NotExecuted;
                    }
                }

                if (authenticationRequired)
                {
                    if (string.IsNullOrEmpty(session["PROXY_USER_NAME"]) ||
                        string.IsNullOrEmpty(session["PROXY_PASSWORD"]))
                    {
                        session["PROXY_VALIDATION_ERROR"] =
                            @"User name and password cannot be empty. Please specify the user name and password if the proxy server requires user authentication and try again.";
                        return ActionResult.NotExecuted;
                    }
                }
                
                // The user's proxy is tried first. If it fails, the system proxy is tried. Only
                // when both fail does validation fail, and the message then carries the system
                // proxy's error.
                IWebProxy proxy = GetCurrentProxy(session);
                string error = TestProxyConnection(proxy, testWebSite);
                if (string.Compare(error, "NO_ERROR", true) != 0)
                {
                    //test default proxy
                    string sysError = TestProxyConnection(WebRequest.GetSystemWebProxy(), testWebSite);
                    if (string.Compare(sysError, "NO_ERROR", true) != 0)
                    {
                        session["PROXY_VALIDATION_ERROR"] = string.Format(
                            @"Proxy validation failed on both user specified proxy settings and system default proxy settings.{0}{1}", 
                            Environment.NewLine, sysError);
                        return ActionResult.NotExecuted;
                    }
                    // USE_SYSTEM_PROXY makes every later GetCurrentProxy call return the system
                    // proxy and ignore the manual or script settings.
                    session["USE_SYSTEM_PROXY"] = "1";
                }
                session["PROXY_VALIDATION"] = "True";
                session.Log("{0} is accessible with current proxy settings.", testWebSite);
            }
            catch (Exception ex)
            {
                session.Log("Exception in ValidateProxySettings(): {0}", ex.ToString());
                return ActionResult.NotExecuted;
            }
            return ActionResult.Success;
        }

        private static IWebProxy GetCurrentProxy(Session session)
        {
            bool enableProxy = false;
            bool bypassOnLocal = false;
            bool useManualProxy = true;
            bool authenticationRequired = false;
            bool useSystemProxy = false;
            IWebProxy proxy = null;
            ZalroNexObjectEx zalroNex = null;
            // Slashes and spaces are trimmed from the manual address, so " proxyhost/ " with port
            // "8080" becomes "proxyhost:8080". On any exception the method logs and returns null.
            // When a caller assigns a null proxy, requests go out directly.
            char[] charsToTrim = {' ', '\\', '/'};
            try
            {
                if (!string.IsNullOrEmpty(session["ENABLE_PROXY"]))
                {
                    enableProxy = true;
                }
                if (!string.IsNullOrEmpty(session["ENABLE_BYPASS_LOCAL"]))
                {
                    bypassOnLocal = true;
                }
                if (session["MANUAL_PROXY_ENABLED"] != "1")
                {
                    useManualProxy = false;
                }
                if (!string.IsNullOrEmpty(session["USER_AUTHENTICATION_REQUIRED"]))
                {
                    authenticationRequired = true;
                }
                if (session["USE_SYSTEM_PROXY"] == "1")
                {
                    useSystemProxy = true;
                }
                string userName = session["PROXY_USER_NAME"];
                string password = session["PROXY_PASSWORD"];
                zalroNex = new ZalroNexObjectEx();

                // The order of preference is: disabled, then a proxy object from the helper that
                // applies none; system proxy if validation chose it; then the manual address, or
                // the automatic script with optional credentials.
                if (enableProxy)
                {
                    if (useSystemProxy)
                    {
                        proxy = WebRequest.GetSystemWebProxy();
                    }
                    else
                    {
                        if (useManualProxy)
                        {
                            string webProxy = string.Format("{0}:{1}",
                                session["MANUAL_PROXY_ADDRESS"].Trim(charsToTrim),
                                session["MANUAL_PROXY_PORT"].Trim());
                            proxy = new WebProxy(webProxy, bypassOnLocal);
                            if (authenticationRequired)
                            {
                                proxy.Credentials = GetNetworkCredential(userName, password, session);
                            }
                        }
                        else
                        {
                            string settingFile = session["AUTO_PROXY_ADDRESS"];
                            NetworkCredential credential = null;
                            if (authenticationRequired)
                            {
                                credential = GetNetworkCredential(userName, password, session);
                            }
                            proxy = zalroNex.GetAutoConfiguratedProxy(settingFile, bypassOnLocal, null, credential);
                        }
                    }
                }
                else
                {
                    proxy = zalroNex.GetEmptyProxy();
                }
            }
            catch (Exception ex)
            {
                session.Log("Exception in GetCurrentProxy(): {0}", ex.ToString());
            }
            return proxy;
        }

        private static NetworkCredential GetNetworkCredential(string userName, string password, Session session)
        {
            string domain = string.Empty;
            string name = string.Empty;
            NetworkCredential credential = null;
            try
            {
                string[] tokens = userName.Split(new char[] { '\\' });
                if (tokens.Length == 2)
                {
                    domain = tokens[0].Trim();
                    name = tokens[1].Trim();
                }
                else
                {
                    name = userName;
                }

                if (domain.Length > 0)
                {
                    credential = new NetworkCredential(name, password, domain);
                }
                else
                {
                    credential = new NetworkCredential(name, password);
                }
            }
            catch (Exception ex)
            {
                session.Log("Exception in GetNetworkCredential(): {0}", ex.ToString());
            }
            return credential;
        }

        private static string TestProxyConnection(IWebProxy proxy, string testWebsite)
        {
            string returnVal = "NO_ERROR";
            HttpWebRequest request = null;

            try
            {
                // A single GET with a 5-second timeout and no keep-alive. The result is "NO_ERROR"
                // or a message text, so callers compare strings rather than catch exceptions.
                var url = new Uri(testWebsite);
                request = (HttpWebRequest)WebRequest.Create(url);
                request.Timeout = 5000;
                request.Proxy = proxy;
                request.KeepAlive = false;
                using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
                {
                    returnVal = GetStatusMessage(response.StatusCode, testWebsite);
                }
            }
            catch (WebException we)
            {
                // Error statuses arrive as WebException with a response and are mapped the same
                // way as normal responses. Failures with no response, such as DNS or timeout,
                // return the inner or outer exception message.
                if (we.Response != null)
                {
                    returnVal = GetStatusMessage(((HttpWebResponse)we.Response).StatusCode, testWebsite);
                }
                else if (we.InnerException != null)
                {
                    returnVal = we.InnerException.Message;
                }
                else
                {
                    returnVal = we.Message;
                }
            }
            catch (Exception ex)
            {
                returnVal = ex.Message;
            }
            return returnVal;
        }

        private static string GetStatusMessage(HttpStatusCode statusCode, string testWebSite)
        {
            if (statusCode == HttpStatusCode.BadGateway)
            {
                return string.Format("Fail to connect to {0}. Remote web service may not be available.",
                    testWebSite);
            }

            if (statusCode == HttpStatusCode.ProxyAuthenticationRequired)
            {
                return string.Format("Fail to connect to {0}. Proxy authentication is required.", testWebSite);
            }

            // 502 and 407 have their own wording. Any other status outside 200 to 299 names the
            // status through the enum's name: a 404 gives "...The returned HTTP Status code is
            // NotFound."
            if ((int) statusCode < 200 || (int) statusCode >= 300)
            {
                return string.Format("Fail to connect to {0}. The returned HTTP Status code is {1}.",
                    testWebSite, statusCode.ToString());
            }

            return "NO_ERROR";
        }

        private static string GetIpAddress(string serverName, Session session)
        {
            string ipAddress = null;
            try
            {
                if (!string.IsNullOrEmpty(serverName))
                {
                    IPAddress ipAddr;
                    // A literal address is returned unchanged, even an IPv6 one. A name is
                    // resolved to its first IPv4 address. No IPv4 address, or a failed lookup,
                    // gives null.
                    if (IPAddress.TryParse(serverName, out ipAddr))
                    {
                        ipAddress = serverName;
                    }
                    else
                    {
                        IPHostEntry iphe = Dns.GetHostEntry(serverName);
                        var ipStrings = iphe.AddressList
                            .Where(ip => ip.AddressFamily == System.Net.Sockets.AddressFamily.InterNetwork)
                            .Select(ip => ip.ToString());
                        if (ipStrings != null)
                        {
                            ipAddress = ipStrings.FirstOrDefault();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                session.Log("Exception in GetIpAddress(): {0}", ex.ToString());
            }
            return ipAddress;
        }

        [CustomAction]
        public static ActionResult DisableProxySettings(Session session)
        {
            if (session == null)
                throw new ArgumentNullException("session");

            try
            {
                // Clearing ENABLE_PROXY makes both validation and GetCurrentProxy treat the proxy
                // as disabled. The address, port and credential properties are kept.
                session["ENABLE_PROXY"] = null;
                session.Log("The proxy settings is disabled due to user action.");
            }
            catch (Exception ex)
            {
                session.Log("Exception in DisableProxy(): {0}", ex.ToString());
                return ActionResult.NotExecuted;
            }
            return ActionResult.Success;
        }

        [CustomAction]
        public static ActionResult SaveProxySettingsToRegistry(Session session)
        {
            bool enableProxy = false;
            bool bypassOnLocal = false;
            bool useAutoConfiguredProxy = false;
            bool authenticationRequired = false;
            ZalroNexObjectEx zalroNex = null;
            CvCredentialController credController = null;
            string userName = string.Empty;
            string password = string.Empty;
            char[] charsToTrim = { ' ', '\\', '/' };

            if (session == null)
                throw new ArgumentNullException("session");

            try
            {
                // The registry keeps an auto-configured flag, so MANUAL_PROXY_ENABLED is stored
                // inverted: any value other than "1" saves auto mode.
                // LoadProxySettingsFromRegistry reverses this.
                if (!string.IsNullOrEmpty(session["ENABLE_PROXY"]))
                {
                    enableProxy = true;
                }
                if (!string.IsNullOrEmpty(session["ENABLE_BYPASS_LOCAL"]))
                {
                    bypassOnLocal = true;
                }
                if (session["MANUAL_PROXY_ENABLED"] != "1")
                {
                    useAutoConfiguredProxy = true;
                }
                if (!string.IsNullOrEmpty(session["USER_AUTHENTICATION_REQUIRED"]))
                {
                    authenticationRequired = true;
                }
                zalroNex = new ZalroNexObjectEx();
                zalroNex.SetLibraryProxyEnableStatus(enableProxy);
                zalroNex.SetProxyBypassOnLocalStatus(bypassOnLocal);
                // The manual host and port are saved even in auto mode. A missing property makes
                // Trim throw, and the action returns NotExecuted.
                zalroNex.SetLibraryProxyHost(session["MANUAL_PROXY_ADDRESS"].Trim(charsToTrim));
                zalroNex.SetLibraryProxyPort(session["MANUAL_PROXY_PORT"].Trim());
                zalroNex.SetAutoConfiguredProxyEnabledStatus(useAutoConfiguredProxy);
                zalroNex.SetAutoConfiguredScriptFilePath(session["AUTO_PROXY_ADDRESS"]);
                credController = new CvCredentialController();
                // When no authentication is required, empty strings are passed as the credential.
                // On load, an empty user name reads back as no authentication.
                if (authenticationRequired)
                {
                    userName = session["PROXY_USER_NAME"];
                    password = session["PROXY_PASSWORD"];
                }
                credController.SetLibraryPlainCredential(userName, password);
                session.Log("The proxy settings are successfully saved into the registry.");
            }
            catch (Exception ex)
            {
                session.Log("Exception in SaveProxySettingsToRegistry(): {0}", ex.ToString());
                return ActionResult.NotExecuted;
            }
            return ActionResult.Success;
        }

        [CustomAction]
        public static ActionResult LoadProxySettingsFromRegistry(Session session)
        {
            bool enableProxy = false;
            bool bypassOnLocal = false;
            bool useManualProxy = true;
            bool authenticationRequired = false;
            ZalroNexObjectEx zalroNex = null;

            if (session == null)
                throw new ArgumentNullException("session");

            try
            {
                zalroNex = new ZalroNexObjectEx();
                enableProxy = zalroNex.IsLibraryProxyEnabled();
                bypassOnLocal = zalroNex.IsProxyBypassOnLocal();
                // Despite the variable name, this holds the auto-configured flag. True maps to
                // MANUAL_PROXY_ENABLED "0" and false maps to "1". Flags that are off leave their
                // properties untouched rather than clearing them.
                useManualProxy = zalroNex.IsAutoConfiguratedProxyEnabled();

                if (enableProxy)
                {
                    session["ENABLE_PROXY"] = "1";
                }
                if (bypassOnLocal)
                {
                    session["ENABLE_BYPASS_LOCAL"] = "1";
                }
                if (useManualProxy)
                {
                    session["MANUAL_PROXY_ENABLED"] = "0";
                }
                else
                {
                    session["MANUAL_PROXY_ENABLED"] = "1";
                }
                session["MANUAL_PROXY_ADDRESS"] = zalroNex.GetLibraryProxyHost();
                session["MANUAL_PROXY_PORT"] = zalroNex.GetLibraryProxyPort();
                session["AUTO_PROXY_ADDRESS"] = zalroNex.GetAutoConfiguredScriptFilePath();

                using (CvCredentialController credController = new CvCredentialController())
                {
                    NetworkCredential credential = credController.GetLibraryPlainCredential();
                    // Authentication counts as required whenever a stored user name exists.
                    if (credential != null && !string.IsNullOrEmpty(credential.UserName))
                    {
                        authenticationRequired = true;
                    }

                    if (authenticationRequired)
                    {
                        session["USER_AUTHENTICATION_REQUIRED"] = "1";
                    }

                    if (credential != null)
                    {
                        if (!string.IsNullOrEmpty(credential.Domain))
                        {
                            session["PROXY_USER_NAME"] = string.Format("{0}\\{1}", credential.Domain,
                                credential.UserName);
                        }
                        else
                        {
                            session["PROXY_USER_NAME"] = credential.UserName;
                        }
                        session["PROXY_PASSWORD"] = credential.Password;
                    }
                }
                session.Log("The proxy settings are successfully loaded from the registry.");
            }
            catch (Exception ex)
            {
                session.Log("Exception in LoadProxySettingsFromRegistry(): {0}", ex.ToString());
                return ActionResult.NotExecuted;
            }
            return ActionResult.Success;
        }
        
        [CustomAction]
        public static ActionResult RunActivationTask(Session session)
        {
            string activationResult = "NO_ERROR";
            if (session == null)
                throw new ArgumentNullException("session");

            try
            {
                session["SERVER_ACTIVATION_COMPLETE"] = "False";
                session["SERVER_ACTIVATION_ERROR"] = "NO_ERROR";

                // The key is only checked for presence and uppercased here. It is not checked
                // against the 8-character hex pattern.
                string activationKey = session["ACTIVATION_KEY"];
                if (string.IsNullOrEmpty(activationKey))
                {
                    session["SERVER_ACTIVATION_ERROR"] = string.Format(
                        @"Unable to activate the ElvaRia Publisher Service due to invalid activation key.{0}{0}You can activate it after installation by going to Help->Activation Wizard.", 
                        Environment.NewLine);
                    return ActionResult.NotExecuted;
                }
                activationKey = activationKey.ToUpper();

                // The steps run in order: download, Library licence, Online licence, Access
                // Manager licence, then the activation file. The first failure stops the chain,
                // and registry values already written by earlier steps are kept.
                ActivateData activationData = DownloadLicence(activationKey, session);
                if (activationData == null)
                {
                    session["SERVER_ACTIVATION_ERROR"] = 
                        string.Format(@"Unable to download the licence file for the given activation key({0}).{1}{1}You can activate it after installation by going to Help->Activation Wizard.",
                        activationKey, Environment.NewLine);
                    return ActionResult.NotExecuted;
                }

                activationResult = RegisterLibraryLicence(activationData, session);
                if (string.Compare(activationResult, "NO_ERROR", true) != 0)
                {
                    // Each helper returns text without a final period, which this format adds.
                    // "Unable to register the Access Manager licence due to an error" thus gets
                    // its full stop before the Help hint.
                    session["SERVER_ACTIVATION_ERROR"] = string.Format(
                        @"{0}.{1}{1}You can activate it after installation by going to Help->Activation Wizard.", activationResult, Environment.NewLine);
                    return ActionResult.NotExecuted;
                }

                activationResult = RegisterOnlineLicence(activationData, session);
                if (string.Compare(activationResult, "NO_ERROR", true) != 0)
                {
                    session["SERVER_ACTIVATION_ERROR"] = string.Format(
                        @"{0}.{1}{1}You can activate it after installation by going to Help->Activation Wizard.", activationResult, Environment.NewLine);
                    return ActionResult.NotExecuted;
                }

                activationResult = RegisterAccessManagerLicence(activationData, session);
                if (string.Compare(activationResult, "NO_ERROR", true) != 0)
                {
                    session["SERVER_ACTIVATION_ERROR"] = string.Format(
                        @"{0}.{1}{1}You can activate it after installation by going to Help->Activation Wizard.", activationResult, Environment.NewLine);
                    return ActionResult.NotExecuted;
                }

                // The downloaded activation data is saved as activation.cvlic in the install
                // folder.
                string installLocation = session["RENVOVELINSTALLLOCATION"];
                string activationLicenceFile = Path.Combine(installLocation, "activation.cvlic");
                activationResult = RegisterActivationKey(activationData, activationLicenceFile, session);
                if (string.Compare(activationResult, "NO_ERROR", true) != 0)
                {
                    session["SERVER_ACTIVATION_ERROR"] = string.Format(
                        @"{0}.{1}{1}You can activate it after installation by going to Help->Activation Wizard.", activationResult, Environment.NewLine);
                    return ActionResult.NotExecuted;
                }
                session["SERVER_ACTIVATION_COMPLETE"] = "True";
            }
            catch (Exception ex)
            {
                session.Log("Exception in ValidatePublisherServerInstance(): {0}", ex.ToString());
                return ActionResult.NotExecuted;
            }
            return ActionResult.Success;
        }

        private static ActivateData DownloadLicence(string activationKey, Session session)
        {
            ActivateData result = null;
            try
            {
                // The list of supported libraries is looked up by the customer's country, then the
                // content libraries are attached to the data. Any failure, including a null
                // download, is logged and gives null.
                ActivateData activateData = ActivateDataDownloader.GetData(activationKey);
                string[] countries = ActivateDataDownloader.GetSupportedLibraries(activateData.CustomInfo.Country);
                activateData.ContentLibraries = ActivateDataDownloader.GetContentLibraries(countries);
                result = activateData;
            }
            catch (Exception ex)
            {
                session.Log("Exception in DownloadLicence(): {0}", ex.ToString());
            }
            return result;
        }

        private static string RegisterLibraryLicence(ActivateData activationData, Session session)
        {
            string result = "NO_ERROR";
            RegistryKey regKey = null;
            try
            {
                // A licensed entry with a body is decrypted as XML. Its licence_name and
                // licence_key attributes are stored as "School Name" and "License Key". Without
                // such a licence, both values are removed.
                regKey = Registry.LocalMachine.CreateSubKey(@"Software\ElvaRia\ElvaRia Library");
                ProductLicense libLicense = activationData.ProductLicenses.SingleOrDefault(l => l.Product == "Library");
                if (libLicense != null && libLicense.IsLicensed && !string.IsNullOrEmpty(libLicense.License))
                {
                    string licenseXml = Encryption.Decrypt(libLicense.License);
                    XElement xmlDocRoot = XElement.Parse(licenseXml);
                    // A missing attribute casts to null, and SetValue throws on a null value. That
                    // reaches the catch, and the method reports the licence error.
                    regKey.SetValue("School Name", (string)xmlDocRoot.Attribute("licence_name"));
                    regKey.SetValue("License Key", (string)xmlDocRoot.Attribute("licence_key"));
                    // AssemblyID_A is removed in both branches. The false argument stops
                    // DeleteValue from throwing when the value is absent.
                    regKey.DeleteValue("AssemblyID_A", false);
                    session.Log("ElvaRia Publisher licence is registered.");
                }
                else
                {
                    regKey.DeleteValue("School Name", false);
                    regKey.DeleteValue("License Key", false);
                    regKey.DeleteValue("AssemblyID_A", false);
                }
            }
            catch (Exception ex)
            {
                result = "Unable to register the ElvaRia Publisher licence due to an error.";
                session.Log("Exception in RegisterLibraryLicence(): {0}", ex.ToString());
            }
            finally
            {
                if (regKey != null)
                {
                    regKey.Close();
                }
            }
            return result;
        }

        private static string RegisterOnlineLicence(ActivateData activationData, Session session)
        {
            string result = "NO_ERROR";
            RegistryKey regKey = null;
            bool licenseNameAndPasswordNotExist = false;
            try
            {
                regKey = Registry.LocalMachine.CreateSubKey(@"Software\ElvaRia\ElvaRia Home");
                ProductLicense homeLicense = activationData.ProductLicenses.SingleOrDefault(l => l.Product == "Online");

                // The account is written only when neither HomeAccountName nor HomeAccountPassword
                // exists, so an account that is already registered is never replaced.
                string[] valueNames = regKey.GetValueNames();
                valueNames = regKey.GetValueNames();
                licenseNameAndPasswordNotExist =
                    valueNames.Any(
                        n =>
                            string.Equals("HomeAccountName", n, StringComparison.OrdinalIgnoreCase) ||
                            string.Equals("HomeAccountPassword", n, StringComparison.OrdinalIgnoreCase)) == false;

                if (licenseNameAndPasswordNotExist && homeLicense != null && homeLicense.IsLicensed)
                {
                    // The decrypted text is split at the first '-'. The name is stored as is, and
                    // the password is stored in its encrypted base64 form. With no second part, an
                    // empty password is stored.
                    string homeAccountInfo = Encryption.Decrypt(homeLicense.License);
                    string[] tokens = homeAccountInfo.Split(new char[] { '-' }, 2, StringSplitOptions.RemoveEmptyEntries);
                    regKey.SetValue("HomeAccountName", tokens[0]);
                    regKey.SetValue("HomeAccountPassword", tokens.Length == 2 ? new CvCrypto().EncryptTo64BaseString(tokens[1]) : string.Empty);
                    session.Log("ElvaRia Online licence is registered.");
                }
            }
            catch (Exception ex)
            {
                result = "Unable to register the ElvaRia Online licence due to an error.";
                session.Log("Exception in RegisterOnlineLicence(): {0}", ex.ToString());
            }
            finally
            {
                if (regKey != null)
                {
                    regKey.Close();
                }
            }
            return result;
        }

        private static string RegisterAccessManagerLicence(ActivateData activationData, Session session)
        {
            string result = "NO_ERROR";
            RegistryKey regKey = null;
            try
            {
                regKey = Registry.LocalMachine.CreateSubKey(@"Software\ElvaRia\ElvaRia Library");
                // The licence text is stored as received, without decryption, as "LDAP Licence".
                // It is removed when the licence is missing or not licensed. The success message
                // is logged in both cases.
                ProductLicense accessLicense = activationData.ProductLicenses.SingleOrDefault(l => l.Product == "AccessManager");
                if (accessLicense != null && accessLicense.IsLicensed)
                {
                    regKey.SetValue("LDAP Licence", accessLicense.License);
                }
                else
                {
                    regKey.DeleteValue("LDAP Licence", false);
                }
                session.Log("Access Manager licence is registered.");
            }
            catch (Exception ex)
            {
                result = "Unable to register the Access Manager licence due to an error.";
                session.Log("Exception in RegisterAccessManagerLicence(): {0}", ex.ToString());
            }
            finally
            {
                if (regKey != null)
                {
                    regKey.Close();
                }
            }
            return result;
        }

        private static string RegisterActivationKey(ActivateData activationData, string activationFileFullPath, Session session)
        {
            string result = "NO_ERROR";
            try
            {
                // The key goes into the configuration before the file is written. If the save
                // throws, the key stays set and the error message is returned.
                CConfig.ElvaRia.ActivationKey = activationData.CustomInfo.Key;
                activationData.ToXElement().Save(activationFileFullPath);
                session.Log("Activation key and licence file are registered.");
            }
            catch (Exception ex)
            {
                result = "Unable to register the activation key due to an error.";
                session.Log("Exception in RegisterActivationKey(): {0}", ex.ToString());
            }
            return result;
        }

        [CustomAction]
        public static ActionResult DeleteLibraryInstallLocationRegistry(Session session)
        {
            RegistryKey regKey = null;
            if (session == null)
                throw new ArgumentNullException("session");

            try
            {
                // CreateSubKey creates the Library key if it is missing. Deleting with false does
                // not throw when LibraryInstallLocation is absent.
                regKey = Registry.LocalMachine.CreateSubKey(@"Software\ElvaRia\ElvaRia Library");
                regKey.DeleteValue("LibraryInstallLocation", false);
                session.Log("The library installation location registry key is deleted.");
            }
            catch (Exception ex)
            {
                session.Log("Exception in DeleteLibraryInstallLocationRegistry(): {0}", ex.ToString());
                return ActionResult.NotExecuted;
            }
            finally
            {
                if (regKey != null)
                {
                    regKey.Close();
                }
            }
            return ActionResult.Success;
        }

        [CustomAction]
        public static ActionResult ResetSoftwareVersionSentRegistry(Session session)
        {
            if (session == null)
                throw new ArgumentNullException("session");

            try
            {
                // The flag is reset through the configuration layer, so the version report is sent
                // again after this install.
                CConfig.Library.SoftwareVersionSent = false;
                session.Log("The 'SoftwareVersionSent' registry key is reset.");
            }
            catch (Exception ex)
            {
                session.Log("Exception in ResetSoftwareVersionSentRegistry(): {0}", ex.ToString());
                return ActionResult.NotExecuted;
            }
            return ActionResult.Success;
        }

        [CustomAction]
        public static ActionResult ResetManagerRegistry(Session session)
        {
            if (session == null)
                throw new ArgumentNullException("session");

            try
            {
                // The compatibility warning flag is set back to true through the configuration
                // layer.
                CConfig.Library.ShowCompatibilityWarning = true;
                session.Log("The 'ShowCompatibilityWarnning' registry key is reset.");
            }
            catch (Exception ex)
            {
                session.Log("Exception in ResetManagerRegistry(): {0}", ex.ToString());
                return ActionResult.NotExecuted;
            }
            return ActionResult.Success;
        }

        [CustomAction]
        public static ActionResult SaveBinaryDataRemovalValueToRegistry(Session session)
        {
            int flagValue = 0;

            if (session == null)
                throw new ArgumentNullException("session");
            try
            {
                // The property disables removal, so it is stored inverted as a DWORD. An empty
                // value or "0" writes RemoveBinaryData=1, and any other value writes 0.
                string disableFlag = session["DISABLE_BINARY_DATA_REMOVAL"];
                if (string.IsNullOrEmpty(disableFlag) || disableFlag == "0")
                {
                    flagValue = 1;
                }
                using (RegistryKey regKey = Registry.LocalMachine.CreateSubKey(@"Software\ElvaRia\ElvaRia Library"))
                {
                    if (regKey != null)
                    {
                        regKey.SetValue("RemoveBinaryData", flagValue, RegistryValueKind.DWord);
                    }
                }
                session.Log("The binary data removal flag is successfully saved into the registry.");
            }
            catch (Exception ex)
            {
                session.Log("Exception in SaveBinaryDataRemovalValueToRegistry(): {0}", ex.ToString());
                return ActionResult.NotExecuted;
            }
            return ActionResult.Success;
        }

        [CustomAction]
        public static ActionResult SaveLocalCacheEnabledValueToRegistry(Session session)
        {
            int flagValue = 1;

            if (session == null)
                throw new ArgumentNullException("session");

            try
            {
                // An empty or "0" ENABLE_LOCAL_CACHE writes LocalCacheEnabled=0. Any other value
                // keeps the default of 1.
                string enableFlag = session["ENABLE_LOCAL_CACHE"];
                if (string.IsNullOrEmpty(enableFlag) || enableFlag == "0")
                {
                    flagValue = 0;
                }
                using (RegistryKey regKey = Registry.LocalMachine.CreateSubKey(@"Software\ElvaRia\ElvaRia Home"))
                {
                    if (regKey != null)
                    {
                        regKey.SetValue("LocalCacheEnabled", flagValue, RegistryValueKind.DWord);
                    }
                }
                session.Log("The local cache enabled flag is successfully saved into the registry.");
            }
            catch (Exception ex)
            {
                session.Log("An error occurred in SaveLocalCacheEnabledValueToRegistry(): {0}", ex.ToString());
                return ActionResult.NotExecuted;
            }
            return ActionResult.Success;
        }

        [CustomAction]
        public static ActionResult OpenKnowledgeBaseForPB005(Session session)
        {
            ErrorConfig errorConfig = ErrorConfigs.ActivationErrorConfig;
            // "0" is appended directly to the knowledge base URL from the activation error config,
            // and the result is opened through the shell. Exceptions from Process.Start are not
            // caught here.
            System.Diagnostics.Process.Start(errorConfig.KnowledgeBaseURL+"0");
            return ActionResult.Success;
        }
    }
}
