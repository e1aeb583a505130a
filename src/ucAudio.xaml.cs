/*
 * Fills lstAudio with one line per AudioTrack child of the given node, or a single placeholder
 * entry when there are none. Load clears the list first, so repeated loads replace it rather than
 * append to it.
 */
#pragma warning disable CS8632

using System;
using System.Runtime.CompilerServices;
using System.Xml;
using Microsoft.VisualBasic;

namespace ObteVio
{
    public partial class ucAudio
    {
        public ucAudio()
        {
            InitializeComponent();
        }

        public void Load(XmlNode Audio)
        {
            try
            {
                lstAudio.Items.Clear();
                var nodes = Audio.SelectNodes("AudioTrack");
                if (nodes.Count == 0)
                {
                    lstAudio.Items.Add("No audio info");
                }
                else
                {
                    foreach (XmlNode audioTrack in nodes)
                    {
                        // Joins the three child texts with spaces, e.g. content "Main", format
                        // "Dolby Digital" and channels "5.1" give "Main Dolby Digital 5.1". A
                        // missing child makes SelectSingleNode return null, and reading its
                        // InnerText throws into the catch.
                        string txt = audioTrack.SelectSingleNode("AudioContent").InnerText + " " + audioTrack.SelectSingleNode("AudioFormat").InnerText + " " + audioTrack.SelectSingleNode("AudioChannels").InnerText;
                        lstAudio.Items.Add(txt);
                    }
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        public void Clear()
        {
            lstAudio.Items.Clear();
        }
    }

}
