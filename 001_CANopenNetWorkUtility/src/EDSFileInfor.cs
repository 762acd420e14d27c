/*
 * Groups an EDS file's path with its descriptive vendor, product, version and order text. Every
 * field is a string, so numbers and versions are kept as text.
 */
namespace CANopenNetWork_Utility
{
    /// <summary>
    /// Matching EDS files according to user needs
    /// </summary>
    public struct EDSFileInfor
    {
        public string EDSFilePath;
        public string VendorName;
        public string VendorNumber;
        public string ProductName;
        public string ProductNumber;
        public string FileVersion;
        public string FileRevision;
        public string EDSVersion;
        public string RevisionNumber;
        public string Description;
        public string OrderCode;
    }
}
