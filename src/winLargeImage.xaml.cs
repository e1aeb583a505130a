/*
 * A window that shows a BitmapImage passed in by the caller and keeps its position and size in
 * clsSettings between uses. On load, the saved geometry is restored only if a height was stored
 * earlier. On closing, the current geometry is rounded and saved.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Imaging;

namespace ObteVio
{
	public partial class winLargeImage : Window
	{
		private BitmapImage m_Source;

		public winLargeImage(BitmapImage Source)
		{
			Loaded += new RoutedEventHandler(winLargeImage_Loaded);
			Closing += new System.ComponentModel.CancelEventHandler(winLargeImage_Closing);
			InitializeComponent();
			// Kept until Loaded, which assigns it to the image control.
			m_Source = Source;
		}

		private void winLargeImage_Loaded(object sender, RoutedEventArgs e)
		{
            try
            {
                imgLarge.Source = m_Source;
                // A stored height of zero means no geometry has been saved yet, so the window
                // keeps its default placement and size.
                if (clsSettings.LargeWinHeight > 0)
                {
                    this.Top = clsSettings.LargeWinTop;
                    this.Left = clsSettings.LargeWinLeft;
                    this.Height = clsSettings.LargeWinHeight;
                    this.Width = clsSettings.LargeWinWidth;
                    this.SizeChanged += new SizeChangedEventHandler(winLargeImage_SizeChanged);
                    // The width then follows the image while the height keeps its saved value.
                    this.SizeToContent = SizeToContent.Width;
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

		private void winLargeImage_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
            try
            {
                // Math.Round rounds halves to even, so a Top of 120.5 is saved as 120 and 120.6 as
                // 121. A value outside the int range makes checked throw, which the handler
                // reports.
                clsSettings.LargeWinTop = checked((int)Math.Round(this.Top));
                clsSettings.LargeWinLeft = checked((int)Math.Round(this.Left));
                clsSettings.LargeWinHeight = checked((int)Math.Round(this.Height));
                clsSettings.LargeWinWidth = checked((int)Math.Round(this.Width));
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }
		private void winLargeImage_SizeChanged(object sender, SizeChangedEventArgs e)
		{
			// A resize by the user switches SizeToContent back to Manual, so it is set again here
			// to let the width follow the image's new height.
			this.SizeToContent = SizeToContent.Width; // Adjust width when vertical resizing
		}
	}
}
