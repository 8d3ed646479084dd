using System;
using System.IO;
using ElvaRia.Components.Configuration;
using ElvaRia.Install.CLS;
using Microsoft.Deployment.WindowsInstaller;
using Microsoft.Win32;
using Xunit;

namespace CsTests
{
    // The custom actions as msiexec runs them: a session with the installer's properties, then the action by name.
    public class InstallCLSTests
    {
        private static Session NewSession()
        {
            return new Session(Path.Combine(Path.GetTempPath(), "InstallCLSTests.log"));
        }

        [Fact]
        public void CheckOSVersionNamesTheGivenWindowsVersion()
        {
            const string versionKey = @"SOFTWARE\Microsoft\Windows NT\CurrentVersion";
            const string optionsKey = @"SYSTEM\CurrentControlSet\Control\ProductOptions";
            // The version is given in Mono's registry; a real Windows registry is left alone.
            if (Environment.OSVersion.Platform == PlatformID.Win32NT) return;
            try
            {
                using (RegistryKey key = Registry.LocalMachine.CreateSubKey(versionKey))
                {
                    key.SetValue("CurrentVersion", "6.1");
                    key.SetValue("CurrentBuildNumber", "7601");
                    key.SetValue("EditionID", "Professional");
                }
                using (RegistryKey key = Registry.LocalMachine.CreateSubKey(optionsKey))
                {
                    key.SetValue("ProductType", "WinNT");
                }
                Session session = NewSession();
                Assert.Equal(ActionResult.Success, CustomActions.CheckOSVersion(session));
                Assert.Equal("Windows 7", session["OSNAME"]);
                Assert.Equal("Professional", session["OSEDITION"]);

                using (RegistryKey key = Registry.LocalMachine.CreateSubKey(optionsKey))
                {
                    key.SetValue("ProductType", "ServerNT");
                }
                CustomActions.CheckOSVersion(session);
                Assert.Equal("Windows Server 2008 R2", session["OSNAME"]);
            }
            finally
            {
                Registry.LocalMachine.DeleteSubKeyTree(versionKey, false);
                Registry.LocalMachine.DeleteSubKeyTree(optionsKey, false);
            }
        }

        [Fact]
        public void BackedUpDatabaseIsRevertedWhenItIsMissing()
        {
            string installDir = Path.Combine(Path.GetTempPath(), "InstallCLS_" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(installDir);
            CConfig.Library.DatabasePath = string.Empty;
            File.WriteAllText(installDir + "cvdb.mdb", "library database");

            Session session = NewSession();
            session["RENVOVELINSTALLLOCATION"] = installDir;
            Assert.Equal(ActionResult.Success, CustomActions.BackupCVDB(session));
            string backup = session["BackupCVDBPath"];
            Assert.Equal("library database", File.ReadAllText(backup));

            File.Delete(installDir + "cvdb.mdb");
            session["CustomActionData"] = "1;" + backup + ";" + installDir;
            Assert.Equal(ActionResult.Success, CustomActions.RevertCVDBFor171(session));
            Assert.Equal("library database", File.ReadAllText(installDir + "CVDB.mdb"));
            // With the database in place nothing is reverted.
            Assert.Equal(ActionResult.NotExecuted, CustomActions.RevertCVDBFor171(session));
        }

        [Fact]
        public void RegistryResetsWriteTheLibraryKey()
        {
            CConfig.Library.SoftwareVersionSent = true;
            Session session = NewSession();
            Assert.Equal(ActionResult.Success, CustomActions.ResetSoftwareVersionSentRegistry(session));
            Assert.False(CConfig.Library.SoftwareVersionSent);

            // The installer's "disable" box is stored inverted, as "remove binary data".
            Assert.Equal(ActionResult.Success, CustomActions.SaveBinaryDataRemovalValueToRegistry(session));
            using (RegistryKey key = Registry.LocalMachine.OpenSubKey(@"Software\ElvaRia\ElvaRia Library"))
            {
                Assert.Equal(1, key.GetValue("RemoveBinaryData"));
            }
        }

        [Fact]
        public void RendererAndCodecChecksAnswerThroughDirectShow()
        {
            // The actions load CaptureAndConvert.dll from the install folder (here: beside the tests) and call its checks.
            Session session = NewSession();
            session["CustomActionData"] = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar;
            Assert.Equal(ActionResult.Success, CustomActions.IsVMR9Supported(session));
            Assert.Equal(ActionResult.Success, CustomActions.CaptureAndConvertInitialize(session));
        }

        [Fact]
        public void ActivationIsRefusedByTheLicenceServer()
        {
            Session session = NewSession();
            session["ACTIVATION_KEY"] = "0A1B2C3D";
            session["RENVOVELINSTALLLOCATION"] = Path.GetTempPath();
            Assert.Equal(ActionResult.NotExecuted, CustomActions.RunActivationTask(session));
            Assert.Equal("False", session["SERVER_ACTIVATION_COMPLETE"]);
            Assert.StartsWith("Unable to download the licence file", session["SERVER_ACTIVATION_ERROR"]);

            Assert.Equal(ActionResult.NotExecuted, CustomActions.ValidatePublisherServerInstance(session));
            Assert.Equal("False", session["SERVER_INSTANCE_VALIDATION"]);
            Assert.StartsWith("Activation key is invalid.", session["SERVER_INSTANCE_VALIDATION_ERROR"]);
        }
    }
}
