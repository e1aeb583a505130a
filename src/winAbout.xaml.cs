using System;
using System.IO;
using System.Reflection;
using System.Windows;

namespace ObteVio
{
    public partial class winAbout : Window
    {
        #region "Events"

        public winAbout()
        {
            this.Loaded += winAbout_Loaded;
            InitializeComponent();
        }

        private void btnOK_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        private void hlink_RequestNavigate(object sender, System.Windows.Navigation.RequestNavigateEventArgs e)
        {
            try
            {
                System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo(e.Uri.AbsoluteUri));
                // The event is marked handled only after the process starts without throwing.
                e.Handled = true;
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        private void winAbout_Loaded(object sender, RoutedEventArgs e)
        {
            try
            {
                // The date shown is the assembly file's last write time on disk, not a value taken
                // from the version number.
                DateTime di = new FileInfo(Assembly.GetExecutingAssembly().Location).LastWriteTime;
                string sNewVer;
                Microsoft.VisualBasic.ApplicationServices.AssemblyInfo info = new Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(Assembly.GetExecutingAssembly());

                txtProgram.Text = info.ProductName;

                Version v = info.Version;
                txtVersion.Text = string.Format("Version {0}.{1}.{2} {3}", v.Major, v.Minor, v.Build, di.ToShortDateString());
                v = null;
                txtCopyright.Text = info.Copyright;

                sNewVer = clsUpdate.CheckUpdate();

                // A null or empty result from CheckUpdate means no newer version, so only the
                // "current" panel is made visible.
                if (string.IsNullOrEmpty(sNewVer))
                {
                    brdCurrent.Visibility = Visibility.Visible;
                }
                else
                {
                    brdNewVersion.Visibility = Visibility.Visible;
                    txtNewVer.Text = string.Format("Version {0} is available.", sNewVer);
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        #endregion
    }
}
