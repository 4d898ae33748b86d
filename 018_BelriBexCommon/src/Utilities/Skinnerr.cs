/*
 * Reads the current user's skin setting from the registry for one core product and version, and
 * exposes it through a single instance created on first use. The constructor turns a non-empty
 * setting into a hosted skin framework control plus the SkinLocation and SkinIni values. It falls
 * back to no skinning when the control cannot be created or the setting is empty. LoadSkinWpf
 * reads the same setting again on each call and maps its first part to a theme name.
 */
using System;
using System.Runtime.InteropServices;
using System.Reflection;

using Microsoft.Win32;

using System.Runtime;
using System.Windows.Forms;

using AxXtremeSkinFramework;

namespace BelriBex.Common.Utilities
{
    [ComVisible(false)]
    public class Skinnerr
    {
        /// <summary>
        /// Holds the single instance that GetSkinner creates on its first call.
        /// </summary>
        static Skinnerr Instance = null;
        private string skinLocation;
        private string skinIni;
        private AxSkinFramework skinFramework;
        private bool useSkinning;
        #region Properties

        public AxSkinFramework SkinFramework
        {
            get { return skinFramework; }
            set { skinFramework = value; }
        }

        public bool UseSkinning
        {
            get { return useSkinning; }
            set { useSkinning = value; }
        }
        public string SkinLocation
        {
            get
            {
                return skinLocation;
            }
            set
            {
                skinLocation = value;
            }
        }

        public string SkinIni
        {
            get
            {
                return skinIni;
            }
            set
            {
                skinIni = value;
            }
        }
        #endregion

        /// <summary>
        /// The skin setting is read only when the core product is "welnenix". In every other case,
        /// UseSkinning stays false and SkinFramework stays null.
        /// </summary>
        private Skinnerr()
        {
            if (ApplicationSettings.appSettings().CoreProduct.ToLower() == "welnenix")
            {
                UseSkinning = false;

                string CurrentVersion = ApplicationSettings.appSettings().Version;
                // The setting is read from a key named after the current Version value, so each
                // version reads its own key.
                string _SUBKEY = @"Software\Welnenix\" + CurrentVersion;

                if (SkinFramework == null)
                {
                    Registry<string> r = new Registry<string>();

                    // The value is expected as three parts separated by semicolons. Any non-empty
                    // value is taken as a request for skinning.
                    string cSkin = (r.GetKeyFromCurrentUser(_SUBKEY, "User Skin") as string);
                    if ((cSkin != null) && (cSkin.Length > 0))
                    {
                        UseSkinning = true;
                    }
                    else
                    {
                        UseSkinning = false;
                    }

                    if (UseSkinning)
                    {
                        try
                        {
                            // Any exception while creating or initialising the control turns
                            // skinning off.
                            SkinFramework = new AxSkinFramework();
                            ((System.ComponentModel.ISupportInitialize)(this.SkinFramework)).BeginInit();
                            ((System.ComponentModel.ISupportInitialize)(this.SkinFramework)).EndInit();
                        }
                        catch (Exception)
                        {
                            UseSkinning = false;
                        }
                        
                    }

                    if (UseSkinning)
                    {
                        r = new Registry<string>();
                        cSkin = (r.GetKeyFromCurrentUser(_SUBKEY, "User Skin") as string);

                        string cSkinIniFile = string.Empty;
                        string cSkinFile = string.Empty;
                        string cSkinColorFile = string.Empty;
                        if (cSkin != null)
                        {
                            if (cSkin.Length > 0)
                            {
                                // From the keys we get 3 values.  Split on the ;'s
                                string[] ls = cSkin.Split(new char[] { ';' });
                                // Of the three parts, the second becomes SkinIni, and the third is
                                // appended to the Skins folder path to form SkinLocation.
                                cSkinColorFile = ls[0];   // we dont need this, its just telling us the name of the skin, but we have it already
                                cSkinFile = ls[1];          // ...;BLUE.INI;Office2007.cjstyles
                                cSkinIniFile = ls[2];

                                // The folder is everything before the last backslash in the
                                // executing assembly's location, plus a Skins subfolder. Example:
                                // an assembly at C:\App\x.dll with third part s.ini gives
                                // C:\App\Skins\s.ini.
                                SkinLocation = System.Reflection.Assembly.GetExecutingAssembly().Location.Substring(0, System.Reflection.Assembly.GetExecutingAssembly().Location.LastIndexOf('\\')) + "\\Skins\\" + cSkinIniFile;

                                SkinIni = cSkinFile;
                            }
                            else
                            {
                                //If we didnt find the entries, then we have bad registry settings,
                                //so let's just not use skinning
                                UseSkinning = false;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Creates the instance on the first call and returns the same one afterwards, so the
        /// constructor's registry reads happen only once.
        /// </summary>
        public static Skinnerr GetSkinner()
        {
            if (Instance == null)
            {
                Instance = new Skinnerr();
            }
            return Instance;
        }

        /// <summary>
        /// Maps the user's skin setting to the name of a WPF theme.
        /// </summary>
        public string LoadSkinWpf()
        {
            // Unlike the constructor, this reads the registry on every call, so a changed setting
            // is seen without creating a new instance.
            if (ApplicationSettings.appSettings().CoreProduct.ToLower() == "welnenix")
            {
                Registry<string> r = new Registry<string>();
                string CurrentVersion = ApplicationSettings.appSettings().Version;
                string _SUBKEY = @"Software\Welnenix\" + CurrentVersion;
                string cSkin = (r.GetKeyFromCurrentUser(_SUBKEY, "User Skin") as string);

                string currentSkin = string.Empty;

                #region Get Skin and map to wpf skin
                //This stops from reading exceptions from time to time
                if (cSkin != null)
                {
                    if (cSkin.Length > 0)
                    {
                        // Only the first of the semicolon-separated parts decides the theme.
                        string[] ls = cSkin.Split(new char[] { ';' });

                        currentSkin = ls[0];

                        // Names are matched exactly, case included. An unknown name gets the same
                        // theme as the first case rather than an empty string, and two different
                        // names map to the same theme.
                        switch (currentSkin)
                        {
                            case "Office 2007 Black":
                                return "Office2k7Black";
                            case "Windows Vista Black2":
                                return "Onyx";
                            case "Office 2007 Blue":
                                return "Office2k7Blue";
                            case "Office 2007 Light Blue":
                                return "LunaNormal";
                            case "Office 2007 Aqua":
                                return "Aero";
                            case "Office 2007 Silver":
                                return "Office2k7Silver";
                            case "Windows Vista Blue":
                                return "RoyaleStrong";
                            case "Windows Vista Silver":
                                return "LunaSilver";
                            case "Windows XP Blue":
                                return "Royale";
                            case "Windows XP Homestead":
                                return "LunaOlive";
                            case "Windows XP Metallic":
                                return "Generic";
                            case "Windows XP Royale":
                                return "Royale";
                            default:
                                return "Office2k7Black";
                        } 
                    }
                    else
                    {
                        // An empty setting turns skinning off for this instance and falls through
                        // to the empty result.
                        UseSkinning = false;
                    }
                }
                #endregion
            }
            // Empty is returned for any other core product and when no setting is stored.
            return string.Empty;
        }
    }
}
