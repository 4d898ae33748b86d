using System.Configuration;

namespace BelriBex.BillFlash.Properties
{
    /// <summary>
    /// The addresses of the BillFlash service sites, one for each choice of UseLiveBillFlashSite and
    /// UseNewDevBillFlashSite. They come from the host's config file (applicationSettings section
    /// BelriBex.BillFlash.Properties.Settings) or are set by the host before a call; by default they
    /// point at this machine (the stand-in in stubs/BillFlashService, port 14395).
    /// </summary>
    public sealed class Settings : ApplicationSettingsBase
    {
        private static readonly Settings defaultInstance = (Settings)Synchronized(new Settings());

        public static Settings Default
        {
            get { return defaultInstance; }
        }

        /// <summary>The live site (UseLiveBillFlashSite).</summary>
        [ApplicationScopedSetting]
        [DefaultSettingValue("http://127.0.0.1:14395/live/BillFlashService.asmx")]
        public string LiveBillFlashUrl
        {
            get { return (string)this["LiveBillFlashUrl"]; }
            set { this["LiveBillFlashUrl"] = value; }
        }

        /// <summary>The development site, when UseLiveBillFlashSite is off.</summary>
        [ApplicationScopedSetting]
        [DefaultSettingValue("http://127.0.0.1:14395/dev/BillFlashService.asmx")]
        public string DevBillFlashUrl
        {
            get { return (string)this["DevBillFlashUrl"]; }
            set { this["DevBillFlashUrl"] = value; }
        }

        /// <summary>The new development site (UseNewDevBillFlashSite), reached through the com.handybilling proxy.</summary>
        [ApplicationScopedSetting]
        [DefaultSettingValue("http://127.0.0.1:14395/newdev/BillFlashService.asmx")]
        public string NewDevBillFlashUrl
        {
            get { return (string)this["NewDevBillFlashUrl"]; }
            set { this["NewDevBillFlashUrl"] = value; }
        }
    }
}
