/*
 * Shows the features that are both selected in clsFeatures.FeatureDict and present in a DVD's
 * feature node. Load clears the list and walks the dictionary values in enumeration order, calling
 * ShowFeature for each selected entry. ShowFeature reads the child element named by the entry's
 * Name: boolean features add their Header when the value is true, while "OtherFeatures" adds its
 * free text, wrapped and prefixed with the header. A placeholder line is shown when nothing was
 * added.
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
    public partial class ucFeatures : UserControl
    {
        public ucFeatures()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Load "Features" node into the features listbox.
        /// </summary>
        public void Load(XmlNode FeatureNode)
        {
            try
            {
                lstFeatures.Items.Clear();

                foreach (var feature in clsFeatures.FeatureDict.Values)
                {
                    if (feature.Selected)
                    {
                        // ShowFeature catches its own exceptions, so one missing or unparsable
                        // element is reported and the loop goes on to the next feature.
                        ShowFeature(FeatureNode, feature.Name, feature.Header);
                    }
                }

                // The placeholder also appears when features are selected but every one of them is
                // false.
                if (lstFeatures.Items.Count == 0)
                {
                    lstFeatures.Items.Add("No features specified");
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        public void Clear()
        {
            lstFeatures.Items.Clear();
        }

        private void ShowFeature(XmlNode FeatureNode, string Name, string Header)
        {
            try
            {
                // Name is used as an XPath relative to FeatureNode. A missing element yields null
                // here, which throws and is reported by the catch below.
                var val = FeatureNode.SelectSingleNode(Name).InnerText;

                // The comment is special case.
                if (Operators.CompareString(Name, "OtherFeatures", false) != 0)
                {
                    // Text that Conversions.ToBoolean cannot convert throws, and that feature is
                    // skipped after the error is shown.
                    if (Conversions.ToBoolean(val))
                    {
                        lstFeatures.Items.Add(Header);
                    }
                }
                else if (Operators.CompareString(val.Trim(), string.Empty, false) != 0)
                {
                    // Because string can be very long, wrap it.
                    var tb = new TextBlock();
                    // The width cap makes long free text wrap inside the list instead of widening
                    // it. Whitespace-only text adds no entry at all.
                    tb.MaxWidth = 200d;
                    tb.TextWrapping = TextWrapping.Wrap;
                    tb.Text = string.Format("{0}: {1}", Header, val);
                    lstFeatures.Items.Add(tb);
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }
    }
}
