/*
 * Sends text commands to a server over a TCP socket and turns its JSON replies into TCPResult
 * objects. GetResponse does all the network work: it opens or reopens the shared TcpClient from
 * clsSettings.IpAddress and PortNum, writes one command line, waits briefly for data, reads what
 * arrives and closes the client. GetResult and GetProfile wrap it, and GetResult maps a timeout or
 * an exception to a TCPResult with HTTPResult "0", so callers only test for "200". Ping and
 * GetFromHttpJolie build on these to read the server version and a profile's XML. Failures are
 * reported through clsError.ShowError and g_ConnectionError rather than thrown to callers.
 */
using Microsoft.VisualBasic;
using Newtonsoft.Json;
using System;
using System.Xml.Linq;
using static ObteVio.modCommon;

namespace ObteVio
{
    public class clsJolie
    {

        /// <summary>
        /// Sentinel text returned in place of a reply when no data arrives in time; callers compare
        /// the raw reply against it before parsing any JSON.
        /// </summary>
        public const string cErrTimeout = "ERR: Timeout";
        /// <summary>
        /// Shared by every call on this instance: GetResponse creates it lazily, replaces it when
        /// it is not connected and closes it before returning.
        /// </summary>
        private System.Net.Sockets.TcpClient m_TcpClient;

        /// <summary>
        /// Requests the XML profile for one pid and returns the raw reply text, which is JSON on
        /// success or cErrTimeout.
        /// </summary>
        private string GetProfile(string pid)
        {
            string _Command = string.Format("?cmd=\"xml\"&pid=\"{0}\"&ol=\"true\"&pers=\"true\"&raw=\"true\"", pid);
            return GetResponse(_Command);
        }


