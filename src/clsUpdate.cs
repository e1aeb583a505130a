/*
 * Checks a remote plain-text version list for a newer release of a program. Each CheckUpdate
 * overload works out a name and a major.minor.build version string and ends in the two-argument
 * overload. That overload downloads the list into the shared static dictionary through
 * BuildDictionary, then compares numbers with NewExists. Every path returns the newer version
 * string, or an empty string when there is no network, no entry, no newer version, or an error.
 */
namespace ObteVio
{
    using System;
    using System.Net;
    using System.Net.NetworkInformation;
    using System.Reflection;
    using System.Windows;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;

    public class clsUpdate
    {
        const string VersionFile = @"http://updates.example/Versions.txt";
        /// <summary>
        /// Rebuilt on each BuildDictionary call and read afterwards by CheckUpdate and NewExists,
        /// so it holds only the latest download.
        /// </summary>
        static  Dictionary<string, string> dict;

        /// <summary>
        /// Asks my site if there's a new version out. If so, returns the new version
        /// string. Otherwise, returns a empty string
        /// </summary>
        public static string CheckUpdate(string ProgName, string CurrentVersion)
        {
            try
            {
                if (!NetworkInterface.GetIsNetworkAvailable()) return string.Empty;
                if (!BuildDictionary()) return string.Empty;
                if (!dict.ContainsKey(ProgName)) return string.Empty;
                // Equal strings end here, but differing strings still go to NewExists, so a listed
                // version older than the current one also returns empty.
                if (dict[ProgName] == CurrentVersion) return string.Empty;
                string newVersion = dict[ProgName];
                if (!NewExists(ProgName, CurrentVersion)) return string.Empty;
                return newVersion;
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
                return string.Empty;
            }
        }
        /// <summary>
        /// Tries to work out what the current version is and passes it on to the other overload
        /// </summary>
        public static string CheckUpdate(Assembly assembly)
        {
            // Version=1.1.17.0, 
            string[] names = assembly.FullName.Split(',');
            string ProgName = names[0];
            string[] versions =  (names[1].Split('=')[1]).Split('.');
            string Version = string.Join(".", versions[0], versions[1], versions[2]);
            return CheckUpdate(ProgName, Version);
        }
        /// <summary>
        /// Overload that gets the info it needs from my app
        /// </summary>
        public static string CheckUpdate()
        {
            string Version;
            System.Version v = My.MyWpfExtension.Application.Info.Version;
            Version = string.Format("{0}.{1}.{2}", v.Major, v.Minor, v.Build);
            v = null;
            return CheckUpdate(My.MyWpfExtension.Application.Info.ProductName, Version);
        }
        /// <summary>
        /// Grabs the version list from my site
        /// </summary>
        private static bool BuildDictionary()
        {
            bool ret = false;
            try
            {
                dict = new Dictionary<string, string>();
                WebClient wc = new WebClient();
                Stream s;
                try
                {
                    wc.Headers.Add("User-Agent: Other");
                    // Failing to open the list returns false without showing an error, so an
                    // unreachable server reads as no update.
                    s = wc.OpenRead(VersionFile);
                }
                catch (Exception)
                {
                    return false;
                }
                StreamReader sr = new StreamReader(s);
                while (sr.Peek() >= 0)
                {
                    // Split() breaks on whitespace, and only lines with exactly two pieces, a name
                    // and a version, are kept; blank lines and names containing spaces are
                    // skipped. A repeated name makes Add throw, which the outer catch reports.
                    string[] items = sr.ReadLine().Split();
                    if (items.Count() == 2)
                    {
                        dict.Add(items[0], items[1]);
                        ret = true;
                    }
                }
                sr.Close();
                wc.Dispose();
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
            return ret;
        }
        /// <summary>
        /// Gets the data from version strings and does the test
        /// </summary>
        private static bool NewExists(string ProgName, string CurrentVersion)
        {
            try
            {
                string[] cv = CurrentVersion.Split('.');
                string[] ns = dict[ProgName].Split('.');
                // Compares major, minor, then build numerically, and the first unequal part
                // decides. For example, current 1.2.3 against listed 1.10.0 ties on 1, then 2 < 10
                // returns true. If all three parts are equal, the method falls through to false. A
                // non-numeric part throws, is reported, and also gives false.
                if (Convert.ToInt32(cv[0]) > Convert.ToInt32(ns[0]))
                {
                    return false;
                }
                if (Convert.ToInt32(cv[0]) < Convert.ToInt32(ns[0]))
                {
                    return true;
                }
                if (Convert.ToInt32(cv[1]) > Convert.ToInt32(ns[1]))
                {
                    return false;
                }
                if (Convert.ToInt32(cv[1]) < Convert.ToInt32(ns[1]))
                {
                    return true;
                }
                if (Convert.ToInt32(cv[2]) > Convert.ToInt32(ns[2]))
                {
                    return false;
                }
                if (Convert.ToInt32(cv[2]) < Convert.ToInt32(ns[2]))
                {
                    return true;
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
            return false;
        }
    }
}
