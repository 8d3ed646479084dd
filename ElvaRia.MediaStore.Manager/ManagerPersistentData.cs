/*
 * Keeps process-wide session state in static fields: parsed command-line arguments, the user's
 * culture, storage paths, licence and proxy settings, and customer and user identity. Each value
 * is written by a Set method and read through a get-only property of the same name, so readers see
 * null or zero until the matching setter has run. Three paths come from a CvNetEx instance, and
 * the database and binary data paths can also be given as plain strings. Calling a setter again
 * replaces the earlier value.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Globalization;
using System.Collections.ObjectModel;
using FenviNor;

namespace ElvaRia.MediaStore.Manager
{
    public static class ManagerPersistentData
    {
        /// <summary>
        /// Starts as an empty dictionary, so InputArguments is never null, even before
        /// SetInputArguments is called.
        /// </summary>
        private static Dictionary<string, string> _inputArguments = new Dictionary<string,string>();

        public static Dictionary<string, string> InputArguments
        {
            get { return _inputArguments; }
        }

        /// <summary>
        /// Pairs entries as key then value: 0 with 1, 2 with 3, and so on. For ["-db", "a.sdf",
        /// "-v"] only i = 1 runs, which stores "-db" as "a.sdf" and drops the unpaired trailing
        /// "-v".
        /// </summary>
        public static void SetInputArguments(ReadOnlyCollection<string> commandLine)
        {
            // A new dictionary replaces the old one instead of clearing it, so a reference taken
            // earlier from InputArguments keeps its old pairs; a null command line leaves the new
            // one empty.
            _inputArguments = new Dictionary<string, string>();
            if (commandLine == null) return;
            for (int i = 1; i < commandLine.Count; i += 2)
            {
                // Indexer assignment, unlike Add, lets a repeated key overwrite its earlier value
                // instead of throwing.
                _inputArguments[commandLine[i - 1]] = commandLine[i];
            }
        }

        private static CultureInfo _userCulture;

        public static CultureInfo UserCulture
        {
            get { return ManagerPersistentData._userCulture; }
        }

        /// <summary>
        /// Captures the current thread's culture at the moment of the call; a culture assigned
        /// later is not seen until this runs again.
        /// </summary>
        public static void SetUserCulture()
        {
            try {
                ManagerPersistentData._userCulture = CultureInfo.CurrentCulture;
             } catch (Exception) {
                throw;
            }
        }

        private static string _databasePath;

        public static string DatabasePath
        {
            get { return ManagerPersistentData._databasePath; }
        }

        /// <summary>
        /// Asks cvNet for the database path; if that call throws, the exception reaches the caller
        /// and the stored path keeps its previous value.
        /// </summary>
        public static void SetDatabasePath(CvNetEx cvNet)
        {
            try
            {
                ManagerPersistentData._databasePath = cvNet.GetLibraryServerDatabasePath();
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Stores the given path as is, with no check for null, empty or whether it exists.
        /// </summary>
        public static void SetDatabasePath(string databasePath)
        {
            ManagerPersistentData._databasePath = databasePath;
        }

        private static string _binaryDataPath;

        public static string BinaryDataPath
        {
            get { return ManagerPersistentData._binaryDataPath; }
        }

        /// <summary>
        /// Works like the CvNetEx overload of SetDatabasePath: a failing call leaves the earlier
        /// binary data path in place.
        /// </summary>
        public static void SetBinaryDataPath(CvNetEx cvNet)
        {
            try
            {
                ManagerPersistentData._binaryDataPath = cvNet.GetLibraryServerDataPath();
            }
            catch (Exception)
            {
                throw;
            }
        }

        public static void SetBinaryDataPath(string dataPath)
        {
            ManagerPersistentData._binaryDataPath = dataPath;
        }

        private static string _localCacheDataPath;

        public static string LocalCacheDataPath
        {
            get { return ManagerPersistentData._localCacheDataPath; }
        }

        /// <summary>
        /// This path has only the CvNetEx setter, so unlike the other two paths it cannot be set
        /// from a plain string.
        /// </summary>
        public static void SetLocalCacheDataPath(CvNetEx cvNet)
        {
            try
            {
                ManagerPersistentData._localCacheDataPath = cvNet.GetLibraryServerLocalCachePath();
            }
            catch (Exception)
            {
                throw;
            }
        }

        private static string _licenceName;

        public static string LicenceName
        {
            get { return ManagerPersistentData._licenceName; }
        }

        public static void SetLicenceName(string licenceName)
        {
            ManagerPersistentData._licenceName = licenceName;
        }

        private static string _licenceKey;

        public static string LicenceKey
        {
            get { return ManagerPersistentData._licenceKey; }
        }

        public static void SetLicenceKey(string licenceKey)
        {
            ManagerPersistentData._licenceKey = licenceKey;
        }

        /// <summary>
        /// Null is accepted and stored like any other proxy.
        /// </summary>
        private static IWebProxy _proxy;

        public static IWebProxy Proxy
        {
            get { return ManagerPersistentData._proxy; }
        }

        public static void SetProxy(IWebProxy proxy)
        {
            ManagerPersistentData._proxy = proxy;
        }

        private static string _activationKey;

        public static string ActivationKey
        {
            get { return _activationKey; }
        }

        public static void SetActivationKey(string activationKey)
        {
            _activationKey = activationKey;
        }

        /// <summary>
        /// Stays 0 until SetCustomerCrmId runs, so 0 can mean either an unset id or a stored 0;
        /// UserRoleId behaves the same way.
        /// </summary>
        private static int _customerCrmId;

        public static int CustomerCrmId
        {
            get { return _customerCrmId; }
        }

        public static void SetCustomerCrmId(int customerCrmId)
        {
            _customerCrmId = customerCrmId;
        }

        private static string _cvcCountryCode;

        public static string CvcCountryCode
        {
            get { return _cvcCountryCode; }
        }

        public static void SetCvcCountryCode(string cvcCountryCode)
        {
            _cvcCountryCode = cvcCountryCode;
        }

        private static string _schoolInstitution;

        public static string SchoolInstitution
        {
            get { return _schoolInstitution; }
        }

        public static void SetSchoolInstitution(string schoolInstitution)
        {
            _schoolInstitution = schoolInstitution;
        }

        private static string _elvaRiaBuildLanguageCulture;
        public static string ElvaRiaBuildLanguageCulture
        {
            get { return _elvaRiaBuildLanguageCulture; }
        }

        public static void SetElvaRiaBuildLanguageCulture(string elvaRiaBuildLanguageCulture)
        {
            _elvaRiaBuildLanguageCulture = elvaRiaBuildLanguageCulture;
        }

        private static string _customerGuid;
        public static string CustomerGuid
        {
            get { return _customerGuid; }
        }

        public static void SetCustomerGuid(string customerGuid)
        {
            _customerGuid = customerGuid;
        }

        private static string _userGuid;
        public static string UserGuid
        {
            get { return _userGuid; }
        }

        public static void SetUserGuid(string userGuid)
        {
            _userGuid = userGuid;
        }

        private static string _userEmail;
        public static string UserEmail
        {
            get { return _userEmail; }
        }

        public static void SetUserEmail(string userEmail)
        {
            _userEmail = userEmail;
        }

        private static int _userRoleId;
        public static int UserRoleId
        {
            get { return _userRoleId; }
        }

        public static void SetUserRoleId(int roleId)
        {
            _userRoleId = roleId;
        }
    }
}
