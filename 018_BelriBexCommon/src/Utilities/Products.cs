/*
 * Maps the "AvailableProducts" configuration section and its "Products" collection. Settings asks
 * ConfigurationManager for the section on each access, and gets null when the section is absent.
 */
using System.Configuration;

namespace BelriBex.Common.Utilities
{
    public class Products : ConfigurationSection
    {
        public static Products Settings
        {
            get
            {
                return (Products)ConfigurationManager.GetSection("AvailableProducts");
            }
        }

        [ConfigurationProperty("Products", IsDefaultCollection=false)]
        public ProductCollection AllProducts
        {
            get 
            {
                return (ProductCollection)base["Products"];
            }
        }
    }
}
