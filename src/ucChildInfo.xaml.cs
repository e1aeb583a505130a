/*
 * Shows the child IDs of a box set in a list and lets the user copy or download the selected one.
 * Load reads BoxSet/Contents from a DVD XML node and fills lstChildren with each child's text, or
 * collapses the control when there are none. The copy handler adds the "I" prefix to 16-character
 * bare IDs and, depending on clsSettings.IncludeLocality, copies either the full entry or only the
 * part before the first dot. The download handler raises Download with the selected string. Each
 * handler passes any exception to clsError.ShowError.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Xml;
using System.Windows.Media.Animation;
using Newtonsoft.Json;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Data.SqlClient;

namespace ObteVio
{
    public partial class ucChildInfo : UserControl
    {
        // Event handling for download requests
        public delegate void DownloadEventHandler(string PID);
        public event DownloadEventHandler Download;

        public ucChildInfo()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Load the box set contents into the children listbox.
        /// </summary>
        public void Load(XmlNode DVDNode)
        {
            try
            {
                var ContentsNode = DVDNode.SelectSingleNode("BoxSet/Contents");
                var PID = DVDNode.SelectSingleNode("ID_LocalityID").InnerText;

                // If the Contents node is absent, SelectSingleNode returns null, so this line
                // throws and the catch reports the error instead of collapsing the control.
                if (ContentsNode.ChildNodes.Count == 0) // Will happen if no children are found.
                {
                    Visibility = System.Windows.Visibility.Collapsed;
                    return;
                }

                Visibility = System.Windows.Visibility.Visible;

                // Cleared so that calling Load again replaces the entries rather than appending to
                // them.
                lstChildren.Items.Clear();

                foreach (XmlNode ChildNode in ContentsNode.ChildNodes)
                {
                    var chPID = ChildNode.InnerText;
                    lstChildren.Items.Add(chPID);
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
           
        }

        private void cmnuCopy_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (lstChildren.SelectedIndex >= 0)
                {
                    var val = Conversions.ToString(lstChildren.SelectedValue);
                    // Splitting at the first dot separates the ID from any locality suffix, so a
                    // 16-character ID followed by ".2" gives a 16-character bareID.
                    var bareID = val.Split('.')[0];
                    // Only 16-character IDs get the prefix, and both forms receive it, so the
                    // copied text is "I" plus the ID, with or without the ".2".
                    if (bareID.Length == 16)
                    {
                        val = string.Format("I{0}", val);
                        bareID = string.Format("I{0}", bareID);
                    }

                    if (clsSettings.IncludeLocality)
                    {
                        Clipboard.SetText(val);
                    }
                    else
                    {
                        Clipboard.SetText(bareID);
                    }               
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        private void cmnuDownload_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (lstChildren.SelectedIndex >= 0)
                {
                    // Fire download event and send the PID
                    var PID = Conversions.ToString(lstChildren.SelectedValue);
                    // With no subscriber attached, the null-conditional call does nothing.
                    Download?.Invoke(PID);
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }
    }
}
