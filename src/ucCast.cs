/*
 * Builds a two-column WPF grid that lists a DVD profile's cast from profile XML. ShowCast loads
 * the XML into m_doc and adds a header row with the total and distinct actor counts. It then adds
 * a row for each child of DVD/Actors: either a name and role pair, or a bold divider. The indents
 * for groups and episodes, and m_rowNum (the last grid row used), persist in fields across calls;
 * only Clear resets them, so ShowCast on its own appends after the existing rows. The stored m_doc
 * lets the per-actor context menu copy the cast XML or open an IMDb name search later, and each
 * method reports exceptions through clsError.ShowError.
 */
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Runtime.CompilerServices;
using System.Xml;

namespace ObteVio
{
    /// <summary>
    /// Interaction logic for ucCast.xaml
    /// </summary>
    [DesignerGenerated()]
    public partial class ucCast : System.Windows.Controls.UserControl
    {
        /// <summary>
        /// Spaces added per nesting level. For example, an actor inside one group within an episode
        /// gets 3 + 3 = 6 leading spaces.
        /// </summary>
        private const int IndentStep = 3;
        /// <summary>
        /// Starts at -1 so the header row becomes row 0; its parity also picks the alternating row
        /// colour.
        /// </summary>
        private int m_rowNum = -1;
        /// <summary>
        /// Each Group divider adds IndentStep and each EndDiv removes it, floored at zero.
        /// </summary>
        private int m_GroupIndent = 0;
        /// <summary>
        /// Set, not accumulated, to IndentStep once any Episode divider appears; only Clear returns
        /// it to zero.
        /// </summary>
        private int m_EpisodeIndent = 0;
        /// <summary>
        /// Kept after ShowCast returns so CopyCast can read DVD/Actors and DVD/Title when the menu
        /// item is clicked.
        /// </summary>
        private XmlDocument m_doc = new XmlDocument();

