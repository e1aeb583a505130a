/*
 * A modal dialog that shows the filter flags held in clsFilterDef as checkboxes and writes them
 * back when OK is pressed. On load, LoadFilters copies the stored flags into the boxes. The
 * Checked and Unchecked handlers keep a running count of ticked boxes in m_NumFilters. OK is
 * refused while that count is zero.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;

namespace ObteVio
{
	public partial class winFilter: Window
	{
		/// <summary>
		/// Raised by the Checked handler and lowered by the Unchecked handler, so it tracks ticked
		/// boxes only as far as those handlers are attached to each checkbox.
		/// </summary>
		private int m_NumFilters = 0;
		public winFilter()
		{
			Loaded += new RoutedEventHandler(winFilter_Loaded);
			InitializeComponent();
		}
		private void btkCancel_Click(object sender, System.Windows.RoutedEventArgs e)
		{
			this.DialogResult = false;
		}
		private void btnOK_Click(object sender, System.Windows.RoutedEventArgs e)
		{
			// A count of zero leaves the dialog open with a warning, so nothing is saved.
			if (m_NumFilters > 0)
			{
				// SaveFilters handles its own exceptions, so DialogResult is still set to true
				// after a failed save.
				SaveFilters();
				// Setting DialogResult closes a window opened with ShowDialog and returns this
				// value to the caller.
				this.DialogResult = true;
			}
			else
			{
				System.Windows.MessageBox.Show("No filters set!", "ObteVio", MessageBoxButton.OK, MessageBoxImage.Exclamation);
			}
		}
		private void SaveFilters()
		{
			try
			{
				// GetValueOrDefault turns an indeterminate (null) checkbox into false.
				clsFilterDef.MediaDVD = chkDVD.IsChecked.GetValueOrDefault();
				clsFilterDef.MediaBluray = chkBluRay.IsChecked.GetValueOrDefault();
				clsFilterDef.Media4KUHD = chk4K.IsChecked.GetValueOrDefault();
				clsFilterDef.VideoFullscreen = chkFullScreen.IsChecked.GetValueOrDefault();
				clsFilterDef.VideoWidescreen = chkWidescreen.IsChecked.GetValueOrDefault();
				clsFilterDef.AudioAtmos = chkAtmos.IsChecked.GetValueOrDefault();
				clsFilterDef.AudioLossless = chkLossless.IsChecked.GetValueOrDefault();
				clsFilterDef.LangEnglish = ChkLangEnglish.IsChecked.GetValueOrDefault();
				clsFilterDef.LangFrench = ChkLangFrench.IsChecked.GetValueOrDefault();
				clsFilterDef.LangGerman = ChkLangGerman.IsChecked.GetValueOrDefault();
				clsFilterDef.LangSpanish = ChkLangSpanish.IsChecked.GetValueOrDefault();
				clsFilterDef.SubEnglish = ChkSubEnglish.IsChecked.GetValueOrDefault();
				clsFilterDef.SubFrench = ChkSubFrench.IsChecked.GetValueOrDefault();
				clsFilterDef.SubGerman = ChkSubGerman.IsChecked.GetValueOrDefault();
				clsFilterDef.SubSpanish = ChkSubSpanish.IsChecked.GetValueOrDefault();
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}
		private void LoadFilters()
		{
			try
			{
				// This reset has to come before the assignments below, because setting IsChecked
				// to true raises Checked, which increments the count.
				m_NumFilters = 0; // All checkboxes start off, each one checked here is counted
				chkDVD.IsChecked = clsFilterDef.MediaDVD;
				chkBluRay.IsChecked = clsFilterDef.MediaBluray;
				chk4K.IsChecked = clsFilterDef.Media4KUHD;
				chkFullScreen.IsChecked = clsFilterDef.VideoFullscreen;
				chkWidescreen.IsChecked = clsFilterDef.VideoWidescreen;
				chkAtmos.IsChecked = clsFilterDef.AudioAtmos;
				chkLossless.IsChecked = clsFilterDef.AudioLossless;
				ChkLangEnglish.IsChecked = clsFilterDef.LangEnglish;
				ChkLangFrench.IsChecked = clsFilterDef.LangFrench;
				ChkLangGerman.IsChecked = clsFilterDef.LangGerman;
				ChkLangSpanish.IsChecked = clsFilterDef.LangSpanish;
				ChkSubEnglish.IsChecked = clsFilterDef.SubEnglish;
				ChkSubFrench.IsChecked = clsFilterDef.SubFrench;
				ChkSubGerman.IsChecked = clsFilterDef.SubGerman;
				ChkSubSpanish.IsChecked = clsFilterDef.SubSpanish;
			}
			catch(Exception ex)
			{
				  clsError.ShowError(ex);
			}
		}
		private void winFilter_Loaded(object sender, RoutedEventArgs e)
		{
			LoadFilters();
		}
		private void chkAtmos_Checked(object sender, RoutedEventArgs e)
		{
			m_NumFilters++; // Count set filters, only accept if some were set
		}

		private void chkWidescreen_Unchecked(object sender, RoutedEventArgs e)
		{
			// Only reached from a box that was already checked, so with matching handlers the
			// count cannot go below zero.
			m_NumFilters--;
		}
	}
}
