namespace DbSetup
{
    /// <summary>
    /// Internal by default, so only code in this assembly can read RevisionString.
    /// </summary>
    class VersionTracking
    {
        /// <summary>
        /// Revision Information
        /// Add with Every Change to Database Structure
        /// </summary>
        public string RevisionString = "DbSetup Revision 1.0.0.9 Nov 6,2013";
    }
}
