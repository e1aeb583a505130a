/*
 * Shows title profiles in a data grid backed by a DataTable, then fills in media, aspect ratio,
 * color, runtime, box-set parent and, if enabled, owned status for each row through a background
 * pass of web service requests. Load builds the rows from a sorted list of title entries, binds
 * the table and starts that pass. Clear, Load and ApplyFilters first stop a running pass through a
 * shared abort flag. Filtering and XML export are handed to helper objects whose start, progress
 * and done events are passed on through this control's own Progress events. Context menu commands
 * act on the selected row's raw ID, and the eRowName ordinals tie table columns, grid columns and
 * row lookups together.
 */
#pragma warning disable CA1416, BC42105, BC42016, BC42017, BC42018, BC42019, BC42020, BC42021, BC42022, BC42023, BC42024, BC42025, BC42026, BC42030, BC42031, BC42032, BC42353, BC42354, BC42355

using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Runtime.CompilerServices;
using System.Runtime.Versioning;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Xml;

namespace ObteVio
{
    [DesignerGenerated()]
    public partial class ucList : UserControl
    {

        /// <summary>
        /// Cancel flag polled by the background pass before each row and after each successful
        /// fetch. AbortAdditional sets it; the pass clears it when its loop ends, and
        /// Filtering_FilteringDone clears it before restarting.
        /// </summary>
        private bool m_AbortAdditional;
        /// <summary>
        /// True while AddAdditionalData's worker is running; AbortAdditional polls it to wait for
        /// the worker to stop.
        /// </summary>
        private bool m_AdditionalRunning;
        /// <summary>
        /// Created by DefineDataset on the first Load and reused afterwards, so it is null until
        /// then and Clear skips it in that case.
        /// </summary>
        private DataTable m_TitleTable;
        private bool m_MultiSelect;
        private clsSaveToXML objExport;
        private clsFiltrering objFiltering;
        /// <summary>
        /// Shared instance used only by the save-selected-profiles command; the background pass
        /// creates its own clsJolie for each request instead.
        /// </summary>
        private clsJolie objJolie = new clsJolie();
        /// <summary>
        /// Raised from the thread-pool worker with the 1-based count of rows processed so far, so
        /// handlers that touch the UI must marshal to its thread.
        /// </summary>
        public delegate void AdditionalProgressEventHandler(int Index);
        public event AdditionalProgressEventHandler AdditionalProgress;
        /// <summary>
        /// Carries the selected row's RawID; the control only raises this and does no downloading
        /// itself.
        /// </summary>
        public delegate void DownloadEventHandler(string PID);
        public event DownloadEventHandler Download;
        /// <summary>
        /// ProgressStarted, ProgressProgress and ProgressDone are shared by filtering and XML
        /// export, which both forward their helper's events through them.
        /// </summary>
        public delegate void ProgressDoneEventHandler();
        public event ProgressDoneEventHandler ProgressDone;
        public delegate void ProgressProgressEventHandler(int Index);
        public event ProgressProgressEventHandler ProgressProgress;
        public delegate void ProgressStartedEventHandler(int TotalProfiles);
        public event ProgressStartedEventHandler ProgressStarted;
        /// <summary>
        /// Raised with the RawID of the new selection, but only in single-select mode.
        /// </summary>
        public delegate void TitleSelectedEventHandler(string ID);
        public event TitleSelectedEventHandler TitleSelected;

        public ucList()
        {
            Loaded += ucList_Loaded;
            InitializeComponent();
        }

        private int _NumTitles;
        /// <summary>
        /// Set to 0 when Load starts and to the table's row count each time the grid is rebound; it
        /// raises no change notification.
        /// </summary>
        public int NumTitles
        {
            get
            {
                return _NumTitles;
            }
            set
            {
                _NumTitles = value;
            }
        }

