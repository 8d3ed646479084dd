using System;

namespace CaptureAndConvert
{
    /// <summary>
    /// Describes one DirectShow filter a capture device needs. A filter is looked up either by name
    /// plus instance or by guid. Unused fields stay at their defaults: Guid.Empty for the guid, 0
    /// for the instance.
    /// </summary>
    public class FilterInfo
    {
        /// <summary>
        /// Construct a FilterInfo with the given category, name
        /// and displayName.  Instance is defaulted to 0. A category can
        /// be identified by one of the constants defined in DsDevice.
        /// For example, DsDevice.CLSID_VideoInputDeviceCategory.
        /// </summary>
        public FilterInfo(Guid categoryGuid, string name, string displayName)
        {
            category = categoryGuid;
            this.name = name;
            instance = 0;
            guid = Guid.Empty;
            this.displayName = displayName;
        }

        /// <summary>
        /// Construct a FilterInfo with the given category and guid.  Some filters are identified by their guid.
        /// </summary>
        public FilterInfo(Guid categoryGuid, Guid filterGuid)
        {
            // This constructor sets no display name, so DisplayName returns null for filters
            // identified by guid.
            category = categoryGuid;
            name = string.Empty;
            instance = 0;
            guid = filterGuid;
        }


        /// <summary>
        /// Construct a FilterInfo with the given category, name
        /// and instance.  This constructor allows to have multiple
        /// filters with the same name in the same capture graph
        /// by specifying an instance of the filter.
        /// </summary>
        public FilterInfo(Guid categoryGuid, string name, int instance)
        {
            // The display name is never set here, so DisplayName is null for name-and-instance
            // filters.
            category = categoryGuid;
            this.name = name;
            this.instance = instance;
            guid = Guid.Empty;
        }

        /// <summary>
        /// CaptureDevice.GetFilterInfo matches on this value and returns the first entry with it,
        /// so later entries with the same category are never found that way.
        /// </summary>
        public Guid Category
        {
            get { return category; }
        }

        public string Name
        {
            get { return name; }
        }

        public int FilterInstance
        {
            get { return instance; }
        }

        public Guid Guid
        {
            get { return guid; }
        }

        public string DisplayName
        {
            get { return displayName; }
        }

        // Class instance
        private Guid category;
        private string name;
        private int instance;
        private Guid guid;
        private string displayName;
    }
}
