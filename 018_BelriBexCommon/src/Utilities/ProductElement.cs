/*
 * Defines a configuration element with two read-only string attributes, Name and Versions. Both
 * are read through the base indexer, and Name serves as the element's key in ProductCollection.
 */
using System.Configuration;

namespace BelriBex.Common.Utilities
{
    public class ProductElement : ConfigurationElement
    {
        [ConfigurationProperty("Name")]
        public string Name
        {
            get
            {
                return (string)this["Name"];
            }
        }

        [ConfigurationProperty("Versions")]
        public string Versions
        {
            get
            {
                return (string)this["Versions"];
            }
        }
    }
}
