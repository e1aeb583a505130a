/*
 * Fills the media type, case type and runtime text fields from a DVD node. The MediaTypes flags
 * are collected in the fixed order 4K UltraHD, Blu-ray, HDDVD, DVD and joined with commas, except
 * that a lone DVD shows the video standard instead. The runtime can get a PAL-adjusted figure.
 * Load has no try/catch, so a missing node or non-numeric runtime throws to the caller. Clear
 * empties all three fields.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Xml;
using System.Windows.Media.Animation;
using Newtonsoft.Json;
using System.Collections.Generic;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Data.SqlClient;

namespace ObteVio
{
    public partial class ucMisc : UserControl
    {
        public ucMisc()
        {
            InitializeComponent();
        }

        public void Load(XmlNode DVD)
        {
            var runtime = DVD.SelectSingleNode("RunningTime").InnerText;
            var vidStandard = DVD.SelectSingleNode("Format/FormatVideoStandard").InnerText;

            // Gather Media Types
            var colMedia = new List<string>();

            // The comparison is binary, so only lowercase "true" sets a flag.
            if (Operators.CompareString(DVD.SelectSingleNode("MediaTypes/UltraHD").InnerText, "true", false) == 0)
            {
                colMedia.Add("4K UltraHD");
            }

            if (Operators.CompareString(DVD.SelectSingleNode("MediaTypes/BluRay").InnerText, "true", false) == 0)
            {
                colMedia.Add("Blu-ray");
            }

            if (Operators.CompareString(DVD.SelectSingleNode("MediaTypes/HDDVD").InnerText, "true", false) == 0)
            {
                colMedia.Add("HDDVD");
            }

            if (Operators.CompareString(DVD.SelectSingleNode("MediaTypes/DVD").InnerText, "true", false) == 0)
            {
                colMedia.Add("DVD");
            }

            var caseType = DVD.SelectSingleNode("CaseType").InnerText;

            // A missing node counts as no slipcover, as does any text but "true".
            if (Operators.CompareString(DVD.SelectSingleNode("CaseSlipCover")?.InnerText, "true", false) == 0)
            {
                caseType = caseType + " Slipcover";
            }

            txtCaseType.Text = caseType;

            string media;

            // For example, only the DVD flag with standard "NTSC" gives "DVD NTSC", while Blu-ray
            // plus DVD gives "Blu-ray, DVD".
            if (colMedia.Count == 1 && Operators.CompareString(colMedia[0], "DVD", false) == 0)
            {
                media = string.Format("DVD {0}", vidStandard);
            }
            else
            {
                // With no flags set, this is the empty string.
                media = string.Join(", ", colMedia.ToArray());

            }

            txtMediaType.Text = media;

            // Runtime
            if (Conversions.ToDouble(runtime) > 0d)
            {
                // DVD is always last in the list, so the joined text starts with "DVD" only when
                // DVD is the single media type.
                if (media.StartsWith("DVD") && Operators.CompareString(vidStandard, "PAL", false) == 0 && clsSettings.RecalcPAL)
                {
                    // Multiplies by 25/24 and rounds, so 96 becomes "96 (100) minutes". Math.Round
                    // rounds halves to even, so 12.5 becomes 12, and the checked cast throws if
                    // the result exceeds the int range.
                    runtime = string.Format("{0} ({1}) minutes", runtime, checked((int)Math.Round(Conversions.ToDouble(runtime) * 25d / 24d)));
                }
                else
                {
                    runtime = string.Format("{0} minutes", runtime);
                }

                txtRuntime.Text = runtime;
            }
            else
            {
                // Zero and negative runtimes both end up here.
                txtRuntime.Text = "No runtime given";
            }
        }

        public void Clear()
        {
            txtMediaType.Text = string.Empty;
            txtCaseType.Text = string.Empty;
            txtRuntime.Text = string.Empty;
        }
    }
}
