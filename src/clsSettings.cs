/*
 * Keeps the program's settings in static fields and persists them under a per-user registry key.
 * Load opens or creates that key into m_RegKey and fills each field, using a default for any value
 * not stored yet. It has to run before Save, which writes through the same key, and before other
 * code reads fields such as IpAddress and PortNum. Flags are stored as the strings produced by
 * bool.ToString and read back with Conversions.ToBoolean, while numbers are stored as DWORD
 * values; TempFolder and StartedWithShift are not persisted.
 */
using System;
using Microsoft.Win32;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Net;

namespace ObteVio
{
    public class clsSettings
    {
        /// <summary>
        /// Registry value names; renaming one makes Load fall back to its default and leaves the
        /// old value behind.
        /// </summary>
        private const string cIpAddress = "IpAddress";
        private const string cPortNum = "PortNum";
        private const string cAllCovers = "AllCovers";
        private const string cRecalcPal = "RecalcPAL";
        private const string cAdultRatingAllowed = "AdultRatingAllowed";
        private const string cAdultCoverAllowed = "AdultCoverAllowed";
        private const string cHideLocalityID = "HideLocalityID";
        private const string cUseTitleCase = "UseTitleCase";
        private const string cAmazonWait = "AmazonWait";
        private const string cAmazonTabs = "AmazonTabs";
        private const string cIncludeLocality = "IncludeLocality";
        private const string cCheckForOwned = "CheckForOwned";
        private const string cAdditionalSleep = "AdditionalSleep";
        private const string cLargeWinTop = "LargeWinTop";
        private const string cLargeWinLeft = "LargeWinLeft";
        private const string cLargeWinHeight = "LargeWinHeight";
        /// <summary>
        /// The stored name is the string as written, not the constant's name; changing it would
        /// orphan widths already saved.
        /// </summary>
        private const string cLargeWinWidth = "LargWinWidth";

        /// <summary>
        /// Opened by Load and kept open for Save.
        /// </summary>
        public static RegistryKey m_RegKey;

        public static string IpAddress;
        public static int PortNum;
        public static bool AllCovers;
        public static string TempFolder;
        public static bool RecalcPAL;
        public static bool AdultRatingAllowed;
        public static bool AdultCoverAllowed;
        public static bool HideLocalityID;
        public static bool UseTitleCase;
        public static int AmazonWait;
        public static int AmazonTabs;
        public static bool IncludeLocality;
        public static bool CheckForOwned;
        public static int AdditionalSleep;
        public static int LargeWinTop;
        public static int LargeWinLeft;
        public static int LargeWinHeight;
        public static int LargeWinWidth;


        // used to detect startup shortcut clicked with Shift
        public static bool StartedWithShift = false;

        public static void Load()
        {
            try
            {
                // CreateSubKey opens the key if it exists or creates it, and returns it writable.
                m_RegKey = Registry.CurrentUser.CreateSubKey(@"Software\Solnovia Ixvaza\ObteVio");

                // GetIpAddress runs only when no address is stored yet, so a stored address (such as
                // 127.0.0.1) loads without reaching out to the fixed address it uses.
                IpAddress = Conversions.ToString(m_RegKey.GetValue(cIpAddress) ?? GetIpAddress());
                // Defaults when a value is absent: port 41415, false for most flags, true for
                // HideLocalityID, 5000 for the wait setting, 5 for the tab count, 500 for
                // AdditionalSleep and 0 for the window bounds.
                PortNum = Conversions.ToInteger(m_RegKey.GetValue(cPortNum, 41415));
                AllCovers = Conversions.ToBoolean(m_RegKey.GetValue(cAllCovers, "false"));
                // Taken from the system on each Load and never saved.
                TempFolder = System.IO.Path.GetTempPath();

                RecalcPAL = Conversions.ToBoolean(m_RegKey.GetValue(cRecalcPal, "false"));

                AdultRatingAllowed = Conversions.ToBoolean(m_RegKey.GetValue(cAdultRatingAllowed, "False"));
                AdultCoverAllowed = Conversions.ToBoolean(m_RegKey.GetValue(cAdultCoverAllowed, "False"));
                HideLocalityID = Conversions.ToBoolean(m_RegKey.GetValue(cHideLocalityID, "True"));

                UseTitleCase = Conversions.ToBoolean(m_RegKey.GetValue(cUseTitleCase, "False"));

                AmazonWait = Conversions.ToInteger(m_RegKey.GetValue(cAmazonWait, 5000));
                AmazonTabs = Conversions.ToInteger(m_RegKey.GetValue(cAmazonTabs, 5));
                IncludeLocality = Conversions.ToBoolean(m_RegKey.GetValue(cIncludeLocality, "False"));
                CheckForOwned = Conversions.ToBoolean(m_RegKey.GetValue(cCheckForOwned, "False"));

                AdditionalSleep = Conversions.ToInteger(m_RegKey.GetValue(cAdditionalSleep, 500));

                LargeWinTop = Conversions.ToInteger(m_RegKey.GetValue(cLargeWinTop, 0));
                LargeWinLeft = Conversions.ToInteger(m_RegKey.GetValue(cLargeWinLeft, 0));
                LargeWinHeight = Conversions.ToInteger(m_RegKey.GetValue(cLargeWinHeight, 0));
                LargeWinWidth = Conversions.ToInteger(m_RegKey.GetValue(cLargeWinWidth, 0));

            }
            catch (Exception ex)
            {
                // Assignments stop at the first exception, so fields after the failing one keep 0,
                // false or null instead of their registry defaults.
                clsError.ShowError(ex);
            }
        }