        public ucCast()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Clears the cast.
        /// </summary>
        public void Clear()
        {
            try
            {
                // Only child elements are removed; row definitions already added to grdCast
                // remain.
                grdCast.Children.Clear();
                m_rowNum = -1;
                m_GroupIndent = 0;
                m_EpisodeIndent = 0;
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        /// <summary>
        /// Shows the cast.
        /// </summary>
        public void ShowCast(string ProfileXML)
        {
            try
            {
                // Malformed XML throws here and goes to the catch before any row is added.
                m_doc.LoadXml(ProfileXML);

                XmlNodeList actors = m_doc.SelectSingleNode("DVD/Actors").ChildNodes;
                // Both counts are taken over the whole list before the loop, so the header is
                // placed first.
                AddHeader(GetCastCount(actors), GetDiscreteCount(actors));

                foreach (XmlNode actor in actors)
                {
                    //Add row definition
                    var def = new RowDefinition();
                    def.Height = new GridLength(1, GridUnitType.Auto);
                    grdCast.RowDefinitions.Add(def);
                    m_rowNum += 1;

                    if (actor.Name == "Actor")
                    {
                        // A missing attribute makes the indexer return null, and .Value then
                        // throws, which ends the whole listing in the catch.
                        string FirstName = actor.Attributes["FirstName"].Value;
                        string MiddleName = actor.Attributes["MiddleName"].Value;
                        string LastName = actor.Attributes["LastName"].Value;
                        // Collapses the double space left by an empty middle name, e.g. "John
                        // Smith" becomes "John Smith". alt keeps this form, without year or
                        // credit, for the lookup.
                        string display = $"{FirstName} {MiddleName} {LastName}".Replace("  ", " ");
                        string alt = display;
                        string Role = actor.Attributes["Role"].Value;
                        string BirthYear = actor.Attributes["BirthYear"].Value;
                        // A BirthYear of "0" is not shown; otherwise the result is e.g. "John
                        // Smith (1950)".
                        if (BirthYear != "0") display = $"{display} ({BirthYear})";
                        string CreditedAs = actor.Attributes["CreditedAs"].Value;
                        // Conversions.ToBoolean parses the attribute text and throws on text it
                        // cannot convert.
                        bool Voice = Conversions.ToBoolean(actor.Attributes["Voice"].Value);
                        bool Uncredited = Conversions.ToBoolean(actor.Attributes["Uncredited"].Value);
                        bool Puppeteer = Conversions.ToBoolean(actor.Attributes["Puppeteer"].Value);
                        // The credited name follows the year, e.g. "John Smith (1950) [Johnny]".
                        if (CreditedAs != string.Empty) display += $" [{CreditedAs}]";
                        int Indent = m_GroupIndent + m_EpisodeIndent;
                        string Gap = new string(' ', Indent);
                        TextBlock txtName = new TextBlock();
                        TextBlock txtRole = new TextBlock();

                        txtName.Padding = new Thickness(0, 0, 10, 0);
                        // The trailing space and the 10 px right padding separate the name from
                        // the role column.
                        txtName.Text = Gap + display.Trim() + " ";
                        System.Windows.Controls.ContextMenu Cm = new System.Windows.Controls.ContextMenu();
                        System.Windows.Controls.MenuItem Mi1 = new System.Windows.Controls.MenuItem();
                        System.Windows.Controls.MenuItem Mi2 = new System.Windows.Controls.MenuItem();

                        // Each actor gets its own menu; Tag carries alt for ImdbLookup to read.
                        Mi1.Header = $"Lookup {alt} in IMDb";
                        Mi1.Tag = alt;
                        Mi1.Click += ImdbLookup;
                        Cm.Items.Add(Mi1);

                        Mi2.Header = "Copy cast";
                        Mi2.Click += CopyCast;
                        Cm.Items.Add(Mi2);

                        txtName.ContextMenu = Cm;
                        // Tabs are stripped and the flags are appended in a fixed order, e.g. "Bob
                        // (Voice) (Uncredited)".
                        Role = Role.Replace("\t", string.Empty);
                        if (Voice)
                            Role = $"{Role} (Voice)";
                        if (Uncredited)
                            Role = $"{Role} (Uncredited)";
                        if (Puppeteer)
                            Role = $"{Role} (Puppeteer)";
                        txtRole.Text = Role.Trim();
                        // The header is row 0, so the first cast entry is row 1 and gets
                        // MistyRose.
                        if (m_rowNum % 2 == 1)
                        {
                            txtName.Background = Brushes.MistyRose;
                            txtRole.Background = Brushes.MistyRose;
                        }
                        else
                        {
                            txtName.Background = Brushes.Azure;
                            txtRole.Background = Brushes.Azure;
                        }

                        grdCast.Children.Add(txtName);
                        grdCast.Children.Add(txtRole);
                        Grid.SetRow(txtName, m_rowNum);
                        Grid.SetRow(txtRole, m_rowNum);
                        // The name stays in the default column 0.
                        Grid.SetColumn(txtRole, 1);
                    }
                    else
                    {
                        string type = actor.Attributes["Type"].Value;
                        string display = actor.Attributes["Caption"].Value;
                        var tb = new TextBlock();

                        tb.FontWeight = FontWeights.Bold;
                        // Non-Actor children are dividers, told apart by their Type attribute.
                        switch (type)
                        {
                            case "Group":
                                tb.Background = new System.Windows.Media.SolidColorBrush((Color)System.Windows.Media.ColorConverter.ConvertFromString("#BAD6D5"));
                                // The Group caption is indented only by the episode indent, so it
                                // sits at episode level while the actors under it go one step
                                // further.
                                tb.Text = new string(' ', m_EpisodeIndent) + display;
                                m_GroupIndent += IndentStep;
                                break;

                            case "Episode":
                                tb.Background = new System.Windows.Media.SolidColorBrush((Color)System.Windows.Media.ColorConverter.ConvertFromString("#AAC0DF"));
                                // Episode captions are never indented, and consecutive episodes do
                                // not deepen the indent.
                                tb.Text = display;
                                m_EpisodeIndent = IndentStep;
                                break;

                            case "EndDiv":
                                // A matched EndDiv leaves the text empty, so no element is added.
                                // For Group, EndDiv, EndDiv, the second EndDiv gives -3, which is
                                // clamped to 0 and shown as a red warning.
                                m_GroupIndent -= IndentStep;
                                if (m_GroupIndent < 0)
                                {
                                    m_GroupIndent = 0;
                                    tb.Text = "End Divider found that does not match a start divider!";
                                    tb.Foreground = Brushes.Red;
                                    tb.Background = Brushes.White;
                                }

                                break;

                            default:
                                // Caught by the outer catch, which also stops all remaining rows.
                                throw new Exception("Unexpected divider Type");
                        }

                        // Skipped for a silent EndDiv, whose row definition then stays empty.
                        if (tb.Text != string.Empty)
                        {
                            grdCast.Children.Add(tb);
                            Grid.SetRow(tb, m_rowNum);
                            Grid.SetColumnSpan(tb, 2);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        /// <summary>
        /// Click for copy cast on context menu
        /// </summary>
        private void CopyCast(object sender, RoutedEventArgs e)
        {
            try
            {
                // The four caron letters become plain letters; all other characters pass through
                // unchanged into text labelled ISO-8859-1.
                string cast = m_doc.SelectSingleNode("DVD/Actors").OuterXml
                                .Replace("š", "s").Replace("Š", "S").Replace("ž", "z").Replace("Ž", "Z");
                // InnerXml keeps the title's escaping, so it is inserted as markup unchanged.
                string Title = m_doc.SelectSingleNode("DVD/Title").InnerXml;
                // The clipboard text is a CastInformation root holding a Title element followed by
                // the Actors element verbatim.
                System.Windows.Clipboard.SetText("<?xml version=\"1.0\" encoding=\"ISO-8859-1\"?>\r\n<CastInformation>"
                                                + $"<Title>{Title}</Title>" + cast + "</CastInformation>");
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        /// <summary>
        /// Click for name look up on context menu
        /// </summary>
        private void ImdbLookup(object sender, RoutedEventArgs e)
        {
            try
            {
                MenuItem mi = (MenuItem)sender;
                // A null Tag becomes an empty string, and percent-encoding turns spaces into %20.
                string name = Uri.EscapeDataString(Convert.ToString(mi.Tag) ?? string.Empty);
                // Any failure to launch the URL is reported by the catch.
                System.Diagnostics.Process.Start($"https://www.imdb.com/find?s=nm&q={name}&ref_=nv_sr_sm");
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        /// <summary>
        /// Adds the header.
        /// </summary>
        /// <param name="TotalCount">The total cast count.</param>
        /// <param name="DiscreteCount">The discrete actor count.</param>
        private void AddHeader(int TotalCount, int DiscreteCount)
        {
            try
            {
                var def = new RowDefinition();
                def.Height = new GridLength(1, GridUnitType.Auto);
                grdCast.RowDefinitions.Add(def);
                // After Clear, m_rowNum goes from -1 to 0, matching the default row that the
                // header text lands in.
                m_rowNum += 1;

                var tbox = new TextBlock();
                tbox.HorizontalAlignment = System.Windows.HorizontalAlignment.Center;
                // For example, 12 entries with 10 distinct names give "Cast (12 / 10)"; equal
                // counts show a single number.
                if (TotalCount == DiscreteCount)
                    tbox.Text = $"Cast ({TotalCount})";
                else
                    tbox.Text = $"Cast ({TotalCount} / {DiscreteCount})";
                grdCast.Children.Add(tbox);
                // No row is set, so the header text takes the default row 0 and spans both
                // columns.
                Grid.SetColumnSpan(tbox, 2);
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        /// <summary>
        /// Gets the cast count.
        /// </summary>
        /// <param name="NodeList">The node list.</param>
        private int GetCastCount(XmlNodeList NodeList)
        {
            int Count = 0;

            try
            {
                // Dividers are excluded, and a person listed twice is counted twice.
                foreach (XmlNode Node in NodeList)
                {
                    if (Node.Name == "Actor")
                        Count += 1;
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }

            return Count;
        }

        /// <summary>
        /// Gets the discrete actor count.
        /// </summary>
        /// <param name="Nodelist">The nodelist.</param>
        private int GetDiscreteCount(XmlNodeList Nodelist)
        {
            var ls = new List<string>();

            try
            {
                foreach (XmlNode Node in Nodelist)
                {
                    if (Node.Name == "Actor")
                    {
                        string FirstName = Node.Attributes["FirstName"].Value;
                        string MiddleName = Node.Attributes["MiddleName"].Value;
                        string LastName = Node.Attributes["LastName"].Value;
                        // Uses the same name normalization as ShowCast, compared case-sensitively.
                        // Birth year and credited name are ignored, so two people sharing a name
                        // count once.
                        string name = $"{FirstName} {MiddleName} {LastName}".Replace("  ", " ");
                        if (!ls.Contains(name))
                            ls.Add(name);
                    }
                }
            }
            catch (Exception ex)
            {
                // On failure, the number of names gathered so far is returned.
                clsError.ShowError(ex);
            }

            return ls.Count();
        }
    }
}
