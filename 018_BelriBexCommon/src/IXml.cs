/*
 * Creates an XML file with a root element and optional comment, sets its path and name, checks
 * that it exists, and adds child elements under a named parent.
 */
using System;
using System.Runtime.InteropServices;

namespace BelriBex.Common
{
    /// <summary>
    /// Creates and extends an XML file.
    /// </summary>
    [ComVisible(false)]
    public interface IXml
    {
        /// <summary>
        /// Overload that also writes a comment; both return a bool.
        /// </summary>
        bool CreateFile(String comment, String root);

        bool CreateFile(String root);

        /// <summary>
        /// The path and file name come through setters, not as arguments to CreateFile or
        /// FileExists.
        /// </summary>
        void SetPath(String path);

        void SetFileName(String fileName);

        bool FileExists();

        bool AddNewElement(String elementName, String elementValue, String parentName, String parentValue);
    }
}
