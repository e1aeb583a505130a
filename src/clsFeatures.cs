using System;
using System.Collections.Generic;
using Microsoft.Win32;
using Microsoft.VisualBasic.CompilerServices;

namespace ObteVio
{
    /// <summary>
    /// The profile features that the Features panel can show, each stored as shown or not under
    /// the Features subkey of the settings key.
    /// </summary>
    public class clsFeatures
    {
        private const string cFeatures = "Features";

        public struct sFeature
        {
            public string Name;
            public string Header;
            public bool Selected;
        }

        /// <summary>
        /// Keyed by Name, in the order of the profile's Features element.
        /// </summary>
        public static Dictionary<string, sFeature> FeatureDict = new Dictionary<string, sFeature>();

        /// <summary>
        /// Runs after clsSettings.Load, which opens m_RegKey.
        /// </summary>
        public static void Load()
        {
            try
            {
                string[,] Features = new string[,] {
                    { "SceneAccess", "Scene Access" }, { "Commentary", "Commentary" }, { "Trailer", "Trailer" },
                    { "PhotoGallery", "Photo Gallery" }, { "DeletedScenes", "Deleted Scenes" }, { "MakingOf", "Making Of" },
                    { "ProductionNotes", "Production Notes" }, { "Game", "Game" }, { "DVDROMContent", "DVD-ROM Content" },
                    { "MultiAngle", "Multi-Angle" }, { "MusicVideos", "Music Videos" }, { "Interviews", "Interviews" },
                    { "StoryboardComparisons", "Storyboard Comparisons" }, { "Outtakes", "Outtakes" },
                    { "ClosedCaptioned", "Closed Captioned" }, { "THXCertified", "THX Certified" }, { "PIP", "Picture-in-Picture" },
                    { "BDLive", "BD-Live" }, { "BonusTrailers", "Bonus Trailers" }, { "DigitalCopy", "Digital Copy" },
                    { "OtherFeatures", "Other Features" } };

                RegistryKey FeatureKey = clsSettings.m_RegKey.CreateSubKey(cFeatures);
                FeatureDict.Clear();
                for (int i = 0; i < Features.GetLength(0); i++)
                {
                    var Feature = new sFeature();
                    Feature.Name = Features[i, 0];
                    Feature.Header = Features[i, 1];
                    // Booleans are stored as the strings "True" or "False", as in clsSettings.
                    Feature.Selected = Conversions.ToBoolean(FeatureKey.GetValue(Feature.Name, "True"));
                    FeatureDict.Add(Feature.Name, Feature);
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        public static void Save()
        {
            try
            {
                RegistryKey FeatureKey = clsSettings.m_RegKey.CreateSubKey(cFeatures);
                foreach (sFeature Feature in FeatureDict.Values)
                {
                    FeatureKey.SetValue(Feature.Name, Feature.Selected.ToString(), RegistryValueKind.String);
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }
    }
}
