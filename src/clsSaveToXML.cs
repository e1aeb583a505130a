/*
 * Exports the rows of a DataTable to a windows-1252 XML file without blocking the caller.
 * SaveToXml asks the user for a file name, keeps the table, raises ExportStarted with the row
 * count and starts a BackgroundWorker. On the worker thread, m_Bgw_DoWork requests each row's
 * profile through GetXML and clsJolie and appends it to the shared StringBuilder m_Sb inside a
 * Collection element, reporting each finished row. m_Bgw_ProgressChanged forwards those counts as
 * ExportProgress, and m_Bgw_RunWorkerCompleted writes m_Sb to the chosen file unless Abort was
 * called, then raises ExportDone.
 */
using ObteVio.My;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.Win32;
using System;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Runtime.CompilerServices;
using System.Text;
using System.Xml;
using static ObteVio.modCommon;

namespace ObteVio
{
    public class clsSaveToXML
    {
        public delegate void ExportDoneEventHandler();

        public delegate void ExportProgressEventHandler(int Index);

        public delegate void ExportStartedEventHandler(int TotalProfiles);

        public event ExportDoneEventHandler ExportDone;

        public event ExportProgressEventHandler ExportProgress;

        public event ExportStartedEventHandler ExportStarted;
        /// <summary>
        /// Backing field; it is always set through m_Bgw so the worker's event handlers move with
        /// it.
        /// </summary>
        private BackgroundWorker _m_Bgw;

        private string m_FileName;
        private StringBuilder m_Sb;
        private DataTable m_TitleTable;

        private int m_totalProfiles;

        /// <summary>
        /// Set by Abort and reset at the start of each export; when true, the finished run skips
        /// writing the file but still raises ExportDone.
        /// </summary>
        private bool m_WasCancelled;

        public clsSaveToXML()
        {
            // Assigning through the property wires the handlers; SaveToXml later replaces this
            // worker with one that reports progress and allows cancellation.
            m_Bgw = new BackgroundWorker();
            m_Sb = new StringBuilder();
        }

        private BackgroundWorker m_Bgw
        {
            get
            {
                return _m_Bgw;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                // New delegates for the same method and target compare equal, so the -= lines
                // below detach the handlers attached on the previous assignment.
                DoWorkEventHandler value_DoWork = new DoWorkEventHandler(m_Bgw_DoWork);
                ProgressChangedEventHandler value_ProgressChanged = new ProgressChangedEventHandler(m_Bgw_ProgressChanged);
                RunWorkerCompletedEventHandler value_RunWorkerCompleted = new RunWorkerCompletedEventHandler(m_Bgw_RunWorkerCompleted);
                if (_m_Bgw != null)
                {
                    _m_Bgw.DoWork -= value_DoWork;
                    _m_Bgw.ProgressChanged -= value_ProgressChanged;
                    _m_Bgw.RunWorkerCompleted -= value_RunWorkerCompleted;
                }

                _m_Bgw = value;
                if (_m_Bgw != null)
                {
                    _m_Bgw.DoWork += value_DoWork;
                    _m_Bgw.ProgressChanged += value_ProgressChanged;
                    _m_Bgw.RunWorkerCompleted += value_RunWorkerCompleted;
                }
            }
        }