        /// <summary>
        /// Switches the grid between one selected row and extended selection. In multi-select mode
        /// selection changes do not raise TitleSelected. Load applies the stored value to the grid
        /// again.
        /// </summary>
        public bool MultiSelect
        {
            get
            {
                return m_MultiSelect;
            }
            set
            {
                try
                {
                    m_MultiSelect = value;
                    if (m_MultiSelect)
                    {
                        grdList.SelectionMode = DataGridSelectionMode.Extended;
                    }
                    else
                    {
                        grdList.SelectionMode = DataGridSelectionMode.Single;
                    }
                }
                catch (Exception ex)
                {
                    clsError.ShowError(ex);
                }
            }
        }

        public string SelectedID
        {
            get
            {
                string output;
                if (grdList.SelectedItem != null)
                {
                    // RawID is the unformatted profile ID, not the hyphenated ID shown in the
                    // grid.
                    output = Conversions.ToString(((DataRowView)grdList.SelectedItem)[(int)eRowName.RawID]);
                }
                else
                {
                    output = string.Empty;
                }
                return output;
            }
        }

        /// <summary>
        /// Asks the background pass to stop and blocks the calling thread while it winds down. The
        /// wait polls every 100 ms and gives up after 21 sleeps (about 2.1 seconds), returning even
        /// if the worker is still busy with a slow request. If no pass is running, nothing happens.
        /// </summary>
        public void AbortAdditional()
        {
            try
            {
                int index = 0;
                if (m_AdditionalRunning)
                {
                    m_AbortAdditional = true;
                    while (m_AdditionalRunning)
                    {
                        Thread.Sleep(100);
                        index += 1;
                        if (index > 20)
                            break;
                    }
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        public void AbortProgress()
        {
            // Only helpers still in progress are aborted; their Done handlers set these fields
            // back to null.
            if (objExport is object)
            {
                objExport.Abort();
            }
            if (objFiltering is object)
            {
                objFiltering.Abort();
            }
        }

        /// <summary>
        /// Runs the per-row lookups on a thread-pool thread so the grid stays responsive while the
        /// rows fill in. Being async void, it returns to the caller at the first await; any
        /// exception thrown inside the worker comes back through the await into the catch below,
        /// which ends the whole pass.
        /// </summary>
        private async void AddAdditionalData()
        {
            try
            {
                m_AdditionalRunning = true;
                await Task.Run(() =>
                {
                    // Row count is read once at the start, so the table must not be cleared or
                    // reloaded while this runs; Load, Clear and ApplyFilters use AbortAdditional
                    // to stop it first.
                    for (int index = 0, loopTo = m_TitleTable.Rows.Count - 1; index <= loopTo; index++)
                    {
                        if (m_AbortAdditional)
                            break;
                        var row = m_TitleTable.Rows[index];
                        // The service expects the ID without hyphens, as RawID holds it, e.g.
                        // "1234567890123.2" where the grid shows "1-234567-890123.2".
                        string pid = Conversions.ToString(row["RawID"]);
                        var objJolie = new clsJolie();
                        // Each row costs one request here and, when owned checking is on, a second
                        // request below.
                        string parameters = string.Format(@"?cmd=""xml""&pid=""{0}""&ol=""true""&pers=""true""&original=""true""", pid);
                        var result = objJolie.GetResult(parameters);
                        string media;
                        string aspect;
                        string color;
                        string runtime;
                        string HTTPResult = result.HTTPResult;
                        // The status arrives as text and is compared as a string, so only exactly
                        // "200" counts as success.
                        if (Operators.CompareString(HTTPResult, "200", false) == 0)
                        {
                            // Checked again after the request returns, so an abort raised during a
                            // slow request stops the pass before this row is updated.
                            if (m_AbortAdditional)
                                break;
                            var xmlContent = new XmlDocument();
                            xmlContent.LoadXml(result.RawData);
                            // Each node read below must be present. A missing node makes InnerText
                            // fail, which ends the whole pass through the outer catch and leaves
                            // later rows with their "..." placeholders.
                            var root = xmlContent.SelectSingleNode("DVD");
                            var mediatypes = root.SelectSingleNode("MediaTypes");
                            var listFeatures = new List<string>();
                            // Each media flag whose text is exactly "true" adds a label. For
                            // example, BluRay and DVD both true gives "Blu-Ray, DVD", and no flags
                            // set gives "?" further down.
                            if (Operators.CompareString(mediatypes.SelectSingleNode("UltraHD").InnerText, "true", false) == 0)
                            {
                                listFeatures.Add("UltraHD");
                            }

                            if (Operators.CompareString(mediatypes.SelectSingleNode("BluRay").InnerText, "true", false) == 0)
                            {
                                listFeatures.Add("Blu-Ray");
                            }

                            if (Operators.CompareString(mediatypes.SelectSingleNode("HDDVD").InnerText, "true", false) == 0)
                            {
                                listFeatures.Add("HDDVD");
                            }

                            if (Operators.CompareString(mediatypes.SelectSingleNode("DVD").InnerText, "true", false) == 0)
                            {
                                listFeatures.Add("DVD");
                            }

                            media = string.Join(", ", listFeatures.ToArray());
                            aspect = root.SelectSingleNode("Format/FormatAspectRatio").InnerText;
                            var listColor = new List<string>();
                            var colorformat = root.SelectSingleNode("Format/ColorFormat");
                            if (Operators.CompareString(colorformat.SelectSingleNode("ClrColor").InnerText, "true", false) == 0)
                            {
                                listColor.Add("Color");
                            }

                            if (Operators.CompareString(colorformat.SelectSingleNode("ClrBlackAndWhite").InnerText, "true", false) == 0)
                            {
                                listColor.Add("Black & White");
                            }

                            if (Operators.CompareString(colorformat.SelectSingleNode("ClrColorized").InnerText, "true", false) == 0)
                            {
                                listColor.Add("Colorized");
                            }

                            if (Operators.CompareString(colorformat.SelectSingleNode("ClrMixed").InnerText, "true", false) == 0)
                            {
                                listColor.Add("Mixed");
                            }

                            // Built the same way as media. For example, ClrColor and ClrMixed both
                            // true gives "Color, Mixed".
                            color = string.Join(", ", listColor.ToArray());
                            runtime = root.SelectSingleNode("RunningTime").InnerText;
                            // Empty values become "?" so the grid tells an unknown value apart
                            // from the "..." placeholder still waiting to be fetched. Runtime is
                            // not given a "?" because its column is an Int32.
                            if (Operators.CompareString(media, string.Empty, false) == 0)
                            {
                                media = "?";
                            }

                            if (Operators.CompareString(aspect, string.Empty, false) == 0)
                            {
                                aspect = "?";
                            }

                            if (Operators.CompareString(color, string.Empty, false) == 0)
                            {
                                color = "?";
                            }

                            row["Media"] = media;
                            row["Aspect"] = aspect;
                            row["Color"] = color;
                            row["Runtime"] = runtime;
                            var xmlParent = root.SelectSingleNode("BoxSet/Parent");
                            // The box-set parent ID is stored so the context menu can prefer it
                            // over the row's own ID.
                            row["ParentID"] = xmlParent.InnerText;
                            if (clsSettings.CheckForOwned && !m_AbortAdditional)
                            {
                                var objOwnedJolie = new clsJolie();
                                parameters = string.Format(@"?cmd=""xml""&pid=""{0}""&ol=""false""&pers=""true"" ", pid);
                                result = objOwnedJolie.GetResult(parameters);
                                var strHTTPResult = result.HTTPResult;
                                // A "200" marks the title as owned and a "404" leaves Owned false;
                                // any other status stops the whole pass.
                                if (Operators.CompareString(strHTTPResult, "200", false) == 0)
                                {
                                    row["Owned"] = true;
                                }
                                else if (Operators.CompareString(strHTTPResult, "404", false) != 0)
                                {
                                    throw new ApplicationException(string.Format("HTTPJolie exception: {0}", result.Description));
                                }
                            }
                        }
                        else
                        {
                            string exceptionMsg = string.Format("HTTPJolie exception: {0}", result.Description);
                            // A timeout does not stop the pass. The row keeps its "..."
                            // placeholders and progress is still reported, and the loop moves on
                            // to the next row.
                            if (Operators.CompareString(result.Description, clsJolie.cErrTimeout, false) == 0)
                            {
                                // ignore TimeOut and wait for next call
                            }
                            else
                            {
                                throw new ApplicationException(exceptionMsg);
                            }
                        }

                        var argevent = AdditionalProgress;
                        if (argevent is object)
                            argevent(index + 1);
                    }

                    // Both flags are reset here whether the loop finished or broke on abort, which
                    // lets the next Load or filtering start a fresh pass.
                    m_AbortAdditional = false;
                    m_AdditionalRunning = false;
                }
                );
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
            finally
            {
                // Covers the exception path, where the reset inside the worker is skipped.
                m_AdditionalRunning = false;
            }
        }

        /// <summary>
        /// Stops the background pass, then hands the table to a new clsFiltrering. When it
        /// finishes, Filtering_FilteringDone rebinds the grid and starts the background pass again
        /// over the table as it now stands.
        /// </summary>
        public void ApplyFilters()
        {
            try
            {
                AbortAdditional();
                objFiltering = new clsFiltrering();
                objFiltering.FilteringDone += Filtering_FilteringDone;
                objFiltering.FilteringProgress += Filtering_FilteringProgress;
                objFiltering.FilteringStarted += Filtering_FilteringStarted;
                objFiltering.ApplyFilters(m_TitleTable);
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        /// <summary>
        /// Empties the rows but keeps the table and its columns, then rebinds so the grid and
        /// NumTitles show zero rows.
        /// </summary>
        public void Clear()
        {
            try
            {
                AbortAdditional();
                if (m_TitleTable is object)
                {
                    m_TitleTable.Clear();
                    UpdateItemsSource();
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        /// <summary>
        /// Passes the raw title along with the row's own ID, unlike the plain menu command, which
        /// passes only an ID.
        /// </summary>
        private void cmnuAmazonTitle_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (grdList.SelectedItem is object)
                {
                    var rowView = (DataRowView)grdList.SelectedItem;
                    string id = Conversions.ToString(rowView[(int)eRowName.RawID]);
                    string rawTitle = Conversions.ToString(rowView[(int)eRowName.RawTitle]);
                    clsAmazon.LaunchAmazon(id, rawTitle);
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        private void cmnuAmazon_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (grdList.SelectedItem is object)
                {
                    var rowView = (DataRowView)grdList.SelectedItem;
                    // A non-empty ParentID, set from BoxSet/Parent by the background pass, is used
                    // in place of the row's own ID. Rows not yet enriched still hold the empty
                    // string that Load gives them, so they fall back to RawID.
                    string id = Conversions.ToString(rowView[(int)eRowName.ParentID]);
                    if (Operators.CompareString(id, string.Empty, false) == 0)
                    {
                        id = Conversions.ToString(rowView[(int)eRowName.RawID]);
                    }

                    clsAmazon.LaunchAmazon(id);
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        private void cmnuContrib_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (grdList.SelectedItem is object)
                {
                    string pid = Conversions.ToString(((DataRowView)grdList.SelectedItem)[(int)eRowName.RawID]);
                    ProcessStartInfo sInfo = new ProcessStartInfo($@"{@"http://www.invelos.com/Forums.aspx?task=contributionnotes&type=DVD&ProfileUPC="}{pid}")
                    {
                        UseShellExecute = true
                    };
                    Process.Start(sInfo);
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        private void cmnuCopyId_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (grdList.SelectedItem is object)
                {
                    string id = Conversions.ToString(((DataRowView)grdList.SelectedItem)[(int)eRowName.RawID]);
                    // With locality off, only the part before the first dot is copied. For
                    // example, "123456789012.2" becomes "123456789012".
                    if (clsSettings.IncludeLocality)
                    {
                        Clipboard.SetText(id);
                    }
                    else
                    {
                        Clipboard.SetText(id.Split('.')[0]);
                    }
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        private void cmnuDownload_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (grdList.SelectedItem is object)
                {
                    string id = Conversions.ToString(((DataRowView)grdList.SelectedItem)[(int)eRowName.RawID]);
                    var argevent = Download;
                    if (argevent is object)
                        argevent(id);
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        /// <summary>
        /// Values are column ordinals into m_TitleTable and must match the Add order in
        /// DefineDataset; the handlers index rows and grid columns by them.
        /// </summary>
        private enum eRowName : int
        {
            Title = 0,
            Year = 1,
            Locality = 2,
            Rating = 3,
            Released = 4,
            RawID = 5,
            ID = 6,
            OriginalTitle = 7,
            RawTitle = 8,
            Media = 9,
            Aspect = 10,
            Color = 11,
            Runtime = 12,
            Adult = 13,
            Owned = 14,
            ParentID = 15
        }

        /// <summary>
        /// Column order here fixes the ordinals used by eRowName and by the grid's column indexes
        /// in UpdateItemsSource, so a new column must be added in the same place in both. Year and
        /// Runtime are Int32 and Adult and Owned are Boolean; the rest are strings.
        /// </summary>
        private void DefineDataset()
        {
            try
            {
                m_TitleTable = new DataTable("Titles");
                var table = m_TitleTable;
                table.Columns.Add(new DataColumn("Title", System.Type.GetType("System.String")));
                table.Columns.Add(new DataColumn("Year", System.Type.GetType("System.Int32")));
                table.Columns.Add(new DataColumn("Locality", System.Type.GetType("System.String")));
                table.Columns.Add(new DataColumn("Rating", System.Type.GetType("System.String")));
                table.Columns.Add(new DataColumn("Released", System.Type.GetType("System.String")));
                table.Columns.Add(new DataColumn("RawID", System.Type.GetType("System.String")));
                table.Columns.Add(new DataColumn("ID", System.Type.GetType("System.String")));
                table.Columns.Add(new DataColumn("OriginalTitle", System.Type.GetType("System.String")));
                table.Columns.Add(new DataColumn("RawTitle", System.Type.GetType("System.String")));
                table.Columns.Add(new DataColumn("Media", System.Type.GetType("System.String")));
                table.Columns.Add(new DataColumn("Aspect", System.Type.GetType("System.String")));
                table.Columns.Add(new DataColumn("Color", System.Type.GetType("System.String")));
                table.Columns.Add(new DataColumn("Runtime", System.Type.GetType("System.Int32")));
                table.Columns.Add(new DataColumn("Adult", System.Type.GetType("System.Boolean")));
                table.Columns.Add(new DataColumn("Owned", System.Type.GetType("System.Boolean")));
                table.Columns.Add(new DataColumn("ParentID", System.Type.GetType("System.String")));
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        /// <summary>
        /// A new clsSaveToXML is created for each call, and its events are forwarded so the host
        /// can show one progress display for both export and filtering.
        /// </summary>
        public void ExportToXML()
        {
            try
            {
                objExport = new clsSaveToXML();
                objExport.ExportDone += objExport_ExportDone;
                objExport.ExportProgress += objExport_ExportProgress;
                objExport.ExportStarted += objExport_ExportStarted;
                objExport.SaveToXml(m_TitleTable);
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        /// <summary>
        /// Clearing objFiltering first keeps a later AbortProgress from calling Abort on a finished
        /// helper. The abort flag is reset before restarting because ApplyFilters may have set it
        /// while stopping the previous pass.
        /// </summary>
        private void Filtering_FilteringDone()
        {
            try
            {
                objFiltering = null;
                UpdateItemsSource();
                var argevent = ProgressDone;
                if (argevent is object)
                    argevent();
                m_AbortAdditional = false;
                AddAdditionalData();
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        private void Filtering_FilteringProgress(int Index)
        {
            var argevent = ProgressProgress;
            if (argevent is object)
                argevent(Index);
        }

        private void Filtering_FilteringStarted(int TotalProfiles)
        {
            var argevent = ProgressStarted;
            if (argevent is object)
                argevent(TotalProfiles);
        }

        /// <summary>
        /// Lowercases before title-casing because ToTitleCase leaves all-capital words unchanged.
        /// For example, "THE SEVENTH SEAL" becomes "The Seventh Seal". The en-US culture is fixed,
        /// so results do not depend on the user's locale. With the setting off, the text is
        /// returned unchanged.
        /// </summary>
        private string FixOriginalTitle(string Indata)
        {
            string output = Indata;
            try
            {
                if (clsSettings.UseTitleCase)
                {
                    var Culture = new CultureInfo("en-US", false);
                    TextInfo TextInfo = Culture.TextInfo;
                    output = TextInfo.ToTitleCase(Indata.ToLower());
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }

            return output;
        }

        private string FormatID(string Indata)
        {
            string output = "?";
            try
            {
                string[] tmpParts = Indata.Split('.');
                string tmpLocality = string.Empty;
                string tmpFileID = string.Empty;
                // With no dot, or with more than one dot, the locality stays empty and the UPC
                // part is everything before the first dot.
                if (tmpParts.Length == 2)
                {
                    tmpLocality = tmpParts[1];
                }

                string tmpUPC = tmpParts[0];
                if (Indata.StartsWith("I") | Indata.StartsWith("V"))
                {
                    if (Operators.CompareString(tmpLocality, string.Empty, false) == 0)
                    {
                        output = tmpUPC;
                    }
                    else
                    {
                        output = string.Format("{0}.{1}", tmpUPC, tmpLocality);
                    }
                }
                else
                {
                    // A UPC of any other length leaves tmpFileID empty, so the output is just the
                    // locality part, such as ".2", or an empty string.
                    if (tmpUPC.Length == 12)
                    {
                        tmpFileID = tmpUPC.Substring(0, 6) + "-" + tmpUPC.Substring(6);
                    }
                    else if (tmpUPC.Length == 13)
                    {
                        tmpFileID = tmpUPC.Substring(0, 1) + "-" + tmpUPC.Substring(1, 6) + "-" + tmpUPC.Substring(7);
                    }

                    if (Operators.CompareString(tmpLocality, string.Empty, false) == 0)
                    {
                        output = tmpFileID;
                    }
                    else
                    {
                        output = string.Format("{0}.{1}", tmpFileID, tmpLocality);
                    }
                }
            }
            catch (Exception ex)
            {
                // A null input fails at Split and lands here, returning the initial "?".
                clsError.ShowError(ex);
            }

            return output;
        }

        /// <summary>
        /// Both menu items are disabled first and then enabled only when clsAmazon.SupportedSite
        /// allows it. With no selected row, the items keep whatever state they had from the last
        /// opening.
        /// </summary>
        private void grdList_ContextMenuOpening(object sender, ContextMenuEventArgs e)
        {
            try
            {
                if (grdList.SelectedItem is object)
                {
                    cmnuAmazon.IsEnabled = false;
                    cmnuAmazonTitle.IsEnabled = false;
                    var rowView = (DataRowView)grdList.SelectedItem;
                    string id = Conversions.ToString(rowView[(int)eRowName.RawID]);
                    // A numeric UPC part or a known box-set parent enables both commands. Any
                    // other ID enables only the title-based command.
                    if (Information.IsNumeric(id.Split('.')[0]) || Operators.ConditionalCompareObjectNotEqual(rowView[(int)eRowName.ParentID], string.Empty, false))
                    {
                        cmnuAmazon.IsEnabled = Conversions.ToBoolean(clsAmazon.SupportedSite(id));
                        cmnuAmazonTitle.IsEnabled = cmnuAmazon.IsEnabled;
                    }
                    else
                    {
                        cmnuAmazonTitle.IsEnabled = Conversions.ToBoolean(clsAmazon.SupportedSite(id));
                    }
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        private void grdList_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            try
            {
                // The non-short-circuit & still evaluates both sides, but each side is a plain
                // test, so nothing extra happens.
                if (grdList.SelectedItem is object & !m_MultiSelect)
                {
                    string id = Conversions.ToString(((DataRowView)grdList.SelectedItem)[(int)eRowName.RawID]);
                    var argevent = TitleSelected;
                    if (argevent is object)
                        argevent(id);
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        /// <summary>
        /// An empty ProdYear keeps every entry; otherwise only entries from that year are added. A
        /// non-numeric ProdYear throws in the conversion and ends the load through the catch. Rows
        /// are added in the SortedList's key order, and the background pass starts once the grid is
        /// bound.
        /// </summary>
        public void Load(SortedList<string, TitleEntry> TitleEntryList, string ProdYear)
        {
            try
            {
                // Stops the previous pass before clearing, because the worker reads the row count
                // once and indexes rows while it runs.
                AbortAdditional();
                if (m_TitleTable is null)
                {
                    DefineDataset();
                }

                m_TitleTable.Clear();
                NumTitles = 0;
                if (m_MultiSelect)
                {
                    grdList.SelectionMode = DataGridSelectionMode.Extended;
                }
                else
                {
                    grdList.SelectionMode = DataGridSelectionMode.Single;
                }

                // Setting each column's width to zero and back to Auto makes it re-measure for the
                // new rows instead of keeping the widths sized for the previous content.
                foreach (var column in grdList.Columns)
                {
                    column.Width = 0d;
                    column.Width = DataGridLength.Auto;
                }

                foreach (var entry in TitleEntryList.Values)
                {
                    if (Operators.CompareString(ProdYear, string.Empty, false) == 0 || Conversions.ToInteger(ProdYear) == entry.ProdYear)
                    {
                        var row = m_TitleTable.NewRow();
                        // When an original title differs from the title, the grid shows both, as
                        // in "Title (Original Title)". The unmodified original is kept in
                        // OriginalTitle.
                        if (Operators.CompareString(entry.OriginalTitle, string.Empty, false) == 0 | Operators.CompareString(entry.Title, entry.OriginalTitle, false) == 0)
                        {
                            row["Title"] = entry.Title;
                            row["OriginalTitle"] = string.Empty;
                        }
                        else
                        {
                            row["Title"] = string.Format("{0} ({1})", entry.Title, FixOriginalTitle(entry.OriginalTitle));
                            row["OriginalTitle"] = entry.OriginalTitle;
                        }

                        row["Year"] = entry.ProdYear;
                        row["Locality"] = entry.Locality;
                        if (Operators.CompareString(entry.Rating, string.Empty, false) == 0)
                        {
                            row["Rating"] = "?";
                        }
                        else
                        {
                            row["Rating"] = entry.Rating;
                        }

                        // Dates on or before 1 January 1900 are shown as "?". This also catches
                        // the default DateTime of an entry without a release date. Other dates use
                        // the current culture's short date pattern.
                        if (DateTime.Compare(entry.ReleaseDate, new DateTime(1900, 1, 1)) > 0)
                        {
                            row["Released"] = entry.ReleaseDate.ToString("d");
                        }
                        else
                        {
                            row["Released"] = "?";
                        }

                        row["RawID"] = entry.ProfileID;
                        row["ID"] = FormatID(entry.ProfileID);
                        row["RawTitle"] = entry.Title;
                        // "..." marks the values the background pass has not filled in yet, and
                        // Runtime starts at 0.
                        row["Media"] = "...";
                        row["Aspect"] = "...";
                        row["Color"] = "...";
                        row["Runtime"] = 0;
                        row["ParentID"] = string.Empty;
                        // A row is flagged Adult only when its rating is exactly "Adult" and adult
                        // ratings are not allowed in settings.
                        if (Operators.CompareString(entry.Rating, "Adult", false) != 0 | clsSettings.AdultRatingAllowed)
                        {
                            row["Adult"] = false;
                        }
                        else
                        {
                            row["Adult"] = true;
                        }

                        row["Owned"] = false;
                        m_TitleTable.Rows.Add(row);
                    }
                }

                UpdateItemsSource();
                AddAdditionalData();
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        private void objExport_ExportDone()
        {
            // Setting objExport to null keeps a later AbortProgress from aborting a finished
            // export.
            objExport = null;
            var argevent = ProgressDone;
            if (argevent is object)
                argevent();
        }

        private void objExport_ExportProgress(int Index)
        {
            var argevent = ProgressProgress;
            if (argevent is object)
                argevent(Index);
        }

        private void objExport_ExportStarted(int TotalProfiles)
        {
            var argevent = ProgressStarted;
            if (argevent is object)
                argevent(TotalProfiles);
        }

        private void ucList_Loaded(object sender, RoutedEventArgs e)
        {
            try
            {
                if (clsSettings.StartedWithShift)
                {
                    // Shown here only when the program was started with Shift held. Otherwise its
                    // visibility stays as declared in the markup.
                    cmnuAmazonTitle.Visibility = Visibility.Visible;
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        public void Unselect()
        {
            // A SelectedIndex of -1 clears the selection, which raises SelectionChanged with a
            // null SelectedItem, so TitleSelected is not raised.
            grdList.SelectedIndex = -1;
        }

        private void UpdateItemsSource()
        {
            try
            {
                // Setting the source to null first forces the grid to rebuild its rows and columns
                // even when the same view is assigned again. The hidden columns are then looked up
                // by eRowName ordinal, which assumes the grid's columns follow the table's column
                // order.
                grdList.ItemsSource = null;
                grdList.ItemsSource = m_TitleTable.DefaultView;
                // These columns stay in the table for handlers and lookups but are hidden from the
                // user.
                grdList.Columns[(int)eRowName.RawID].Visibility = Visibility.Collapsed;
                grdList.Columns[(int)eRowName.OriginalTitle].Visibility = Visibility.Collapsed;
                grdList.Columns[(int)eRowName.RawTitle].Visibility = Visibility.Collapsed;
                grdList.Columns[(int)eRowName.Adult].Visibility = Visibility.Collapsed;
                grdList.Columns[(int)eRowName.Owned].Visibility = Visibility.Collapsed;
                grdList.Columns[(int)eRowName.ParentID].Visibility = Visibility.Collapsed;
                NumTitles = m_TitleTable.Rows.Count;
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        private void cmnuToXml_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Collects the RawIDs of every selected row, in the grid's SelectedItems order,
                // before any requests are made.
                var pids = new List<string>();
                var views = grdList.SelectedItems;
                foreach (DataRowView drv in views)
                {
                    string id = Conversions.ToString(drv.Row[(int)eRowName.RawID]);
                    pids.Add(id);
                }

                var xmlResult = new StringBuilder();
                xmlResult.AppendLine(@"<?xml version=""1.0"" encoding=""windows-1252""?>");
                xmlResult.AppendLine(@"<Collection>");
                // Requests run one after another on the UI thread, so the window stays
                // unresponsive until every selected profile has been fetched. A failed or short
                // response throws and ends the command through the catch with nothing saved.
                for (int i = 0; i < pids.Count; i++)
                {
                    string pid = pids[i];
                    string parameters = string.Format(@"?cmd=""xml""&pid=""{0}""&ol=""true""&raw=""true""", pid);
                    // The profile text is HTML-decoded before being added under the Collection
                    // root.
                    string xml = WebUtility.HtmlDecode(objJolie.GetResult(parameters).RawData.Substring(45));
                    xmlResult.AppendLine(xml);
                }

                xmlResult.AppendLine(@"</Collection>");
                var sfd = new Microsoft.Win32.SaveFileDialog();
                sfd.DefaultExt = ".xml";
                sfd.Filter = @"XML files (*.xml)|*.xml";
                sfd.Title = @"Save downloaded profiles";
                // All profiles are already fetched before the dialog opens; cancelling discards
                // them without writing a file.
                bool? result = sfd.ShowDialog();
                if (result.GetValueOrDefault())
                {
                    // The file is written with code page 1252 so the bytes match the encoding
                    // named in the XML declaration above.
                    File.WriteAllText(sfd.FileName, xmlResult.ToString(), System.Text.Encoding.GetEncoding(1252));
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }
    }
}
