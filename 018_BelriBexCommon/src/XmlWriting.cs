using System.IO;
using System.Runtime.InteropServices;
using System.Xml;

namespace BelriBex.Common
{
    /// <summary>
    /// The XML log files: a file with a comment and a root element, to which elements are added.
    /// </summary>
    [ComVisible(false)]
    public class XmlWriting : IXml
    {
        private string _path = string.Empty;
        private string _fileName = string.Empty;

        private string FullName
        {
            get { return Path.Combine(_path, _fileName); }
        }

        public void SetPath(string path)
        {
            _path = path;
        }

        public void SetFileName(string fileName)
        {
            _fileName = fileName;
        }

        public bool FileExists()
        {
            return File.Exists(FullName);
        }

        public bool CreateFile(string root)
        {
            return CreateFile(null, root);
        }

        public bool CreateFile(string comment, string root)
        {
            XmlDocument doc = new XmlDocument();
            doc.AppendChild(doc.CreateXmlDeclaration("1.0", "utf-8", null));
            if (!string.IsNullOrEmpty(comment))
                doc.AppendChild(doc.CreateComment(comment));
            doc.AppendChild(doc.CreateElement(root));
            doc.Save(FullName);
            return true;
        }

        /// <summary>
        /// Adds the element under the first element named parentName whose text is parentValue;
        /// a null parentValue matches the first element of that name. False when none matches.
        /// </summary>
        public bool AddNewElement(string elementName, string elementValue, string parentName, string parentValue)
        {
            XmlDocument doc = new XmlDocument();
            doc.Load(FullName);
            foreach (XmlElement parent in doc.GetElementsByTagName(parentName))
            {
                if (parentValue != null && parent.InnerText != parentValue)
                    continue;
                XmlElement element = doc.CreateElement(elementName);
                element.InnerText = elementValue;
                parent.AppendChild(element);
                doc.Save(FullName);
                return true;
            }
            return false;
        }
    }
}
