namespace ObteVio.My
{
    /// <summary>
    /// The My.Application shortcut that clsUpdate, clsWindowPosition and clsSaveToXML use.
    /// </summary>
    internal static class MyWpfExtension
    {
        /// <summary>
        /// The running ObteVio.Application of App.xaml.cs.
        /// </summary>
        internal static ObteVio.Application Application
        {
            get
            {
                return (ObteVio.Application)System.Windows.Application.Current;
            }
        }
    }
}
