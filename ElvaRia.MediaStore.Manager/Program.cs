using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Windows.Forms;
using ElvaRia.Components.CommonFolder;
using ElvaRia.Components.CommonFolder.Controllers;
using ElvaRia.MediaStore.Manager.StoreService;
using FenviNor;

namespace ElvaRia.MediaStore.Manager
{
    internal static class Program
    {
        /// <summary>
        /// Takes the customer's details from the command line (pairs such as "-CustomerCrmId 12"),
        /// the library's paths and proxy from the library settings, signs the user in and opens
        /// the store.
        /// </summary>
        [STAThread]
        private static void Main(string[] args)
        {
            Application.EnableVisualStyles();

            ManagerPersistentData.SetInputArguments(new ReadOnlyCollection<string>(args));
            ManagerPersistentData.SetCustomerCrmId(Convert.ToInt32(Argument("CustomerCrmId")));
            ManagerPersistentData.SetSchoolInstitution(Argument("SchoolInstitution"));
            ManagerPersistentData.SetCvcCountryCode(Argument("CvcCountryCode"));
            ManagerPersistentData.SetElvaRiaBuildLanguageCulture(Argument("ElvaRiaBuildLanguageCulture"));
            ManagerPersistentData.SetUserCulture();

            CvNetEx cvNetEx = new CvNetEx();
            ManagerPersistentData.SetProxy(cvNetEx.GetCurrentProxy());
            ManagerPersistentData.SetDatabasePath(cvNetEx);
            ManagerPersistentData.SetBinaryDataPath(cvNetEx);
            ManagerPersistentData.SetLocalCacheDataPath(cvNetEx);

            MediaStoreAssetManager assetManager = new MediaStoreAssetManager(Path.Combine(ManagerPersistentData.BinaryDataPath, "Shared", MediaStoreFolder.Instance.Path));
            BasicServiceProvider.BasicService.AddService(typeof(IMediaStoreAssetManager), assetManager);
            BasicServiceProvider.BasicService.AddService(typeof(IMediaStoreSharedManager), assetManager);

            User user = frmMediaStoreManager.SignIn();
            // A refused sign-in leaves Expired or DeletedAccount, a cancel before any leaves Invalid.
            if (user.Mode != UserRole.Active)
            {
                return;
            }
            ManagerPersistentData.SetUserGuid(user.UserGuid);
            ManagerPersistentData.SetCustomerGuid(user.CustomerGuid);
            ManagerPersistentData.SetUserEmail(user.Email);
            ManagerPersistentData.SetUserRoleId(user.RoleId);

            Application.Run(new frmMediaStoreManager());
        }

        private static string Argument(string name)
        {
            string value;
            ManagerPersistentData.InputArguments.TryGetValue("-" + name, out value);
            return value;
        }
    }
}
