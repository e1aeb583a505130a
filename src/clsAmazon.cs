using System;
using System.Collections.Generic;
using System.Diagnostics;

namespace ObteVio
{
    /// <summary>
    /// Opens the Amazon store of a profile's locality with a search for its UPC or its title.
    /// </summary>
    public class clsAmazon
    {
        /// <summary>
        /// DVD Profiler's locality numbers of the localities that have an Amazon store.
        /// </summary>
        private static readonly Dictionary<string, string> m_Sites = new Dictionary<string, string>
        {
            { "0", "www.amazon.com" }, { "2", "www.amazon.com.au" }, { "3", "www.amazon.ca" }, { "19", "www.amazon.ca" },
            { "4", "www.amazon.co.uk" }, { "5", "www.amazon.de" }, { "8", "www.amazon.fr" }, { "9", "www.amazon.nl" },
            { "10", "www.amazon.es" }, { "13", "www.amazon.it" }, { "17", "www.amazon.co.jp" }
        };

        /// <summary>
        /// The store of the ID's ".N" locality suffix; no suffix is the United States. Null when
        /// the locality has no store.
        /// </summary>
        private static string GetSite(string ID)
        {
            string[] Parts = ID.Split('.');
            string Locality = Parts.Length > 1 ? Parts[1] : "0";
            string Site;
            return m_Sites.TryGetValue(Locality, out Site) ? Site : null;
        }

        public static bool SupportedSite(string ID)
        {
            return GetSite(ID) != null;
        }

        /// <summary>
        /// Searches the store for the UPC part of the ID.
        /// </summary>
        public static void LaunchAmazon(string ID)
        {
            Search(GetSite(ID), ID.Split('.')[0]);
        }

        /// <summary>
        /// Searches the store of the ID's locality for the title.
        /// </summary>
        public static void LaunchAmazon(string ID, string Title)
        {
            Search(GetSite(ID), Title);
        }

        private static void Search(string Site, string Text)
        {
            try
            {
                ProcessStartInfo sInfo = new ProcessStartInfo($"https://{Site}/s?k={Uri.EscapeDataString(Text)}")
                {
                    UseShellExecute = true
                };
                Process.Start(sInfo);
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }
    }
}
