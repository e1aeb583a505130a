/*
 * Shows a parent disc's title and ID from an XmlDocument. Load stores the child ID in txtBack's
 * Tag, and a mouse press on txtBack raises TitleSelected with that ID as a string.
 */
#pragma warning disable CS8632

using System.Xml;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace ObteVio
{
    public partial class ucParentInfo
    {
        public ucParentInfo()
        {
            InitializeComponent();
        }

        public event TitleSelectedEventHandler TitleSelected;
        public delegate void TitleSelectedEventHandler(string ID);
        public void Load(XmlDocument doc, string ChildID)
        {
            txtTitle.Text = doc.SelectSingleNode("DVD/Title").InnerText;
            txtUPC.Text = doc.SelectSingleNode("DVD/ID").InnerText;
            // Load must run before txtBack is pressed, so that the Tag holds an ID to report.
            txtBack.Tag = ChildID;
        }

        private void txtBack_MouseDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            // Copying the event to a local before the null check keeps a handler removed in
            // between from being invoked.
            var handler = TitleSelected;
            if (handler != null)
            {
                handler(Conversions.ToString(txtBack.Tag));
            }
        }

    }

}
