/*
 * Filters a DataTable of titles against the flags in clsFilterDef. ApplyFilters starts a
 * BackgroundWorker, which walks the rows from last to first. For each row it fetches an XML
 * profile by the ID in column 5 and records the index of any row that fails CheckFilter. Progress
 * and completion come back through the worker's events. Only the completion handler removes the
 * recorded rows from the table, and it does so only if Abort was not called. The m_Bgw property
 * wires those three handlers onto each new worker, so the worker must be assigned through the
 * property before RunWorkerAsync.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Runtime.CompilerServices;
using ObteVio;
using System.Xml;

namespace ObteVio
{
    public class clsFiltrering
    {
        /// <summary>
        /// Raised with the row count on the thread that calls ApplyFilters, before the worker
        /// starts.
        /// </summary>
        public delegate void FilteringStartedEventHandler(int TotalProfiles);
        public event FilteringStartedEventHandler FilteringStarted;

        /// <summary>
        /// Receives a running count of processed rows, not the row index the worker reports.
        /// </summary>
        public delegate void FilteringProgressEventHandler(int Index);
        public event FilteringProgressEventHandler FilteringProgress;

        /// <summary>
        /// Raised only after the failing rows have been removed. It is not raised when Abort was
        /// called.
        /// </summary>
        public delegate void FilteringDoneEventHandler();
        public event FilteringDoneEventHandler FilteringDone;

        private BackgroundWorker _m_Bgw;
        /// <summary>
        /// Row count captured at start, used to turn reported row indexes into counts.
        /// </summary>
        private int m_TotalProfiles;
        /// <summary>
        /// Set only by Abort. When it is true, the completion handler leaves the table untouched.
        /// </summary>
        private bool m_WasCancelled;
        /// <summary>
        /// Indexes of rows that failed a filter, filled from the highest index down.
        /// </summary>
        private List<int> m_RemoveList;
        private DataTable m_TitleTable;

        public clsFiltrering()
        {
            m_RemoveList = new List<int>();
        }

        /// <summary>
        /// Returns as soon as the worker is started, and the table changes later, in the completion
        /// handler. A null table or an empty one raises no events and starts no worker.
        /// </summary>
        public void ApplyFilters(DataTable TitleTable)
        {
            try
            {
                m_WasCancelled = false;

                if (TitleTable != null)
                {
                    m_TotalProfiles = TitleTable.Rows.Count;
                    m_TitleTable = TitleTable;

                    if (m_TotalProfiles > 0)
                    {
                        if (FilteringStarted != null)
                            FilteringStarted(m_TotalProfiles);

                        // Assigning through the property attaches the DoWork, ProgressChanged and
                        // RunWorkerCompleted handlers. Without that, RunWorkerAsync would run
                        // nothing.
                        m_Bgw = new BackgroundWorker();
                        m_Bgw.WorkerReportsProgress = true;
                        m_Bgw.WorkerSupportsCancellation = true;
                        m_Bgw.RunWorkerAsync();
                    }
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        /// <summary>
        /// Runs on a background thread and only reads the table, recording failures instead of
        /// deleting rows mid-loop.
        /// </summary>
        private void m_Bgw_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                m_RemoveList.Clear();

                // The reverse walk leaves m_RemoveList in descending order, so RemoveAt on a
                // higher row never shifts a lower one still to be removed. For example, if rows 2
                // and 7 fail, the list is [7, 2]; removing 7 first leaves row 2 at position 2.
                for (int I = m_TitleTable.Rows.Count - 1; I >= 0; I -= 1)
                {
                    if (m_Bgw.CancellationPending == true)
                        break;
                    else
                    {
                        // Column 5 of the row supplies the value sent as the upc parameter.
                        string ID = Convert.ToString( m_TitleTable.Rows[I].ItemArray[5]);
                        XmlDocument Profile = GetXML(ID);

                        // When no profile comes back, cancellation is requested and the loop stops
                        // at its next pass. m_WasCancelled stays false, so rows already recorded
                        // are still removed on completion.
                        if(Profile != null)
                        { 
                            // The percentage argument carries the row index here, not a
                            // percentage.
                            m_Bgw.ReportProgress(I);

                            if (!CheckFilter(Profile))
                                m_RemoveList.Add(I);
                        }
                        else
                            m_Bgw.CancelAsync();
                    }
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        /// <summary>
        /// Uses the non-short-circuit &amp; operator, so all five checks run even after one fails.
        /// The title passes only if every group passes. Each check catches and reports its own
        /// exceptions and then returns the result it had reached.
        /// </summary>
        private bool CheckFilter(XmlDocument Profile)
        {
            bool result = false;
            try
            {
                XmlNode DVD = Profile.SelectSingleNode("DVD");
                result = CheckMedia(DVD) & CheckVideo(DVD) & CheckAudio(DVD) & CheckLang(DVD) & CheckSub(DVD);
            }
            catch(Exception ex)
            {
                clsError.ShowError(ex);
            }
            return result;
        }

        /// <summary>
        /// A worked case: with DVD and 4K UHD selected, a title whose MediaTypes has only BluRay
        /// set to "true" fails. Values are matched against the exact lowercase text "true".
        /// </summary>
        private bool CheckMedia(XmlNode DVD)
        {
            bool result = false;

            try
            {
                if (clsFilterDef.MediaDVD == false && clsFilterDef.MediaBluray == false && clsFilterDef.Media4KUHD == false)
                {
                    result = true;
                }
                else
                {
                    XmlNode MediaType = DVD.SelectSingleNode("MediaTypes");

                    if(clsFilterDef.MediaDVD == true && MediaType.SelectSingleNode("DVD").InnerText == "true")
                        result = true;

                    if (clsFilterDef.MediaBluray == true && MediaType.SelectSingleNode("BluRay").InnerText == "true")
                        result = true;

                    if (clsFilterDef.Media4KUHD == true && MediaType.SelectSingleNode("UltraHD").InnerText == "true")
                        result = true;
                }
            }
            catch(Exception ex)
            {
                clsError.ShowError(ex);
            }

            return result;
        }    
        
        /// <summary>
        /// Full screen is read from FormatFullFrame and widescreen from FormatLetterBox; either
        /// selected match is enough.
        /// </summary>
        private bool CheckVideo(XmlNode DVD)
        {
            bool result = false;

            try
            {
                XmlNode ImageFormat = DVD.SelectSingleNode("Format");

                if (clsFilterDef.VideoFullscreen == false && clsFilterDef.VideoWidescreen == false)
                    result = true;
                
                if (clsFilterDef.VideoFullscreen == true && ImageFormat.SelectSingleNode("FormatFullFrame").InnerText == "true" )
                    result = true;
                
                if (clsFilterDef.VideoWidescreen == true && ImageFormat.SelectSingleNode("FormatLetterBox").InnerText == "true" )
                    result = true;
            }
            catch(Exception ex)
            {
                clsError.ShowError(ex);
            }

            return result;
        }

        /// <summary>
        /// One track matching any selected format is enough. A worked case: with AudioLossless set
        /// and tracks "Dolby Digital" and "DTS-HD Master Audio", the second track matches the
        /// DTS-HD prefix and the title passes. Every other comparison needs the exact text.
        /// </summary>
        private bool CheckAudio(XmlNode DVD)
        {
            bool result = false;

            try
            {
                if (clsFilterDef.AudioAtmos == false && clsFilterDef.AudioLossless == false)
                    result = true;
                else
                {
                    XmlNodeList AudioTracks = DVD.SelectSingleNode("Audio").SelectNodes("AudioTrack");

                    // A title with no audio tracks fails once any audio flag is set.
                    if (AudioTracks.Count == 0)
                        result = false;
                    else
                    { 
                        foreach(XmlNode Audio in AudioTracks)
                        {
                            string format = Audio.SelectSingleNode("AudioFormat").InnerText;

                            if (clsFilterDef.AudioLossless == true && format.StartsWith("DTS-HD"))
                                result = true;
                            
                            if (clsFilterDef.AudioLossless == true && format == "Dolby TrueHD" )
                                result = true;
                            
                            if (clsFilterDef.AudioLossless == true && format == "PCM")
                                result = true;
                            
                            if (clsFilterDef.AudioAtmos == true && format == "Dolby Atmos")
                                result = true;
                        }
                    }
                }
            }
            catch(Exception ex)
            {
                clsError.ShowError(ex);
            }
            return result;
        }

        /// <summary>
        /// Compares each audio track's AudioContent with the language names, exactly and
        /// case-sensitively. One matching track is enough.
        /// </summary>
        private bool CheckLang(XmlNode DVD)
        {
            bool result = false;

            try
            {
                if (clsFilterDef.LangEnglish == false && clsFilterDef.LangFrench == false && clsFilterDef.LangGerman == false && clsFilterDef.LangSpanish == false)
                    result = true;
                else
                {
                    XmlNodeList AudioTracks = DVD.SelectSingleNode("Audio").SelectNodes("AudioTrack");

                    if (AudioTracks.Count == 0)
                        result = false;
                    else
                    {
                        foreach (XmlNode Audio in AudioTracks)
                        {
                            string Language = Audio.SelectSingleNode("AudioContent").InnerText;
                            
                            if (clsFilterDef.LangEnglish == true && Language == "English")
                                result = true;

                            if (clsFilterDef.LangFrench == true && Language == "French")
                                result = true;
                        
                            if (clsFilterDef.LangGerman == true && Language == "German")
                                result = true;
                            
                            if (clsFilterDef.LangSpanish == true && Language == "Spanish")
                                result = true;
                        }
                    }
                }
            }
            catch(Exception ex)
            {
                clsError.ShowError(ex);
            }
            return result;
        }

        /// <summary>
        /// Compares the whole text of each Subtitle node. With a subtitle flag set and no Subtitle
        /// nodes, the loop never runs and the title fails.
        /// </summary>
        private bool CheckSub(XmlNode DVD)
        {
            bool result = false;

            try
            {
                if (clsFilterDef.SubEnglish == false && clsFilterDef.SubFrench == false && clsFilterDef.SubGerman == false && clsFilterDef.SubSpanish == false)
                    result = true;
                else
                {
                    XmlNodeList SubTrack = DVD.SelectSingleNode("Subtitles").SelectNodes("Subtitle");
                    
                    foreach (XmlNode Track in SubTrack)
                    { 
                        if (clsFilterDef.SubEnglish == true && Track.InnerText == "English")
                            result = true;

                        if (clsFilterDef.SubFrench == true && Track.InnerText == "French")
                            result = true;
                        
                        if (clsFilterDef.SubGerman == true && Track.InnerText == "German")
                            result = true;
                            
                        if (clsFilterDef.SubSpanish == true && Track.InnerText == "Spanish")
                            result = true;
                    }
                }
            }
            catch(Exception ex)
            {
                clsError.ShowError(ex);
            }
            return result;
        }

        /// <summary>
        /// Returns the parsed profile on a "200" result, or null after a message or reported
        /// exception. DoWork treats that null as a reason to stop the run.
        /// </summary>
        private XmlDocument GetXML(string ID)
        {
            XmlDocument XmlDoc = new XmlDocument();

            try
            {
                // The ID is placed between escaped double quotes inside the upc parameter.
                string Cmd = $"?cmd=\"xml\"&upc=\"{ID}\"&ol=\"true\"&pers=\"true\"&sync=\"now\"";
                clsJolie jolie = new clsJolie();
                TCPResult results = jolie.GetResult(Cmd);

                // HTTPResult is compared as a string, so only the exact text "200" counts as
                // success.
                if (results.HTTPResult == "200")
                    XmlDoc.LoadXml(results.RawData);
                else
                {
                    System.Windows.MessageBox.Show($"Unexpected error from HTTPJolie, ID {ID}" + "\r\n" + results.Description + "Please try again.");
                    XmlDoc = null;
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
                XmlDoc = null;
            }
            return XmlDoc;
        }

        /// <summary>
        /// BackgroundWorker raises this handler through the synchronization context captured at
        /// RunWorkerAsync, not on the worker thread.
        /// </summary>
        private void m_Bgw_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            try
            {
                // Turns the reversed row index into a running count: with 10 rows, index 9 gives 1
                // and index 0 gives 10.
                int Count = m_TotalProfiles - e.ProgressPercentage;
                if (FilteringProgress != null)
                    FilteringProgress(Count);
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        /// <summary>
        /// Rows are deleted only here, after the worker has finished, so the table is never changed
        /// while DoWork is reading it.
        /// </summary>
        private void m_Bgw_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            try
            {
                if(m_WasCancelled == false)
                {
                    foreach (int I in m_RemoveList)
                    { 
                        m_TitleTable.Rows.RemoveAt(I);
                    }
                    
                    if (FilteringDone != null)
                        FilteringDone();
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        /// <summary>
        /// The flag is set before CancelAsync so the completion handler sees it and skips removal.
        /// The worker stops at its next cancellation check, and FilteringDone is not raised.
        /// </summary>
        public void Abort()
        {
            try
            {
                m_WasCancelled = true;
                m_Bgw.CancelAsync();
            }
            catch(Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        /// <summary>
        /// The setter moves the three handlers from the previous worker to the new one, so a
        /// replaced worker no longer calls back. The fresh delegates still detach the old ones
        /// because delegates with the same target and method compare equal. The Synchronized
        /// attribute locks the instance during the swap.
        /// </summary>
        private BackgroundWorker m_Bgw
        {
            get
            { 
                return _m_Bgw;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                DoWorkEventHandler DoWorkHandler = new DoWorkEventHandler(m_Bgw_DoWork);
                ProgressChangedEventHandler ProgressHandler = new ProgressChangedEventHandler(m_Bgw_ProgressChanged);
                RunWorkerCompletedEventHandler CompletedHandler = new RunWorkerCompletedEventHandler(m_Bgw_RunWorkerCompleted);

                if (_m_Bgw != null)
                {
                    _m_Bgw.DoWork -= DoWorkHandler;
                    _m_Bgw.ProgressChanged -= ProgressHandler;
                    _m_Bgw.RunWorkerCompleted -= CompletedHandler;
                }

                _m_Bgw = value;

                if (_m_Bgw != null)
                {
                    _m_Bgw.DoWork += DoWorkHandler;
                    _m_Bgw.ProgressChanged += ProgressHandler;
                    _m_Bgw.RunWorkerCompleted += CompletedHandler;
                }
            }
        }
    }
}
