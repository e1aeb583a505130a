/*
 * Asks whether to copy cast, crew or both from a selected profile to a named local profile. The
 * answer comes back through DialogResult.
 */
using System;
using System.Windows;

namespace ObteVio
{
    public partial class winConfirm : Window
    {
        /// <summary>
        /// Three states pick the wording: null means cast and crew, true means cast only, false
        /// means crew only.
        /// </summary>
        public bool? IsCast { get; set; }
        public string LocalTitle { get; set; }

        public winConfirm()
        {
            this.Loaded += winConfirm_Loaded;
            InitializeComponent();
        }

        private void winConfirm_Loaded(object sender, RoutedEventArgs e)
        {
            try
            {
                string sWhat;

                if (IsCast == null)
                {
                    sWhat = "cast and crew";
                }
                else if (IsCast == true)
                {
                    sWhat = "cast";
                }
                else
                {
                    sWhat = "crew";
                }

                // With IsCast false and LocalTitle "Movie", the text reads "Assign crew from this
                // selected profile" and, on the next line, "to your local profile "Movie"".
                txtQuery.Text = string.Format("Assign {0} from this selected profile", sWhat) + "\r\n" +
                    string.Format("to your local profile \"{0}\"", LocalTitle);
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        private void btnNo_Click(object sender, RoutedEventArgs e)
        {
            // Setting DialogResult closes a window opened with ShowDialog, and the value becomes
            // that call's return value.
            this.DialogResult = false;
        }

        private void btnYes_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = true;
        }
    }
}
