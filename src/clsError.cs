namespace ObteVio
{
    using System;
    using System.Threading;
    using System.Windows;

    public class clsError
    {
        private delegate void ErrorDelegate(Exception ex);
        /// <summary>
        /// Displays any errors raised by the program. This routine can be called from any
        /// thread within the program.
        /// </summary>
        /// <param name="ex">The exception raised</param>
        internal static void ShowError(Exception ex)
        {
           // The error dialog is a WPF window, so it can only be created on the dispatcher thread;
           // calls from that thread show it directly.
           if(Thread.CurrentThread == Application.Current.Dispatcher.Thread)
            {
                DisplayError(ex);
            }
            else
            {
                ErrorDelegate errorDel = new ErrorDelegate(DisplayError);
                // Invoke is synchronous, so the worker thread waits here until the user closes the
                // dialog.
                Application.Current.Dispatcher.Invoke(errorDel, ex);
            }
        }
        /// <summary>
        /// Overload that wraps a message in an exception
        /// </summary>
        internal static void ShowError(string Message)
        {
            // The leading newline puts the message on its own line below whatever text the dialog
            // shows before it.
            ShowError(new ApplicationException("\n" + Message));
        }
        /// <summary>
        /// Displays errors. This routine must be called from the UI thread.
        /// </summary>
        private static void DisplayError(Exception ex)
        {
            winError errDlg = new winError(ex);
            errDlg.ShowDialog();
        }
    }
}