        /// <summary>
        /// Returns the raw reply, an empty string when the first connect fails (with
        /// g_ConnectionError holding the reason), or cErrTimeout when no reply could be read.
        /// </summary>
        private string GetResponse(string Command)
        {
            string Resp = "";
            try
            {
                // Cleared on each call so a message left by an earlier failure does not outlive a
                // later success.
                g_ConnectionError = string.Empty;
                if (m_TcpClient == null)
                {
                    try
                    {
                        m_TcpClient = new System.Net.Sockets.TcpClient(clsSettings.IpAddress, clsSettings.PortNum);

                        // 100000 ms, so a blocking read on this client waits up to 100 seconds
                        // before failing.
                        m_TcpClient.ReceiveTimeout = 100000;

                    }
                    catch (Exception ex)
                    {
                        if (m_TcpClient != null)
                            m_TcpClient.Close();
                        g_ConnectionError = ex.Message;
                        return Resp;
                    }
                }

                if (!m_TcpClient.Connected)
                {
                    m_TcpClient.Close();
                    m_TcpClient = new System.Net.Sockets.TcpClient(clsSettings.IpAddress, clsSettings.PortNum);
                    m_TcpClient.ReceiveTimeout = 100000;
                }
                try
                {

                    var writer = new System.IO.StreamWriter(m_TcpClient.GetStream()); 
                    {
                        var reader = new System.IO.StreamReader(m_TcpClient.GetStream());
                        {

                            reader.DiscardBufferedData();
                            // AutoFlush sends the command as soon as WriteLine returns instead of
                            // holding it in the writer's buffer.
                            writer.AutoFlush = true;
                            writer.WriteLine(Command);
                            try
                            {
                                int i;
                                // Polls for the first reply data up to ten times with 100 ms
                                // pauses, about one second in all; when data shows up the loop
                                // breaks with i below 10, otherwise i ends at 10.
                                for (i = 0; i < 10; i++)
                                {
                                    try // Peek will throw exception if connection is closed
                                    {
                                        if (reader.Peek() >= 0) break;
                                    }
                                    catch (Exception)
                                    {

                                    }
                                    System.Threading.Thread.Sleep(100);

                                }

                                // When data is waiting, it is read one character at a time for as
                                // long as Peek reports more, and then one more ReadLine tries to
                                // pick up a trailing line.
                                if (reader.Peek() >= 0)
                                {
                                    var Sb = new System.Text.StringBuilder();

                                    while (reader.Peek() >= 0)
                                    {
                                        Sb.Append(Strings.ChrW(reader.Read()));
                                    }
                                    Resp = Sb.ToString();
                                    try
                                    {
                                        // This will throw error on some machines. No one know why. At least, we salvage some of the result.
                                        Resp = Resp + reader.ReadLine() + "\r\n";
                                    }
                                    catch (Exception)
                                    {

                                    }
                                }
                                else
                                {
                                    // No data showed up during polling, so this falls back to a
                                    // blocking ReadLine bounded by ReceiveTimeout; an empty or
                                    // null result after all ten polls (i equal to 10) is reported
                                    // as a timeout.
                                    Resp = reader.ReadLine();
                                    if (string.IsNullOrEmpty(Resp) & (i >= 10))
                                    {
                                        Resp = cErrTimeout;
                                    }
                                }


                                // Closing the writer also closes the underlying network stream
                                // shared with the reader.
                                writer.Close();
                                reader.Close();
                            }
                            catch
                            {
                                // Reached when a read fails, for example when ReadLine gives up
                                // after ReceiveTimeout expires.
                                Resp = cErrTimeout;
                                g_ConnectionError = "Timeout";
                            }

                        }
                    }
                }

                catch (Exception ex)
                {
                    clsError.ShowError(ex);
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }

            // Closed on this path whatever the outcome, so no connection stays open between calls.
            if (m_TcpClient != null)
                m_TcpClient.Close();
            return Resp;
        }

        /// <summary>
        /// Returns the server version from a ping, or 0.0 when the reply is missing, is not "200",
        /// or has Version text that fails to parse; a Version of "1.4.2" becomes 1.4.2.
        /// </summary>
        public Version Ping()
        {
            Version Ver = new Version(0, 0);
            try
            {
                string Command = "?cmd=\"ping\"&raw=\"true\"";

                var TcpData = GetResult(Command);
                // The null check covers an empty reply, for which JSON deserialization yields no
                // object.
                if (TcpData != null && TcpData.HTTPResult == "200")
                {
                    Ver = new Version(TcpData.Version);
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
            return Ver;
        }

        /// <summary>
        /// Returns the profile XML for pid, or null on a timeout, a "404" reply or a caught error.
        /// </summary>
        public XElement GetFromHttpJolie(string pid)
        {
            XElement X = null;
            string Err = string.Empty;
            try
            {
                var Json = GetProfile(pid);

                if (Json == cErrTimeout)
                {
                    System.Windows.MessageBox.Show("Timeout", "DpUpdateCheck"); // Timeout

                }
                else
                {
                    var TcpData = JsonConvert.DeserializeObject<TCPResult>(Json);
                    if (TcpData.HTTPResult == "200")
                    {
                        X = XElement.Parse(TcpData.RawData);
                    }
                    else if (TcpData.HTTPResult != "404")
                    {
                        // Any code other than 200 or 404 is treated as fatal; the message is kept
                        // in Err so the catch below can recognise this exception.
                        Err = string.Format("Unexpected response: {0} - {1}", TcpData.HTTPResult, TcpData.Description);
                        throw new Exception(Err);
                    }
                }
            }
            catch (Exception ex)
            {

                clsError.ShowError(ex);
                // Matching the message against Err picks out the exception thrown above, which
                // ends the process after the error is shown; other failures fall through and
                // return null.
                if (ex.Message == Err)
                    System.Environment.Exit(0);

            }
            return X;
        }

        public TCPResult GetResult(string Command)
        {
            TCPResult T;
            try
            {
                var Json = GetResponse(Command);

                // A timeout reply is not JSON, so it becomes a result with HTTPResult "0" and the
                // timeout text as Description.
                if (Json != cErrTimeout)
                {
                    T = JsonConvert.DeserializeObject<TCPResult>(Json);
                }
                else
                {
                    T = new TCPResult();
                    T.Description = cErrTimeout;
                    T.HTTPResult = "0";


                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
                T = new TCPResult();
                T.Description = ex.Message;
                T.HTTPResult = "0";
            }
            return T;
        }

    }

    /// <summary>
    /// One deserialized server reply: HTTPResult is the status code as text, RawData carries
    /// payload text such as profile XML, and Version holds the server version string.
    /// </summary>
    public class TCPResult
    {
        

        public string RequestUrl;
        public string HTTPResult;
        public string Description;
        public string Elevated;
        public string Version;
        public string RawData;

        /// <summary>
        /// Every field starts as an empty string, so members absent from the JSON read as "" rather
        /// than null.
        /// </summary>
        public TCPResult()
        {
            RequestUrl = "";
            HTTPResult = "";
            Description = "";
            Elevated = "";
            Version = "";
            RawData = "";
        }
    }
}
