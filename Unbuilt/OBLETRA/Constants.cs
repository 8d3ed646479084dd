/*
 * Holds the XML element and attribute names for capture edit data as string constants, so code
 * that reads or writes that XML can share one spelling.
 */
namespace OBLETRA
{
    /// <summary>
    /// These members are const, so callers compile their values in, and changing a name here takes
    /// effect only after those callers are rebuilt.
    /// </summary>
    public class Constants
    {
        // Edit Data Reference Attributes and Nodes
        public const string XML_CAPTURE_EDIT_NODE = "Edit";
        public const string XML_CAPTURE_EDIT_ATTR_ID = "ID";
        public const string XML_CAPTURE_EDIT_ATTR_TITLE = "Title";
        public const string XML_CAPTURE_EDIT_ATTR_LOCATION = "Location";
        public const string XML_CAPTURE_EDIT_ATTR_REGION = "Region";
        public const string XML_CAPTURE_EDIT_ATTR_STATE = "State";
        public const string XML_CAPTURE_EDIT_ATTR_COUNTRY = "Country";
        public const string XML_CAPTURE_EDIT_ATTR_DELETED = "Deleted";
        public const string XML_CAPTURE_SPLITPOINTS_NODE = "SplitPoints";
        public const string XML_CAPTURE_DESIRED_CHAPTER_NODE = "DesiredChapters";
        /// <summary>
        /// The XML text is "ProductYear", not the constant's wording, and matching uses this value.
        /// </summary>
        public const string XML_CAPTURE_PRODUCTION_YEAR_NODE = "ProductYear";
        public const string XML_CAPTURE_RATING_NODE = "Rating";
        public const string XML_CAPTURE_DESCRIPTION_NODE = "Description";
        public const string XML_CAPTURE_CUSTOMER_NAME_NODE = "CustomerName";
        public const string XML_CAPTURE_EDIT_STATUS_NODE = "EditStatus";
        /// <summary>
        /// XML names are case-sensitive, so only an element spelled exactly "Error" matches.
        /// </summary>
        public const string XML_CAPTURE_EDIT_ERROR_NODE = "Error";
        public const string XML_CAPTURE_EDIT_IMPORT_FILES_NODE = "ImportFiles";

        public const string XML_CAPTURE_EDIT_SHOW_SUBMIT_ICON_NODE = "ShowSubmitIcon";
    }
}
