/*
 * Lists the side IDs of every disc in a DVD node and copies the selected one to the clipboard.
 * Load also stores ID_LocalityID in m_Locality, which the copy handler reads to build the suffix,
 * so Load must run before any copy. The control stays collapsed unless at least one non-empty side
 * ID was added.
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
    public partial class ucDiscs : UserControl
    {
        string m_Locality;
        public ucDiscs()
        {
            InitializeComponent();
        }

         public void Load(XmlNode DVDNode)
        {
            try
            {
                // Collapsing first leaves the control hidden both when no IDs are found and when a
                // missing node throws partway through.
                this.Visibility = Visibility.Collapsed;
                var DiscsNode = DVDNode.SelectSingleNode("Discs");
                m_Locality = DVDNode.SelectSingleNode("ID_LocalityID").InnerText;

                lstDiscs.Items.Clear();

                foreach (XmlNode discNode in DiscsNode.ChildNodes)
                {
                    var SideA = discNode.SelectSingleNode("DiscIDSideA").InnerText;
                    var SideB = discNode.SelectSingleNode("DiscIDSideB").InnerText;

                    // Empty side IDs are skipped, so a single-sided disc adds one entry and a
                    // double-sided disc adds two.
                    if (!string.Equals(SideA, string.Empty))
                    {
                        lstDiscs.Items.Add(SideA);
                    }

                    if (!string.Equals(SideB, string.Empty))
                    {
                        lstDiscs.Items.Add(SideB);
                    }
                }

                if (lstDiscs.Items.Count > 0)
                {
                    this.Visibility = Visibility.Visible;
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
                if (lstDiscs.SelectedIndex >= 0)
                {
                    var val = Conversions.ToString(lstDiscs.SelectedValue);
                    // A 16-character ID is given the "I" prefix before any locality is appended.
                    if (val.Length == 16)
                    {
                        val = string.Format("I{0}", val);
                    }
                    // A locality of "0" is never appended. Any other value is added after a dot
                    // when IncludeLocality is set, so ID "X" with locality "3" is copied as "X.3".
                    if (Operators.CompareString(m_Locality, "0", false) != 0)
                    {
                        if (clsSettings.IncludeLocality)
                        {
                            val = string.Format("{0}.{1}", val, m_Locality);
                        }
                    }
                    Clipboard.SetText(val);
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }
    }
}
