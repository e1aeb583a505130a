/*
 * Turns a disc's format XML into two lines of text. txtAspect gets the aspect ratio, labelled
 * anamorphic or not for wide DVD ratios. txtColor gets the color kinds flagged "true". Load
 * overwrites both fields, and Clear blanks them.
 */
#pragma warning disable CS8632

using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Xml;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace ObteVio
{
    public partial class ucVideo
    {
        public ucVideo()
        {
            InitializeComponent();
        }

        public void Load(XmlNode Format, bool IsDVD)
        {
            string aspectRatioValue = Format.SelectSingleNode("FormatAspectRatio").InnerText;
            bool is16X9 = Conversions.ToBoolean(Format.SelectSingleNode("Format16X9").InnerText);
            string typeDesc = string.Empty;
            // Val parses the leading number, so "1.78" gives 1.78 > 1.37 and a DVD gets a label
            // from Format16X9. "1.33", an empty ratio (Val gives 0) or any non-DVD leaves typeDesc
            // empty.
            if (IsDVD && Conversion.Val(aspectRatioValue) > 1.37d)
            {
                if (is16X9)
                {
                    typeDesc = "Anamorphic";
                }
                else
                {
                    typeDesc = "Non-anamorphic";
                }
            }

            // An empty ratio becomes a placeholder. "1.78" on an anamorphic DVD reads "1.78:1
            // Anamorphic", and an empty typeDesc leaves a trailing space after ":1".
            if (Information.IsNothing(aspectRatioValue) || Operators.CompareString(aspectRatioValue, string.Empty, false) == 0)
            {
                aspectRatioValue = "unknown or n/a";
            }
            else
            {
                aspectRatioValue = string.Format("{0}:1 {1}", aspectRatioValue, typeDesc);
            }

            txtAspect.Text = string.Format("Aspect ratio: {0}", aspectRatioValue);

            var colorList = new List<string>();
            // CompareString with false is a binary, case-sensitive match, so only the exact text
            // "true" counts and "True" adds nothing.
            if (Operators.CompareString(Format.SelectSingleNode("ColorFormat/ClrColor").InnerText, "true", false) == 0)
            {
                colorList.Add("in Color");
            }

            if (Operators.CompareString(Format.SelectSingleNode("ColorFormat/ClrBlackAndWhite").InnerText, "true", false) == 0)
            {
                colorList.Add("in Black & White");
            }

            if (Operators.CompareString(Format.SelectSingleNode("ColorFormat/ClrColorized").InnerText, "true", false) == 0)
            {
                colorList.Add("Colorized");
            }

            if (Operators.CompareString(Format.SelectSingleNode("ColorFormat/ClrMixed").InnerText, "true", false) == 0)
            {
                colorList.Add("in Mixed colors");
            }

            string colorInfo;
            if (colorList.Count == 0)
            {
                colorInfo = "No color info";
            }
            else
            {
                // Flags join in check order, e.g. color plus black and white gives "The movie is
                // in Color and in Black & White".
                colorInfo = string.Format("The movie is {0}", string.Join(" and ", colorList.ToArray()));
            }
            txtColor.Text = colorInfo;
        }

        public void Clear()
        {
            txtAspect.Text = string.Empty;
            txtColor.Text = string.Empty;
        }
    }

}
