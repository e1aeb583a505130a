/*
 * Shows each entry of the shared clsFeatures.FeatureDict as a checkbox in a dialog and, on OK,
 * writes the checked states back into that dictionary. Checkboxes are built in the dictionary's
 * value order, and the write-back pairs them with the values by the same index, so the dictionary
 * must not change while the dialog is open. Cancel leaves the dictionary as it was.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace ObteVio
{
    public partial class winFeatures : Window
    {
        public winFeatures()
        {
            Loaded += new RoutedEventHandler(winFeatures_Loaded);
            InitializeComponent();
        }

        private void winFeatures_Loaded(object sender, RoutedEventArgs e)
        {
            try
            {
                for (int i = 0; i < clsFeatures.FeatureDict.Count; i++)
                {
                    // The Tag keeps the dictionary key so UpdateFeatureDict can store the result
                    // under the same entry.
                    clsFeatures.sFeature sFeature = Enumerable.ElementAtOrDefault(clsFeatures.FeatureDict.Values, i);
                    var oCheck = new CheckBox
                    {
                        Content = sFeature.Header,
                        IsChecked = sFeature.Selected,
                        Tag = sFeature.Name
                    };
                    spFeatures.Children.Add(oCheck);
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            // Setting DialogResult closes a window shown with ShowDialog and returns false to the
            // caller.
            DialogResult = false;
        }

        private void btnOK_Click(object sender, RoutedEventArgs e)
        {
            UpdateFeatureDict();
            // Set after the update so the caller sees the new selections once ShowDialog returns
            // true.
            DialogResult = true;
        }

        private void UpdateFeatureDict()
        {
            try
            {
                for (int i = 0; i < clsFeatures.FeatureDict.Count; i++)
                {
                    clsFeatures.sFeature sFeature = Enumerable.ElementAtOrDefault(clsFeatures.FeatureDict.Values, i);
                    // Child i was created from the i-th value in the load loop, so it carries that
                    // feature's state.
                    var oCheck = (CheckBox)spFeatures.Children[i];
                    sFeature.Selected = (bool)oCheck.IsChecked;
                    // The updated value is stored back under the key held in the checkbox's Tag.
                    clsFeatures.FeatureDict[Conversions.ToString(oCheck.Tag)] = sFeature;
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        private void cmnuCheckAll_Click(object sender, RoutedEventArgs e)
        {
            CheckUncheck(true);
        }

        private void cmnuUncheckAll_Click(object sender, RoutedEventArgs e)
        {
            CheckUncheck(false);
        }

        private void CheckUncheck(bool Check)
        {
            try
            {
                // Only the checkboxes change here; the dictionary is updated only if OK is pressed
                // afterwards.
                for (int i = 0; i < spFeatures.Children.Count; i++)
                    ((CheckBox)spFeatures.Children[i]).IsChecked = Check;
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }
    }
}
