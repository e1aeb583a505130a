using System;
using System.Linq;
using ObteVio;
using Xunit;

namespace ObteVio.Tests
{
    public class JolieTests : IClassFixture<StandIn>
    {
        private readonly StandIn m_StandIn;

        public JolieTests(StandIn standIn)
        {
            m_StandIn = standIn;
        }

        [Fact]
        public void PingWithNothingListeningGivesZeroAndTheReason()
        {
            clsSettings.IpAddress = "127.0.0.1";
            clsSettings.PortNum = StandIn.FreePort();
            // As at start: the first call makes the connection.
            modCommon.g_Jolie = new clsJolie();

            Version ver = modCommon.g_Jolie.Ping();

            Assert.Equal(new Version(0, 0), ver);
            Assert.False(string.IsNullOrEmpty(modCommon.g_ConnectionError));
        }

        [Fact]
        public void PingGivesTheVersionOfHttpJolie()
        {
            m_StandIn.Use();

            Assert.True(modCommon.g_Jolie.Ping() >= new Version(1, 30));
        }

        [Fact]
        public void SearchGivesTheMatchingTitlesKeyedByTitleYearAndIndex()
        {
            m_StandIn.Use();
            // As MainWindow.m_bgw_DoWork builds it for "Harbour", any locality, "within" checked.
            string command = string.Format("?cmd=\"titles\"&search=\"{0}\"&ol=\"true\"&loc=\"{1}\"&original=\"true\"&within=\"{2}\"&nomedia=\"true\"", "Harbour", "All", true);

            TCPResult result = modCommon.g_Jolie.GetResult(command);
            var titles = clsParser.Parse(result.RawData);

            Assert.Equal("200", result.HTTPResult);
            Assert.Equal(new[] { "Harbour Days 2008 0001", "Harbour Nights 2009 0002", "The Harbour Trilogy 2010 0000" }, titles.Keys.ToArray());
            Assert.Equal("5012345678917.4", titles.Values[0].ProfileID);
        }
    }
}
