/*
 * Rebuilds lstStudios as an underlined "Studios:" heading followed by the text of each Studio
 * child. Any exception goes to clsError.ShowError.
 */
#pragma warning disable CS8632

using System;
using System.Xml;
using System.Runtime.CompilerServices;
using System.Windows;
using Microsoft.VisualBasic;

namespace ObteVio
{
    public partial class ucStudios
    {
        public ucStudios()
        {
            InitializeComponent();
        }

        public void Load(XmlNode StudiosNode)
        {
            try
            {
                Clear();
                // The heading is a TextBlock rather than a string so it can carry the underline.
                // It is added before the loop, so it stays first and appears even when the node
                // has no Studio children.
                var studioTitle = new System.Windows.Controls.TextBlock();
                studioTitle.Text = "Studios:";
                studioTitle.TextDecorations = TextDecorations.Underline;
                lstStudios.Items.Add(studioTitle);

                foreach (XmlNode studioNode in StudiosNode.SelectNodes("Studio"))
                    lstStudios.Items.Add(studioNode.InnerText);
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        public void Clear()
        {
            lstStudios.Items.Clear();
        }
    }

}