        public static void Save()
        {
            try
            {
                // Save needs m_RegKey from Load; the flags go out as "True" or "False", which
                // ToBoolean reads back in Load.
                m_RegKey.SetValue(cIpAddress, IpAddress, RegistryValueKind.String);
                m_RegKey.SetValue(cPortNum, PortNum, RegistryValueKind.DWord);
                m_RegKey.SetValue(cAllCovers, AllCovers.ToString(), RegistryValueKind.String);
                m_RegKey.SetValue(cRecalcPal, RecalcPAL.ToString(), RegistryValueKind.String);

                m_RegKey.SetValue(cAdultRatingAllowed, AdultRatingAllowed.ToString(), RegistryValueKind.String);
                m_RegKey.SetValue(cAdultCoverAllowed, AdultCoverAllowed.ToString(), RegistryValueKind.String);
                m_RegKey.SetValue(cHideLocalityID, HideLocalityID.ToString(), RegistryValueKind.String);

                m_RegKey.SetValue(cUseTitleCase, UseTitleCase.ToString(), RegistryValueKind.String);

                m_RegKey.SetValue(cAmazonWait, AmazonWait, RegistryValueKind.DWord);
                m_RegKey.SetValue(cAmazonTabs, AmazonTabs, RegistryValueKind.DWord);
                m_RegKey.SetValue(cIncludeLocality, IncludeLocality.ToString(), RegistryValueKind.String);
                m_RegKey.SetValue(cCheckForOwned, CheckForOwned.ToString(), RegistryValueKind.String);

                m_RegKey.SetValue(cAdditionalSleep, AdditionalSleep, RegistryValueKind.DWord);

                m_RegKey.SetValue(cLargeWinTop, LargeWinTop, RegistryValueKind.DWord);
                m_RegKey.SetValue(cLargeWinLeft, LargeWinLeft, RegistryValueKind.DWord);
                m_RegKey.SetValue(cLargeWinHeight, LargeWinHeight, RegistryValueKind.DWord);
                m_RegKey.SetValue(cLargeWinWidth, LargeWinWidth, RegistryValueKind.DWord);
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        /// <summary>
        /// Connecting a UDP socket sends no packet; it only makes the system pick the local
        /// interface that would route to the fixed remote address, and that interface's IPv4
        /// address is returned as text. Any socket failure propagates to Load's catch.
        /// </summary>
        private static string GetIpAddress()
        {
            using (System.Net.Sockets.Socket socket = new System.Net.Sockets.Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Dgram, System.Net.Sockets.ProtocolType.IP))
            {
                socket.Connect("8.8.8.8", 65530);
                IPEndPoint endPoint = socket.LocalEndPoint as IPEndPoint;
                return endPoint.Address.ToString();
            }
        }
    }
}
