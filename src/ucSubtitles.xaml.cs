/*
 * Rebuilds lstSubtitles as an underlined "Subtitles:" TextBlock heading followed by the text of
 * each Subtitle child of the given node.
 */
#pragma warning disable CS8632

using System.Runtime.CompilerServices;
using System.Windows;
using System.Xml;

namespace ObteVio
{
    public partial class ucSubtitles
    {
        public ucSubtitles()
        {
            InitializeComponent();
        }

        public void Load(XmlNode SubtitleNode)
        {
            Clear();
            var subtTitle = new System.Windows.Controls.TextBlock();
            subtTitle.Text = "Subtitles:";
            subtTitle.TextDecorations = TextDecorations.Underline;
            lstSubtitles.Items.Add(subtTitle);
            // There is no try/catch here, so a null node propagates its exception to the caller.
            foreach (XmlNode n in SubtitleNode.SelectNodes("Subtitle"))
                lstSubtitles.Items.Add(n.InnerText);
        }

        public void Clear()
        {
            lstSubtitles.Items.Clear();
        }
    }

}