        public void Abort()
        {
            try
            {
                m_WasCancelled = true;
                // CancelAsync only sets CancellationPending, which DoWork checks before each row,
                // so a request already under way finishes first.
                m_Bgw.CancelAsync();
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        // Build profiles XML using HTTPJolie
        private XmlDocument GetXML(string ID)
        {
            var X = new XmlDocument();
            try
            {

                // Runs on the worker thread; a non-200 reply or an exception yields null, which
                // makes DoWork stop the export.
                string _Command =
                    string.Format("?cmd=\"xml\"&upc=\"{0}\"&ol=\"true\"&pers=\"true\"&sync=\"now\"", ID);
                clsJolie JolieHTTP = new clsJolie();
                var TcpData = JolieHTTP.GetResult(_Command);
                if (TcpData.HTTPResult == "200")
                {
                    X.LoadXml(TcpData.RawData);
                }

                else
                {
                    System.Windows.MessageBox.Show(string.Format("Unexpected error from HTTPJolie, ID {0}", ID) + "\r\n" +
                        TcpData.Description +
                        "Please try again.");
                    X = null;
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
                X = null;
            }

            return X;
        }

        private void m_Bgw_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                // Cleared first so a second export on the same instance does not repeat the
                // previous output.
                m_Sb.Clear();
                // The header names windows-1252, matching the code page used when the completed
                // handler writes the file.
                m_Sb.AppendLine(@"<?xml version=""1.0"" encoding=""windows-1252""?>");
                m_Sb.AppendLine("<!--Exported from ObteVio-->"); // A good start
                m_Sb.AppendLine("<Collection>");
                string Id;

                // Create profiles XML using PID
                {
                    int i;
                    var loopTo = m_TitleTable.Rows.Count - 1;
                    for (i = 0; i <= loopTo; i++)
                    {
                        if (m_Bgw.CancellationPending)
                            break;
                        // The sixth column of each row (index 5) supplies the ID sent in the
                        // request.
                        Id = Conversions.ToString(m_TitleTable.Rows[i].ItemArray[5]);
                        var Dv = GetXML(Id);
                        if (Dv is object)
                        {
                            // Only the DVD element of each profile is copied, so the file holds
                            // one Collection element with one DVD element per fetched row.
                            m_Sb.AppendLine(Dv.SelectSingleNode("DVD").OuterXml);
                        }
                        else
                        {
                            // After a failed fetch the loop ends at the next cancellation check;
                            // m_WasCancelled stays false, so rows fetched before it are still
                            // written.
                            m_Bgw.CancelAsync();
                        }

                        // Reports the count of rows done, not a percentage. For example, ten rows
                        // report 1 through 10.
                        m_Bgw.ReportProgress(i + 1);
                    }
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }

            // Appended after the catch so the closing tag is written even when the loop stops on
            // an exception.
            m_Sb.Append("</Collection>");
        }

        private void m_Bgw_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // Copying the event to a local before the null check means the call uses the same
            // handler list that was tested.
            ExportProgressEventHandler ExportProgressEvent = ExportProgress;
            if (ExportProgressEvent is object)
                ExportProgressEvent(e.ProgressPercentage);
        }

        private void m_Bgw_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            try
            {
                // Writes the whole buffer at once, encoded as code page 1252.
                if (!m_WasCancelled)
                    File.WriteAllText(m_FileName, m_Sb.ToString(), Encoding.GetEncoding(1252));
                ExportDoneEventHandler ExportDoneEvent = ExportDone;
                if (ExportDoneEvent is object)
                    ExportDoneEvent();
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        /// <summary>
        /// Does nothing when the table is null, the dialog is cancelled or the table has no rows;
        /// in those cases no event is raised.
        /// </summary>
        public void SaveToXml(DataTable TitleTable)
        {
            try
            {
                m_FileName = string.Empty;
                if (TitleTable is object)
                {
                    var SaveDialog = new Microsoft.Win32.SaveFileDialog();
                    SaveDialog.DefaultExt = ".xml";
                    SaveDialog.Title = "Select file for XML export";
                    SaveDialog.Filter = "XML files|*.xml";
                    if (SaveDialog.ShowDialog().GetValueOrDefault())
                    {
                        m_FileName = SaveDialog.FileName;
                    }

                    SaveDialog = null;
                    if (m_FileName != string.Empty)
                    {
                        m_WasCancelled = false;
                        m_totalProfiles = TitleTable.Rows.Count;
                        m_TitleTable = TitleTable;
                        if (m_totalProfiles > 0)
                        {
                            ExportStartedEventHandler ExportStartedEvent = ExportStarted;
                            if (ExportStartedEvent is object)
                                ExportStartedEvent(m_totalProfiles);

                            // Put stuff in separate thread for the requestdata to be able to abort
                            m_Bgw = new BackgroundWorker();
                            // The worker assigned just above gets its handlers through the
                            // property setter, and these two flags must be set for ReportProgress
                            // and CancelAsync to be allowed.
                            m_Bgw.WorkerReportsProgress = true;
                            m_Bgw.WorkerSupportsCancellation = true;
                            // RunWorkerAsync returns at once; the export ends later in
                            // m_Bgw_RunWorkerCompleted.
                            m_Bgw.RunWorkerAsync();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }
    }
}
