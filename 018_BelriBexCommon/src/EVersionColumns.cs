using System;

namespace BelriBex.Common
{
    /// <summary>
    /// Identifies the versions table columns.
    /// </summary>
    public struct EVersionColumns
    {
        /// <summary>
        /// The identifier column name.
        /// </summary>
        public const String ID = "ID";

        /// <summary>
        /// The major version column name.
        /// </summary>
        public const String MAJOR_VERSION = "MajorVersion";

        /// <summary>
        /// The minor version column name.
        /// </summary>
        public const String MINOR_VERSION = "MinorVersion";

        /// <summary>
        /// The build version column name.
        /// </summary>
        public const String BUILD_VERSION = "BuildVersion";

        /// <summary>
        /// The revision version column name.
        /// </summary>
        public const String REVISION_VERSION = "RevisionVersion";

        /// <summary>
        /// The install date column name.
        /// </summary>
        public const String INSTALL_DATE = "InstallDate";

        /// <summary>
        /// The creation date column name.
        /// </summary>
        public const String DATE_CREATED = "DateCreated";

        /// <summary>
        /// The modification date column name.
        /// </summary>
        public const String DATE_MODIFIED = "DateModified";
    }
}
