/*
 * Displays an error report for the exception passed to the constructor. On load it fills in the
 * product name, the three-part version, the current time, the OS name and a trimmed copy of the
 * exception text. The email button copies those same text boxes into a mailto link, so it depends
 * on Loaded having run first.
 */
using System;
using System.Text;
using System.Reflection;
using System.Diagnostics;
using System.Windows;

namespace ObteVio
{
    public partial class winError : Window
    {
        /// <summary>
        /// Set in the constructor and read only when the window loads.
        /// </summary>
        private Exception m_Ex;

        public winError(Exception ex)
        {
            this.Loaded += winError_Loaded;
            InitializeComponent();
            m_Ex = ex;
        }

        private void winError_Loaded(object sender, RoutedEventArgs e)
        {
            Microsoft.VisualBasic.ApplicationServices.AssemblyInfo oAssembly = new Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(Assembly.GetExecutingAssembly());

            txtProgram.Text = oAssembly.ProductName;
            txtVersion.Text = string.Format("{0}.{1}.{2}", oAssembly.Version.Major, oAssembly.Version.Minor, oAssembly.Version.Build);
            oAssembly = null;
            txtTime.Text = DateTime.Now.ToShortDateString() + " " + DateTime.Now.ToLongTimeString();
            txtOS.Text = new Microsoft.VisualBasic.Devices.ComputerInfo().OSFullName;

            txtError.Text = FilterErrorText(m_Ex.ToString());
        }

        private string FilterErrorText(string ErrorText)
        {
            // Splitting on '\r' alone leaves each later piece starting with the '\n' of its line
            // break, so the appended pieces still come out on separate lines.
            string[] arrErrors = ErrorText.Split('\r');
            StringBuilder sb = new StringBuilder();

            // The first piece is the exception type and message. It is appended before the loop
            // and would be appended a second time if it contained ".cs:".
            sb.Append(arrErrors[0]);
            foreach (string err in arrErrors)
            {
                // Only stack frames that carry ".cs:" source info are kept; all other frames are
                // dropped.
                if (err.Contains(".cs:"))
                {
                    sb.Append(err);
                }
            }
            return sb.ToString();
        }

        private void btnEmail_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                string sEmail = "support@dvdbrowser.example";
                string sMsg = string.Format("Error in {0}", txtProgram.Text);
                // %0D%0A is the percent-encoded CR LF, used so that the mailto body keeps its line
                // breaks.
                string sBody = string.Format("{0} ver. {1}%0D%0ATime: {2}%0D%0AOS: {3}%0D%0A%0D%0A{4}",
                    txtProgram.Text, txtVersion.Text, txtTime.Text, txtOS.Text, txtError.Text.Replace("\r\n", "%0D%0A"));

                // The mailto link is passed to Process.Start, which relies on the system's
                // registered mail handler to open a new message.
                Process.Start(string.Format("mailto:{0}?subject={1}&body={2}", sEmail, sMsg, sBody));
            }
            catch (Exception)
            {
                MessageBox.Show("Unable to create email");
            }
            finally
            {
                // The window closes in every case, including after the "Unable to create email"
                // message box.
                this.Close();
            }
        }

        #region "Events"
        private void btnOK_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }
        #endregion
    }
}
