using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Xml;
using System.Windows.Media.Animation;
using Newtonsoft.Json;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Data.SqlClient;

namespace ObteVio
{
    public partial class ucGenres : UserControl
    {
        bool _HasAdultGenre;

        public ucGenres()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Does this instance of the user control have an Adult genre?
        /// </summary>
        public bool HasAdultGenre
        {
            get
            {
                return _HasAdultGenre;
            }
            set
            {
                _HasAdultGenre = value;
            }
        }

        /// <summary>
        /// Load the genres in to the control.
        /// </summary>
        public void Load(XmlNode GenreNode)
        {
            try
            {
                // Reset both the list and the flag first so a previous entry's genres or Adult
                // state never carry over.
                Clear();
                HasAdultGenre = false;

                // Find all genres and add to the list control
                var genres = GenreNode.SelectNodes("Genre");

                // With no Genre children a placeholder row is shown and HasAdultGenre stays false.
                if (genres.Count == 0)
                {
                    lstGenres.Items.Add("No genres specified");
                }
                else
                {
                    foreach (XmlNode genre in genres)
                    {
                        lstGenres.Items.Add(genre.InnerText);

                        // Ordinal, case-sensitive match: only exactly "Adult" sets the flag;
                        // "adult" does not.
                        if (Operators.CompareString(genre.InnerText, "Adult", false) == 0)
                        {
                            HasAdultGenre = true;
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
        /// Clear out the list.
        /// </summary>
        public void Clear()
        {
            lstGenres.Items.Clear();
        }
    }
}
