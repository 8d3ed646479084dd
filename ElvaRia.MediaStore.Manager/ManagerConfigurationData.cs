/*
 * Two read-only static strings shared across the application, set once when the type initializes.
 */
namespace ElvaRia.MediaStore.Manager
{
    public static class ManagerConfigurationData
    {
        public static readonly string ApplicationName = "ElvaRia Media Store";

        public static readonly string StoreServiceAccessKey = "00000000-0000-0000-0000-000000000000";
    }
}
